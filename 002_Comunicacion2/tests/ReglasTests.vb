Imports System.IO
Imports Xunit

''' <summary>The rules that the import and the copies rest on.</summary>
Public Class ReglasTests
    Private ReadOnly carpeta As String = NuevaCarpeta()
    Private ReadOnly sdf As String = Path.Combine(carpeta, "AGC00PDA.sdf")
    Private ReadOnly mdb As String = Path.Combine(carpeta, "PDA Access.mdb")

    Public Sub New()
        NuevaMdb(mdb)
        File.WriteAllText(sdf, "")
    End Sub

    Private Function Importar(idioma As String, Optional archivoSdf As String = "AGC00PDA.sdf") As String
        Return Ejecutar(carpeta, "", idioma, "-TIPO:1", "-NOCOPIAR:1", "-BSDF:" & archivoSdf, "-BMDB:PDA Access.mdb")
    End Function

    <Fact>
    Public Sub The_date_probe_finds_the_sdfs_order_whatever_the_culture()
        Assert.Equal("", Importar("C"))
        ' The SDF reads dates month first, so dd/mm/yy is sent as mm/dd/yy.
        Assert.Equal("2024-03-05", Consulta(sdf, "SELECT [Fecha de Expedición] FROM FAW1X"))
    End Sub

    <Fact>
    Public Sub Numbers_go_with_a_decimal_dot_nulls_by_type_and_a_refused_row_is_logged()
        Sql(mdb, "INSERT INTO FAW1X (c0, c1) VALUES (2, 'F-02')")
        Sql(mdb, "INSERT INTO FAW4A VALUES ('A1', 5, 'R-9')")
        Assert.StartsWith("Error al insertar en FAW4A: ", Importar("es_ES.UTF-8"))
        Assert.Equal("E1|2.5", Consulta(sdf, "SELECT [XVACIO1], [Ex/CD] FROM FAW2E"))
        ' The row with an apostrophe is skipped, the repeated key refused.
        Assert.Equal("A1|3", Consulta(sdf, "SELECT [XVACIO1], [Autor] FROM FAW4A"))
        ' A null number goes as 0, not as text; a null date as NULL.
        Assert.Equal("integer|", Consulta(sdf, "SELECT typeof([Librado]), [Fecha de Expedición] FROM FAW1X WHERE [XVACIO1] = 2"))
    End Sub

    <Fact>
    Public Sub A_missing_BSDF_file_clears_the_path_and_nothing_is_transformed()
        Importar("C", "Falta.sdf")
        Assert.Equal("", Consulta(sdf, "SELECT name FROM sqlite_master"))
        Assert.False(File.Exists(Path.Combine(carpeta, "Falta.sdf")))
    End Sub

    <Fact>
    Public Sub CopiarArchivo_falls_back_to_Program_Files_and_reports_its_errors()
        Dim pda As String = NuevaPda(conAcceso:=False)
        ' The export asked for with the MDB in the folder and the PDA away: the log keeps the
        ' copy's error, and the id.txt never fetched is not deleted.
        Assert.Equal("Dispositivo desconectado.", Ejecutar(carpeta, Path.Combine(pda, "nowhere"), "C"))
        Assert.Equal("", Ejecutar(carpeta, pda, "C", "-ID:1"))
        Assert.Equal(IdPda, File.ReadAllText(Path.Combine(carpeta, "id.txt")))
        File.Delete(Path.Combine(pda, "Program Files", "AGCPDA", "id.txt"))
        Assert.Equal("Archivo PDA no encontrado", Ejecutar(carpeta, pda, "C", "-ID:1"))
        Assert.Equal("Dispositivo desconectado", Ejecutar(carpeta, Path.Combine(pda, "nowhere"), "C", "-ID:1"))
    End Sub
End Class
