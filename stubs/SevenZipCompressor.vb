' Stand-in for SevenZipSharp (SevenZip), which no package registry here serves: only the members
' that Form1 uses. The packing is handed to the 7z program (Debian's p7zip-full).
Imports System.Diagnostics
Imports System.IO

Namespace SevenZip

    Public Enum OutArchiveFormat
        SevenZip
    End Enum

    Public Enum CompressionMethod
        Lzma
    End Enum

    Public Enum CompressionMode
        Create
    End Enum

    ''' <summary>Values are 7z's -mx levels.</summary>
    Public Enum CompressionLevel
        Normal = 5
    End Enum

    Public MustInherit Class SevenZipBase
        ''' <summary>The 7z program finds its own codecs, so the library path is not used.</summary>
        Public Shared Sub SetLibraryPath(ByVal libraryPath As String)
        End Sub
    End Class

    Public Class SevenZipCompressor
        Inherits SevenZipBase

        Public Property ArchiveFormat As OutArchiveFormat
        Public Property CompressionMethod As CompressionMethod
        Public Property CompressionMode As CompressionMode
        Public Property CompressionLevel As CompressionLevel = CompressionLevel.Normal

        ''' <summary>
        ''' Packs the files of directory, by their paths inside it, into a new 7z archive. Paths may
        ''' use "\" separators.
        ''' </summary>
        Public Sub CompressDirectory(ByVal directory As String, ByVal archiveName As String)
            directory = directory.Replace("\"c, Path.DirectorySeparatorChar)
            archiveName = archiveName.Replace("\"c, Path.DirectorySeparatorChar)
            If CompressionMode = CompressionMode.Create Then File.Delete(archiveName)
            Dim info As New ProcessStartInfo("7z", "a -t7z -m0=" & CompressionMethod.ToString() & " -mx=" & CInt(CompressionLevel) &
                " """ & archiveName & """ """ & Path.Combine(directory, "*") & """")
            info.UseShellExecute = False
            info.RedirectStandardOutput = True
            Using p As Process = Process.Start(info)
                p.StandardOutput.ReadToEnd()
                p.WaitForExit()
                If p.ExitCode <> 0 Then Throw New IOException("7z failed with exit code " & p.ExitCode)
            End Using
        End Sub
    End Class

End Namespace
