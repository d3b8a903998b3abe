Imports system.Data.SqlServerCe
Imports System.data
Imports System.data.OleDb
Imports System.data.SqlClient
Imports OpenNETCF.Net
Imports System.IO.Ports
Imports System.IO

Public Class Ventana

    ''' <summary>
    ''' VITipo 0 packs id.txt with PDA Access.mdb, 3 packs only id.txt, 1 unpacks a received
    ''' package; any other value does nothing after building the form.
    ''' </summary>
    Public Sub New(ByVal VITipo As Integer)
        ' Llamada necesaria para el diseñador.
        InitializeComponent()

        Dim VIRetorno As Boolean

        If VITipo = 0 Then
            ' The quotes keep "PDA Access.mdb" as one name, since a space separates the files in
            ' this list.
            VIRetorno = AxMaqZip1.ZipCompress(CurDir, "id.txt " & Chr(34) & "PDA Access.mdb" & Chr(34), CurDir, "TraspasoPDA.agc", "")

        ElseIf VITipo = 3 Then
            VIRetorno = AxMaqZip1.ZipCompress(CurDir, "id.txt", CurDir, "TraspasoPDA.agc", "")

        ElseIf VITipo = 1 Then

            Dim tipofich As String
            tipofich = Dir("*.agc")
            Dim VIHayAgc As Boolean = True

            Dim Path As String
            Path = My.Computer.FileSystem.CurrentDirectory & "\Auxiliar"
            My.Computer.FileSystem.CreateDirectory(Path)

            ' Stops at the first .agc holding all three files; rejected packages are left on disk.
            Do While tipofich > "" And VIHayAgc
                'tipofich: Nombre del zip

                VIRetorno = AxMaqZip1.ZipUncompress(CurDir & "\" & tipofich, "*", CurDir & "\Auxiliar", "-o")

                Dim VICtrlZip As Boolean
                'comprobar que dentro tiene los archivos que debe contener

                ' File.Exists, not Dir, so that Dir() below still walks the .agc files.
                VICtrlZip = File.Exists(IO.Path.Combine("Auxiliar", "PDA Access.mdb")) And _
                            File.Exists(IO.Path.Combine("Auxiliar", "AGC00PDA.sdf")) And _
                            File.Exists(IO.Path.Combine("Auxiliar", "id.txt"))
                If VICtrlZip = True Then
                    'Muy bien el zip no ha sido manipulado
                    Kill(tipofich)
                    VIHayAgc = False
                Else


                    Path = My.Computer.FileSystem.CurrentDirectory & "\Auxiliar"
                    ' Emptying Auxiliar keeps files from a rejected package from satisfying the
                    ' check for the next one.
                    My.Computer.FileSystem.DeleteDirectory(Path, FileIO.DeleteDirectoryOption.DeleteAllContents)
                    My.Computer.FileSystem.CreateDirectory(Path)

                    VIHayAgc = True
                End If

                tipofich = Dir()
            Loop

            ' Checked again because the loop can end without any valid package.
            Dim VICtrlUncompres As Boolean = Dir("Auxiliar\PDA Access.mdb") > "" And _
                Dir("Auxiliar\AGC00PDA.sdf") > "" And _
                Dir("Auxiliar\id.txt") > ""

            If VICtrlUncompres Then
                'Actualizar las BBDD si identificador
                DevolverID()
                If Dir("id.txt") > "" Then
                    Dim VIFich1 As String
                    Dim VIFich2 As String
                    VIFich1 = "id.txt"
                    ' Only the first line of each id.txt is compared.
                    Using sr As StreamReader = File.OpenText(VIFich1)
                        VIFich1 = sr.ReadLine()
                        sr.Close()
                    End Using

                    VIFich2 = "Auxiliar\id.txt"
                    Using sr As StreamReader = File.OpenText(VIFich2)
                        VIFich2 = sr.ReadLine()
                        sr.Close()
                    End Using


                    'Ver que el identificador de la BBDD se corresponde con el que tiene el PDA
                    If VIFich2 = VIFich1 Then

                        'Copiar PDA Access.mdb desde el fichero zip a raiz
                        FileCopy("Auxiliar\PDA Access.mdb", "PDA Access.mdb")
                        'Copiar AGC00PDA.sdf desde el fichero zip a raiz
                        FileCopy("Auxiliar\AGC00PDA.sdf", "AGC00PDA.sdf")

                        ' These paths change only when the identifiers match.
                        VCRutaMDB = "PDA Access.mdb"
                        VCRutaSDF = "AGC00PDA.sdf"
                    End If
                End If
            End If
            'Borrar los ficheros de Auxiliar
            My.Computer.FileSystem.DeleteDirectory(Path, FileIO.DeleteDirectoryOption.DeleteAllContents)

        End If
    End Sub

End Class
