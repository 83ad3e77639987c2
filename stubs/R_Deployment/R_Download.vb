' Replacement for the maker's R_Deployment library (not the original): R_Download, files fetched on demand from the launcher's remote folder.
Imports System.IO
Imports System.Net

Namespace Global.R_Deployment

    Public Class R_Download

        ' Remote folder (URL, file:// too) given by the launcher; Nothing until PrepareINIFile.
        Private Shared _RemoteUrl As String

        ''' <summary>The program's folder, ending in a directory separator.</summary>
        Public Shared Function GetAppPath() As String
            Dim lcPath As String = AppDomain.CurrentDomain.BaseDirectory
            If Not lcPath.EndsWith(Path.DirectorySeparatorChar) Then lcPath &= Path.DirectorySeparatorChar
            Return lcPath
        End Function

        ''' <summary>Remembers the remote folder and fetches the program's info file from it into the program folder (or pcLocalFolder below it).</summary>
        Public Shared Sub PrepareINIFile(ByVal pcRemoteUrl As String, ByVal pcInfoFileName As String, ByVal pcLocalFolder As String)
            _RemoteUrl = pcRemoteUrl.Trim
            Fetch(pcInfoFileName, "", pcLocalFolder)
        End Sub

        ''' <summary>Fetches one file from the remote folder (or pcRemoteFolder below it) into the program folder (or pcLocalFolder below it).</summary>
        Public Shared Sub DownloadOnDemandFile(ByVal pcFileName As String, ByVal pcRemoteFolder As String, ByVal pcLocalFolder As String)
            If _RemoteUrl Is Nothing Then Throw New InvalidOperationException("R_Download: PrepareINIFile was not called.")
            Fetch(pcFileName, pcRemoteFolder, pcLocalFolder)
        End Sub

        Private Shared Sub Fetch(ByVal pcFileName As String, ByVal pcRemoteFolder As String, ByVal pcLocalFolder As String)
            Dim lcRemote As String = _RemoteUrl.TrimEnd("/"c, "\"c) & "/"
            If Not String.IsNullOrEmpty(pcRemoteFolder) Then lcRemote &= pcRemoteFolder.Trim.Trim("/"c, "\"c) & "/"
            lcRemote &= pcFileName.Trim

            Dim lcLocal As String = GetAppPath()
            If Not String.IsNullOrEmpty(pcLocalFolder) Then lcLocal = Path.Combine(lcLocal, pcLocalFolder.Trim)
            Directory.CreateDirectory(lcLocal)

            Using loClient As New WebClient()
                loClient.DownloadFile(New Uri(lcRemote), Path.Combine(lcLocal, pcFileName.Trim))
            End Using
        End Sub

    End Class

End Namespace
