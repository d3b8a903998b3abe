Imports System.IO
Imports System.IO.Compression
Imports Xunit

''' <summary>One test a job, each a run of the program as a user starts it.</summary>
Public Class TrabajosTests
    Private ReadOnly carpeta As String = NuevaCarpeta()
    Private ReadOnly pda As String = NuevaPda()
    Private ReadOnly sdfPda As String = Path.Combine(pda, "Program Files", "AGCPDA", "AGC00PDA.sdf")
    Private ReadOnly mdb As String = Path.Combine(carpeta, "PDA Access.mdb")
    Private ReadOnly sdf As String = Path.Combine(carpeta, "AGC00PDA.sdf")
    Private ReadOnly id As String = Path.Combine(carpeta, "id.txt")

    <Fact>
    Public Sub Export_pulls_the_sdf_and_rebuilds_its_FAW_tables_in_the_mdb()
        File.WriteAllText(sdf, "")
        File.WriteAllText(mdb, "")
        Ejecutar(carpeta, pda, "es_ES.UTF-8", "-TIPO:0", "-BSDF:AGC00PDA.sdf", "-BMDB:PDA Access.mdb")
        Assert.Equal("FAW4APDA", Consulta(mdb, "SELECT name FROM sqlite_master"))
        Assert.Equal("A1|3|2024-03-05|1.25", Consulta(mdb, "SELECT * FROM FAW4APDA"))
    End Sub

    <Fact>
    Public Sub Import_rebuilds_the_sdf_from_the_mdb_and_pushes_it_after_pulling_the_id()
        NuevaMdb(mdb)
        Sql(sdf, "CREATE TABLE FAWVIEJA (x Int)")
        Sql(sdf, "CREATE TABLE OTRA (x Int)")
        Ejecutar(carpeta, pda, "C", "-TIPO:1", "-BSDF:AGC00PDA.sdf", "-BMDB:PDA Access.mdb")
        Assert.Equal(IdPda, File.ReadAllText(id))
        Assert.Equal("FAW1T;FAW1X;FAW28;FAW2E;FAW2X;FAW4A;FAW9M;FAWRND;OTRA", Consulta(sdfPda, "SELECT name FROM sqlite_master WHERE type = 'table' ORDER BY name"))
        Assert.Equal("24", Consulta(sdfPda, "SELECT count(*) FROM pragma_table_info('FAW9M')"))
        Assert.Equal("F-01|7|12.5|nota", Consulta(sdfPda, "SELECT [Ref#Documento], [Librado], [Neto s/dto#], [Comentarios] FROM FAW1X"))
    End Sub

    <Fact>
    Public Sub NoCopy_runs_both_directions_without_touching_the_pda()
        NuevaMdb(mdb)
        File.WriteAllText(sdf, "")
        Dim antes As Byte() = File.ReadAllBytes(sdfPda)
        Ejecutar(carpeta, pda, "C", "-TIPO:1", "-NOCOPIAR:1", "-BSDF:AGC00PDA.sdf", "-BMDB:PDA Access.mdb")
        Ejecutar(carpeta, pda, "C", "-TIPO:0", "-NOCOPIAR:1", "-BSDF:AGC00PDA.sdf", "-BMDB:PDA Access.mdb")
        Assert.Equal("F-01|7", Consulta(mdb, "SELECT [Ref#Documento], [Librado] FROM FAW1XPDA"))
        Assert.Equal(antes, File.ReadAllBytes(sdfPda))
        Assert.False(File.Exists(id))
    End Sub

    <Fact>
    Public Sub Id_fetches_the_pdas_id()
        Ejecutar(carpeta, pda, "C", "-ID:1")
        Assert.Equal("ComLog.txt,id.txt", Nombres(carpeta))
        Assert.Equal(IdPda, File.ReadAllText(id))
    End Sub

    <Fact>
    Public Sub A_package_of_the_three_files_is_checked_copied_out_and_imported()
        Dim origen As String = NuevaCarpeta()
        NuevaMdb(Path.Combine(origen, "PDA Access.mdb"))
        File.WriteAllText(Path.Combine(origen, "AGC00PDA.sdf"), "")
        File.WriteAllText(Path.Combine(origen, "id.txt"), IdPda)
        ZipFile.CreateFromDirectory(origen, Path.Combine(carpeta, "Recibido.agc"))
        ' The package that Dir walks first lacks the SDF: it is left, and the next one is taken.
        ZipFile.CreateFromDirectory(origen, Path.Combine(carpeta, "Otro.agc"))
        Dim rechazado As String = Directory.GetFiles(carpeta, "*.agc")(0)
        Using paquete As ZipArchive = ZipFile.Open(rechazado, ZipArchiveMode.Update)
            paquete.GetEntry("AGC00PDA.sdf").Delete()
        End Using
        Ejecutar(carpeta, pda, "C")
        Assert.Equal("AGC00PDA.sdf,ComLog.txt,PDA Access.mdb,id.txt", Nombres(carpeta).Replace(Path.GetFileName(rechazado) & ",", ""))
        Assert.True(File.Exists(rechazado))
        Assert.Equal("F-01", Consulta(sdfPda, "SELECT [Ref#Documento] FROM FAW1X"))
    End Sub

    <Fact>
    Public Sub A_package_missing_a_file_is_left_and_nothing_is_imported()
        Dim origen As String = NuevaCarpeta()
        NuevaMdb(Path.Combine(origen, "PDA Access.mdb"))
        File.WriteAllText(Path.Combine(origen, "id.txt"), IdPda)
        ZipFile.CreateFromDirectory(origen, Path.Combine(carpeta, "Recibido.agc"))
        Dim antes As Byte() = File.ReadAllBytes(sdfPda)
        Ejecutar(carpeta, pda, "C")
        Assert.Equal("ComLog.txt,Recibido.agc", Nombres(carpeta))
        Assert.Equal(antes, File.ReadAllBytes(sdfPda))
    End Sub

    <Fact>
    Public Sub With_the_mdb_the_export_is_packed_with_the_id()
        ' No local SDF yet: the PDA's is pulled all the same.
        File.WriteAllText(mdb, "")
        Ejecutar(carpeta, pda, "C")
        Assert.Equal("A1|3|2024-03-05|1.25", Consulta(mdb, "SELECT * FROM FAW4APDA"))
        Assert.Equal("PDA Access.mdb,id.txt", Nombres(Path.Combine(carpeta, "TraspasoPDA.agc")))
        Assert.False(File.Exists(id))
    End Sub

    <Fact>
    Public Sub With_neither_file_the_id_alone_is_packed()
        Assert.Null(Ejecutar(carpeta, pda, "C"))
        Assert.Equal("id.txt", Nombres(Path.Combine(carpeta, "TraspasoPDA.agc")))
        Assert.Equal("TraspasoPDA.agc,id.txt", Nombres(carpeta))
    End Sub
End Class
