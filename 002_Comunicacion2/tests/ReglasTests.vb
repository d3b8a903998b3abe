Imports System.IO
Imports Xunit

''' <summary>The rules that the import and the copies rest on.</summary>
Public Class ReglasTests
    Private ReadOnly carpeta As String = NuevaCarpeta()
    Private ReadOnly sdf As String = Path.Combine(carpeta, "AGC00PDA.sdf")

    Public Sub New()
        NuevaMdb(Path.Combine(carpeta, "PDA Access.mdb"))
        File.WriteAllText(sdf, "")
    End Sub

    Private Function Importar(idioma As String, Optional archivoSdf As String = "AGC00PDA.sdf") As String
        Return Ejecutar(carpeta, "", idioma, "-TIPO:1", "-NOCOPIAR:1", "-BSDF:" & archivoSdf, "-BMDB:PDA Access.mdb")
    End Function

    <Fact>
    Public Sub The_date_probe_keeps_order_0_unless_the_culture_prints_dd_MM_yy()
        Assert.Equal("2.-01/31/2040. No encontrado un formato de fecha valido", Importar("C"))
        ' Order 0 hands dd/mm/yy on unchanged, and the SDF reads it month first.
        Assert.Equal("2024-05-03", Consulta(sdf, "SELECT [Fecha de Expedición] FROM FAW1X"))
        Assert.Equal("", Importar("km_KH.UTF-8"))
        Assert.Equal("2024-03-05", Consulta(sdf, "SELECT [Fecha de Expedición] FROM FAW1X"))
    End Sub

    <Fact>
    Public Sub Numbers_go_with_a_decimal_dot_and_rows_with_an_apostrophe_are_skipped()
        Importar("es_ES.UTF-8")
        Assert.Equal("E1|2.5", Consulta(sdf, "SELECT [XVACIO1], [Ex/CD] FROM FAW2E"))
        Assert.Equal("A1", Consulta(sdf, "SELECT [XVACIO1] FROM FAW4A"))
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
        Assert.Equal("", Ejecutar(carpeta, pda, "C", "-ID:1"))
        Assert.Equal(IdPda, File.ReadAllText(Path.Combine(carpeta, "id.txt")))
        File.Delete(Path.Combine(pda, "Program Files", "AGCPDA", "id.txt"))
        Assert.Equal("Archivo PDA no encontrado", Ejecutar(carpeta, pda, "C", "-ID:1"))
        Assert.Equal("Dispositivo desconectado", Ejecutar(carpeta, Path.Combine(pda, "nowhere"), "C", "-ID:1"))
    End Sub
End Class
