' Stand-in for OpenNETCF.Desktop.Communication, the library that reaches a Windows Mobile PDA over
' ActiveSync (RAPI): neither it nor a device can be had here. The PDA's file system is the folder
' that the environment variable PDA_CARPETA names; device paths are resolved under it without
' regard to case, as the PDA's file system does. Only the members that Module1 calls.
Imports System.IO

Namespace OpenNETCF.Desktop.Communication

    Public Enum SystemFolders
        Programs
    End Enum

    Public Class FileInformation
        Public Property FileName As String
    End Class

    Public Class FileList
        Inherits List(Of FileInformation)
    End Class

    Public Class RAPI
        Implements IDisposable

        Private ReadOnly root As String = Environment.GetEnvironmentVariable("PDA_CARPETA")

        Public ReadOnly Property DevicePresent As Boolean
            Get
                Return Not String.IsNullOrEmpty(root) AndAlso Directory.Exists(root)
            End Get
        End Property

        Public Sub Connect()
        End Sub

        Public Sub Disconnect()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub

        ''' <summary>The device's Start Menu programs folder.</summary>
        Public Function GetDeviceSystemFolderPath(folder As SystemFolders) As String
            Return "\Windows\Start Menu\Programs"
        End Function

        ''' <summary>The files and folders of a device folder whose names match the wildcard of the last part.</summary>
        Public Function EnumFiles(fileName As String) As FileList
            Dim list As New FileList
            Dim separator As Integer = fileName.LastIndexOf("\"c)
            Dim folder As String = DevicePath(fileName.Substring(0, separator))
            Dim wildcard As String = LCase(fileName.Substring(separator + 1))
            If Directory.Exists(folder) Then
                For Each entry As String In Directory.GetFileSystemEntries(folder)
                    If LCase(Path.GetFileName(entry)) Like wildcard Then list.Add(New FileInformation With {.FileName = Path.GetFileName(entry)})
                Next
            End If
            Return list
        End Function

        ''' <summary>
        ''' A Windows CE shortcut holds NN#"target". The target comes back as the device hands it
        ''' over: in its quotes and followed by the string's terminating null.
        ''' </summary>
        Public Function GetDeviceShortcutTarget(shortcut As String) As String
            Dim text As String = File.ReadAllLines(DevicePath(shortcut))(0)
            Return text.Substring(text.IndexOf("#"c) + 1) & ChrW(0)
        End Function

        Public Function DeviceFileExists(fileName As String) As Boolean
            Return File.Exists(DevicePath(fileName))
        End Function

        Public Sub CopyFileFromDevice(localFile As String, deviceFile As String, overwrite As Boolean)
            File.Copy(DevicePath(deviceFile), Stubs.DesktopPath.Local(localFile), overwrite)
        End Sub

        Public Sub CopyFileToDevice(localFile As String, deviceFile As String, overwrite As Boolean)
            File.Copy(Stubs.DesktopPath.Local(localFile), DevicePath(deviceFile), overwrite)
        End Sub

        ''' <summary>Where a device path lies in the folder: each part as it exists in any case, or as given.</summary>
        Private Function DevicePath(fileName As String) As String
            Dim result As String = root
            For Each part As String In fileName.Split({"\"c}, StringSplitOptions.RemoveEmptyEntries)
                Dim existing As String = Nothing
                If Directory.Exists(result) Then existing = Directory.GetFileSystemEntries(result).FirstOrDefault(Function(entry) String.Equals(Path.GetFileName(entry), part, StringComparison.OrdinalIgnoreCase))
                result = If(existing, Path.Combine(result, part))
            Next
            Return result
        End Function
    End Class
End Namespace
