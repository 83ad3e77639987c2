' Stand-in for the WCF services the library's clients call (not the real servers): e-mail engine that writes each message as an .eml file.
Imports System.Globalization
Imports System.IO
Imports System.Net.Mail
Imports System.Text
Imports System.ServiceModel
Imports R_Common

Namespace Global.TallaTec.StubServices

    ''' <summary>Files come in chunks per key; a processed message is written as out/ID.eml (nothing is sent) and ID returned.</summary>
    <ServiceBehavior(InstanceContextMode:=InstanceContextMode.Single, ConcurrencyMode:=ConcurrencyMode.Multiple, IncludeExceptionDetailInFaults:=True)>
    Public Class EmailEngineService
        Implements IR_EmailEngineService

        Private ReadOnly _OutFolder As String
        Private ReadOnly _Chunks As New Dictionary(Of String, SortedDictionary(Of Integer, Byte()))

        Public Sub New(ByVal pcOutFolder As String)
            _OutFolder = pcOutFolder
        End Sub

        Public Sub Svc_R_EmailEngineLoadData(ByVal poData As R_EmailEngineDataPar) Implements IR_EmailEngineService.Svc_R_EmailEngineLoadData
            If poData Is Nothing OrElse poData.DATA Is Nothing Then Throw Fault("EML01", "A chunk with data is required")
            Dim lcKey As String = KeyOf(poData.Key)
            SyncLock _Chunks
                If Not _Chunks.ContainsKey(lcKey) Then _Chunks(lcKey) = New SortedDictionary(Of Integer, Byte())
                _Chunks(lcKey)(poData.SEQ_NO) = poData.DATA
            End SyncLock
        End Sub

        ''' <summary>Writes the message as MIME: multipart/mixed holding the body (multipart/related with the
        ''' embedded images, Content-ID = FileId) and the attachments.</summary>
        Public Function Svc_R_EmailEngineProcessData(ByVal podata As R_EmailEngineCommandPar) As String Implements IR_EmailEngineService.Svc_R_EmailEngineProcessData
            If podata Is Nothing OrElse podata.Message Is Nothing Then Throw Fault("EML02", "A message is required")
            Dim loMessage As R_EmailEngineMessage = podata.Message
            If String.IsNullOrWhiteSpace(loMessage.EMAIL_FROM) Then Throw Fault("EML03", "The sender (EMAIL_FROM) is required")
            If String.IsNullOrWhiteSpace(loMessage.EMAIL_TO) Then Throw Fault("EML03", "A recipient (EMAIL_TO) is required")

            Dim lcId As String = Guid.NewGuid().ToString("N")
            Dim loText As New StringBuilder
            Header(loText, "Date", Date.Now.ToString("ddd, dd MMM yyyy HH:mm:ss ", CultureInfo.InvariantCulture) & Date.Now.ToString("zzz", CultureInfo.InvariantCulture).Replace(":", ""))
            Header(loText, "Message-ID", "<" & lcId & "@stubservices.local>")
            Header(loText, "From", Addresses(loMessage.EMAIL_FROM))
            Header(loText, "To", Addresses(loMessage.EMAIL_TO))
            Header(loText, "Cc", Addresses(loMessage.EMAIL_CC))
            Header(loText, "Bcc", Addresses(loMessage.EMAIL_BCC))
            Header(loText, "Subject", Word(If(loMessage.EMAIL_SUBJECT, "")))
            Header(loText, "MIME-Version", "1.0")
            Header(loText, "Content-Type", "multipart/mixed; boundary=""mixed_" & lcId & """")
            loText.Append(vbCrLf)

            ' The body, with the embedded images beside it.
            loText.Append("--mixed_" & lcId & vbCrLf)
            Dim laEmbeddeds As List(Of R_EmailEngineBackFile) = If(podata.Embeddeds, New List(Of R_EmailEngineBackFile))
            If laEmbeddeds.Count > 0 Then
                loText.Append("Content-Type: multipart/related; boundary=""related_" & lcId & """" & vbCrLf & vbCrLf)
                loText.Append("--related_" & lcId & vbCrLf)
            End If
            Part(loText, If(loMessage.FLAG_HTML, "text/html", "text/plain") & "; charset=utf-8", Nothing, Encoding.UTF8.GetBytes(If(loMessage.EMAIL_BODY, "")))
            For Each loFile As R_EmailEngineBackFile In laEmbeddeds
                loText.Append("--related_" & lcId & vbCrLf)
                loText.Append("Content-ID: <" & loFile.FileId & ">" & vbCrLf)
                Part(loText, MediaType(loFile.FileExtension) & "; name=""" & Word(FileNameOf(loFile)) & """", "inline; filename=""" & Word(FileNameOf(loFile)) & """", TakeFile(loFile))
            Next
            If laEmbeddeds.Count > 0 Then loText.Append("--related_" & lcId & "--" & vbCrLf)

            For Each loFile As R_EmailEngineBackFile In If(podata.Attachments, New List(Of R_EmailEngineBackFile))
                loText.Append("--mixed_" & lcId & vbCrLf)
                Part(loText, MediaType(loFile.FileExtension) & "; name=""" & Word(FileNameOf(loFile)) & """", "attachment; filename=""" & Word(FileNameOf(loFile)) & """", TakeFile(loFile))
            Next
            loText.Append("--mixed_" & lcId & "--" & vbCrLf)

            File.WriteAllText(Path.Combine(_OutFolder, lcId & ".eml"), loText.ToString(), New UTF8Encoding(False))
            Return lcId
        End Function

        Private Shared Sub Header(ByVal poText As StringBuilder, ByVal pcName As String, ByVal pcValue As String)
            If Not String.IsNullOrEmpty(pcValue) Then poText.Append(pcName & ": " & pcValue & vbCrLf)
        End Sub

        ' One MIME part, its content in base64.
        Private Shared Sub Part(ByVal poText As StringBuilder, ByVal pcType As String, ByVal pcDisposition As String, ByVal paData As Byte())
            poText.Append("Content-Type: " & pcType & vbCrLf)
            poText.Append("Content-Transfer-Encoding: base64" & vbCrLf)
            If pcDisposition IsNot Nothing Then poText.Append("Content-Disposition: " & pcDisposition & vbCrLf)
            poText.Append(vbCrLf & Convert.ToBase64String(paData, Base64FormattingOptions.InsertLineBreaks) & vbCrLf)
        End Sub

        ' ";"-separated addresses, each checked, written ", "-separated; a bad one is a fault.
        Private Shared Function Addresses(ByVal pcAddresses As String) As String
            Dim laResult As New List(Of String)
            For Each lcAddress As String In If(pcAddresses, "").Split(";"c).Where(Function(x) Not String.IsNullOrWhiteSpace(x))
                Try
                    laResult.Add(New MailAddress(lcAddress.Trim).Address)
                Catch ex As FormatException
                    Throw Fault("EML05", "Bad e-mail address " & lcAddress.Trim)
                End Try
            Next
            Return String.Join(", ", laResult)
        End Function

        ' Header text, as an encoded word when it is not plain ASCII.
        Private Shared Function Word(ByVal pcText As String) As String
            If R_Utility.R_IsAscii(pcText) Then Return pcText
            Return "=?utf-8?B?" & Convert.ToBase64String(Encoding.UTF8.GetBytes(pcText)) & "?="
        End Function

        ' The joined chunks of a file's key, taken out of the store.
        Private Function TakeFile(ByVal poFile As R_EmailEngineBackFile) As Byte()
            Dim lcKey As String = KeyOf(poFile.Key)
            SyncLock _Chunks
                Dim laChunks As SortedDictionary(Of Integer, Byte()) = Nothing
                If Not _Chunks.TryGetValue(lcKey, laChunks) Then Throw Fault("EML04", "No data uploaded for " & FileNameOf(poFile))
                _Chunks.Remove(lcKey)
                Return laChunks.Values.SelectMany(Function(x) x).ToArray()
            End SyncLock
        End Function

        ' FileName plus FileExtension ("report" and ".pdf").
        Private Shared Function FileNameOf(ByVal poFile As R_EmailEngineBackFile) As String
            Dim lcExtension As String = If(poFile.FileExtension, "").Trim
            If lcExtension <> "" AndAlso Not lcExtension.StartsWith(".") Then lcExtension = "." & lcExtension
            Return If(poFile.FileName, poFile.FileId).Trim & lcExtension
        End Function

        Private Shared Function MediaType(ByVal pcExtension As String) As String
            Select Case If(pcExtension, "").Trim.TrimStart("."c).ToLowerInvariant()
                Case "png" : Return "image/png"
                Case "jpg", "jpeg" : Return "image/jpeg"
                Case "gif" : Return "image/gif"
                Case "bmp" : Return "image/bmp"
                Case "pdf" : Return "application/pdf"
                Case "txt" : Return "text/plain"
                Case "htm", "html" : Return "text/html"
                Case Else : Return "application/octet-stream"
            End Select
        End Function

        Private Shared Function KeyOf(ByVal poKey As R_UploadAndProcessKey) As String
            If String.IsNullOrWhiteSpace(poKey.KEY_GUID) Then Throw Fault("EML01", "KEY_GUID is required")
            Return poKey.KEY_GUID.Trim
        End Function

    End Class

End Namespace
