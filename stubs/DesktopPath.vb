' Shared by the stand-ins in this folder: the program names desktop files with backslashes.
Imports System.IO

Namespace Stubs

    Friend Module DesktopPath
        ''' <summary>The parts joined, with backslashes turned into this system's separator.</summary>
        Function Local(ParamArray parts() As String) As String
            Return Path.Combine(parts).Replace("\"c, Path.DirectorySeparatorChar)
        End Function
    End Module
End Namespace
