' Stand-in for the MaqZip ActiveX control and its wrapper (AxValdaNex.AxMaqZip): there is no COM
' here and no control to create. It is sited as the designer code sites the real one, does the
' zip work with System.IO.Compression, and serves the connection point of the component's event
' interface __MaqZip: Progress once per file, Finished at the end and Errorcode when it fails.
Imports System.IO
Imports System.IO.Compression
Imports System.Runtime.InteropServices.ComTypes
Imports System.Text.RegularExpressions
Imports ValdaNex

Namespace AxValdaNex

    Public Class AxMaqZip
        Inherits System.Windows.Forms.AxHost
        Implements IConnectionPointContainer, IConnectionPoint

        ' The advised sinks by cookie, called in the order they were advised.
        Private ReadOnly sinks As New SortedDictionary(Of Integer, __MaqZip)
        Private lastCookie As Integer

        Public Sub New()
            MyBase.New("ebe07bf1-aa24-4689-8e1c-076b8df04d7d")
        End Sub

        ''' <summary>
        ''' Packs the files of a folder, named in a list separated by spaces (double quotes keep a
        ''' name with a space whole), into a new package in the destination folder.
        ''' </summary>
        Public Function ZipCompress(folder As String, fileNames As String, destinationFolder As String, zipName As String, options As String) As Boolean
            Return Work(Sub()
                            Dim names As MatchCollection = Regex.Matches(fileNames, """([^""]*)""|(\S+)")
                            Using zip As New ZipArchive(New FileStream(Stubs.DesktopPath.Local(destinationFolder, zipName), FileMode.Create), ZipArchiveMode.Create)
                                For i As Integer = 0 To names.Count - 1
                                    Dim name As String = names(i).Groups(1).Value & names(i).Groups(2).Value
                                    zip.CreateEntryFromFile(Stubs.DesktopPath.Local(folder, name), name)
                                    Progress((i + 1) * 100 \ names.Count)
                                Next
                            End Using
                        End Sub)
        End Function

        ''' <summary>Unpacks the entries that match the pattern; "-o" overwrites files already there.</summary>
        Public Function ZipUncompress(package As String, pattern As String, destinationFolder As String, options As String) As Boolean
            Return Work(Sub()
                            Using zip As ZipArchive = ZipFile.OpenRead(Stubs.DesktopPath.Local(package))
                                Dim entries As List(Of ZipArchiveEntry) = zip.Entries.Where(Function(entry) entry.Name <> "" AndAlso entry.FullName Like pattern).ToList()
                                For i As Integer = 0 To entries.Count - 1
                                    Dim target As String = Stubs.DesktopPath.Local(destinationFolder, entries(i).FullName)
                                    Directory.CreateDirectory(Path.GetDirectoryName(target))
                                    If options.Contains("-o") OrElse Not File.Exists(target) Then entries(i).ExtractToFile(target, True)
                                    Progress((i + 1) * 100 \ entries.Count)
                                Next
                            End Using
                        End Sub)
        End Function

        Private Function Work(zipWork As Action) As Boolean
            Try
                zipWork()
                For Each sink As __MaqZip In sinks.Values.ToList()
                    sink.Finished()
                Next
                Return True
            Catch ex As Exception
                Dim code As Integer = ex.HResult
                Dim description As String = ex.Message
                For Each sink As __MaqZip In sinks.Values.ToList()
                    sink.Errorcode(code, description)
                Next
                Return False
            End Try
        End Function

        ''' <summary>The position is passed by reference, so each sink sees what the one before wrote back.</summary>
        Private Sub Progress(position As Integer)
            For Each sink As __MaqZip In sinks.Values.ToList()
                sink.Progress(position)
            Next
        End Sub

        Public Sub FindConnectionPoint(ByRef riid As Guid, ByRef ppCP As IConnectionPoint) Implements IConnectionPointContainer.FindConnectionPoint
            ppCP = If(riid = GetType(__MaqZip).GUID, Me, Nothing)
        End Sub

        Public Sub Advise(pUnkSink As Object, ByRef pdwCookie As Integer) Implements IConnectionPoint.Advise
            lastCookie += 1
            sinks.Add(lastCookie, CType(pUnkSink, __MaqZip))
            pdwCookie = lastCookie
        End Sub

        Public Sub Unadvise(dwCookie As Integer) Implements IConnectionPoint.Unadvise
            sinks.Remove(dwCookie)
        End Sub

        ' Not called by the event provider.
        Public Sub EnumConnectionPoints(ByRef ppEnum As IEnumConnectionPoints) Implements IConnectionPointContainer.EnumConnectionPoints
            Throw New NotSupportedException()
        End Sub

        Public Sub GetConnectionInterface(ByRef pIID As Guid) Implements IConnectionPoint.GetConnectionInterface
            Throw New NotSupportedException()
        End Sub

        Public Sub GetConnectionPointContainer(ByRef ppCPC As IConnectionPointContainer) Implements IConnectionPoint.GetConnectionPointContainer
            Throw New NotSupportedException()
        End Sub

        Public Sub EnumConnections(ByRef ppEnum As IEnumConnections) Implements IConnectionPoint.EnumConnections
            Throw New NotSupportedException()
        End Sub
    End Class
End Namespace
