Imports System.Text.RegularExpressions
Imports System.IO

Public Class R_EmailForm
    Inherits R_FormBase
    Implements R_IEmailForm

    Private _Enable_ReplyTo As Boolean = True
    Private _Enable_To As Boolean = True
    Private _Additional_To As Boolean = False
    Private _Enable_Subject As Boolean = True

    Private _Reply_To As String = ""
    Private _To As String = ""
    Private _Subject As String = ""

    Private _DialogResult As DialogResult = Windows.Forms.DialogResult.Cancel
    Private _EmailEngineResult As R_Common.R_EmailEngineFrontPar = New R_Common.R_EmailEngineFrontPar
    Private _Editor As LiveSwitch.TextControl.Editor

    ''' <summary>
    ''' The R_IEmailForm members are implemented privately, so callers reach them through this
    ''' property.
    ''' </summary>
    Public ReadOnly Property Email As R_IEmailForm
        Get
            Return Me
        End Get
    End Property

    Private Property R_DialogResult As System.Windows.Forms.DialogResult Implements R_IEmailForm.R_DialogResult
        Get
            Return _DialogResult
        End Get
        Set(value As System.Windows.Forms.DialogResult)
            _DialogResult = value
        End Set
    End Property

    Private Property R_EmailEngineResult As R_Common.R_EmailEngineFrontPar Implements R_IEmailForm.R_EmailEngineResult
        Get
            Return _EmailEngineResult
        End Get
        Set(value As R_Common.R_EmailEngineFrontPar)
            _EmailEngineResult = value
        End Set
    End Property

    Private Property R_Enable_ReplyTo As Boolean Implements R_IEmailForm.R_Enable_ReplyTo
        Get
            Return _Enable_ReplyTo
        End Get
        Set(value As Boolean)
            _Enable_ReplyTo = value
        End Set
    End Property

    Private Property R_Enable_Subject As Boolean Implements R_IEmailForm.R_Enable_Subject
        Get
            Return _Enable_Subject
        End Get
        Set(value As Boolean)
            _Enable_Subject = value
        End Set
    End Property

    Private Property R_Enable_To As Boolean Implements R_IEmailForm.R_Enable_To
        Get
            Return _Enable_To
        End Get
        Set(value As Boolean)
            _Enable_To = value
        End Set
    End Property

    Private Property R_Additional_To As Boolean Implements R_IEmailForm.R_Additional_To
        Get
            Return _Additional_To
        End Get
        Set(value As Boolean)
            _Additional_To = value
        End Set
    End Property

    Private Property R_Reply_To As String Implements R_IEmailForm.R_Reply_To
        Get
            Return _Reply_To
        End Get
        Set(value As String)
            _Reply_To = value
        End Set
    End Property

    Private Property R_Subject As String Implements R_IEmailForm.R_Subject
        Get
            Return _Subject
        End Get
        Set(value As String)
            _Subject = value
        End Set
    End Property

    Private Property R_To As String Implements R_IEmailForm.R_To
        Get
            Return _To
        End Get
        Set(value As String)
            _To = value
        End Set
    End Property

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub R_EmailForm_Load(sender As Object, e As EventArgs) Handles Me.Load
        pnlAttachment.IsExpanded = False

        _Editor = New LiveSwitch.TextControl.Editor()
        _Editor.Dock = DockStyle.Fill
        pnlBody.Controls.Add(_Editor)

        txtFrom.Text = _Reply_To.Trim
        txtFrom.Enabled = _Enable_ReplyTo

        txtTo.Items.Clear()
        ' Commas are treated like semicolons. Each address is added already checked, so the list
        ' starts fully selected.
        If Not String.IsNullOrWhiteSpace(_To) Then
            _To = _To.Replace(",", ";")
            Dim larrTo() As String = _To.Split(";"c)

            For Each lcEMailTo As String In larrTo
                txtTo.Items.Add(lcEMailTo.Trim, True)
            Next
        End If
        txtTo.Enabled = _Enable_To
        ' DropDownList style lets the user only tick the given addresses, while DropDown lets them
        ' type more. The style is changed only when the field is enabled.
        If _Enable_To = True Then
            If _Additional_To = False Then
                CType(txtTo, Telerik.WinControls.UI.RadDropDownList).DropDownListElement.DropDownStyle = Telerik.WinControls.RadDropDownStyle.DropDownList
            Else
                CType(txtTo, Telerik.WinControls.UI.RadDropDownList).DropDownListElement.DropDownStyle = Telerik.WinControls.RadDropDownStyle.DropDown
            End If
        End If

        txtSubject.Text = _Subject.Trim
        txtSubject.Enabled = _Enable_Subject
    End Sub

    Private Sub pnlAttachment_Collapsed(sender As Object, e As EventArgs) Handles pnlAttachment.Collapsed
        pnlAttachment.AutoScroll = False
        ' The collapsed height is 469 and the expanded height is 630. The 161-pixel difference
        ' matches the 161-pixel bounds height given to pnlAttachment in the designer.
        Height = 469
    End Sub

    Private Sub pnlAttachment_Expanded(sender As Object, e As EventArgs) Handles pnlAttachment.Expanded
        pnlAttachment.AutoScroll = True
        Me.Height = 630
    End Sub

    Private Sub btnOk_Click(sender As Object, e As EventArgs) Handles btnOk.Click
        Dim loEx As New R_Common.R_Exception

        If Not _Validating() Then
            Exit Sub
        End If

        Try
            Dim loHtml As LiveSwitch.TextControl.DTOHtml = _Editor.toDTOHtml
            Dim lcImg As LiveSwitch.TextControl.DTOImage

            _EmailEngineResult.Message.EMAIL_FROM = txtFrom.Text.Trim
            Dim llFirstTo As Boolean = True
            If _Additional_To = True Then
                Dim larrSplitorTo() As String = txtTo.Text.Split(";"c)
                Dim lcEmail As String
                For Each lcEmail In larrSplitorTo
                    If Not String.IsNullOrWhiteSpace(lcEmail) Then
                        If llFirstTo = False Then
                            _EmailEngineResult.Message.EMAIL_TO += ";"
                        End If
                        _EmailEngineResult.Message.EMAIL_TO += lcEmail.Trim
                        llFirstTo = False
                    End If
                Next
            Else
                For Each lcItem As Telerik.WinControls.UI.RadCheckedListDataItem In txtTo.CheckedItems
                    If llFirstTo = False Then
                        _EmailEngineResult.Message.EMAIL_TO += ";"
                    End If
                    _EmailEngineResult.Message.EMAIL_TO += lcItem.Text.Trim
                    llFirstTo = False
                Next
            End If
            _EmailEngineResult.Message.EMAIL_SUBJECT = txtSubject.Text.Trim
            _EmailEngineResult.Message.EMAIL_CC = txtCC.Text.Trim
            _EmailEngineResult.Message.EMAIL_BCC = txtBCC.Text.Trim
            _EmailEngineResult.Message.EMAIL_BODY = loHtml.HtmlText
            _EmailEngineResult.Message.FLAG_HTML = True

            ' Each embedded image uses its FileId as both id and file name, and its extension
            ' comes from FileSrc.
            If loHtml.Images.Count > 0 Then
                _EmailEngineResult.Embeddeds = New List(Of R_Common.R_EmailEngineFrontFile)
                For Each lcImg In loHtml.Images
                    _EmailEngineResult.Embeddeds.Add(New R_Common.R_EmailEngineFrontFile With _
                                                     {.FilePath = lcImg.FileSrc.Trim, _
                                                     .FileId = lcImg.FileId.Trim, _
                                                     .FileName = lcImg.FileId.Trim, _
                                                     .FileExtension = Path.GetExtension(lcImg.FileSrc.Trim)})
                Next
            End If

            ' Attachment ids follow the row index, for example Att_00 and Att_01.
            If _AttachmentCount > 0 Then
                _EmailEngineResult.Attachments = New List(Of R_Common.R_EmailEngineFrontFile)
                Dim lcTxt As String
                Dim lcTextName As String
                For lnAtt As Integer = 0 To _AttachmentCount - 1
                    lcTextName = "txt_" + lnAtt.ToString("00").Trim
                    ' Rows are found by name two levels below pnlAttachment, the same path
                    ' _btn_Click and _RepositionAttachment use. Index lnAtt maps to "txt_00",
                    ' "txt_01" and so on, so the names must stay contiguous from 00.
                    lcTxt = CType(pnlAttachment.Controls(0).Controls(0).Controls(lcTextName), R_RadTextBox).Text.Trim
                    _EmailEngineResult.Attachments.Add(New R_Common.R_EmailEngineFrontFile With _
                                      {.FilePath = lcTxt, _
                                      .FileId = "Att_" + lnAtt.ToString("00").Trim, _
                                      .FileName = Path.GetFileNameWithoutExtension(lcTxt), _
                                      .FileExtension = Path.GetExtension(lcTxt)})
                Next
            End If
        Catch ex As Exception
            loEx.Add(ex)
        End Try

        If loEx.Haserror = True Then
            R_DisplayException(loEx)
        Else
            ' OK is set only after the result is fully built. _DialogResult starts as Cancel, so
            ' any other close reports Cancel.
            _DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
        End If
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        _DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Function _Validating() As Boolean
        Dim lcMessageCannotEmpty As String = "This Field cannot be empty"
        Dim lcMessageNotValidEmail As String = "Email Address for this field is not valid"
        Dim llRtn As Boolean = True

        ' Every field is checked without an early exit, so all errors show at once. Each valid
        ' field clears its error, so a message from an earlier attempt does not stay on screen.
        If String.IsNullOrWhiteSpace(txtFrom.Text) Then
            ErrEmpty.SetError(txtFrom, lcMessageCannotEmpty)
            llRtn = False
        ElseIf IsEmail(txtFrom.Text) = False Then
            ErrEmpty.SetError(txtFrom, lcMessageNotValidEmail)
            llRtn = False
        Else
            ErrEmpty.SetError(txtFrom, "")
        End If

        If String.IsNullOrWhiteSpace(txtTo.Text) Then
            ErrEmpty.SetError(txtTo, lcMessageCannotEmpty)
            llRtn = False
        Else
            Dim llValid As Boolean = True
            ' This starts true and every loop pass sets it false. It stays true only when the loop
            ' runs zero times, which means no To item is checked.
            Dim lcCheckedEmail As String = True

            If _Additional_To = True Then
                Dim larrSplitorTo() As String = txtTo.Text.Split(";"c)
                Dim lcEmail As String
                ' Each split part counts as input, even a blank one. Blank parts are skipped when
                ' checking the address format.
                For Each lcEmail In larrSplitorTo
                    lcCheckedEmail = False
                    If Not String.IsNullOrWhiteSpace(lcEmail) Then
                        If IsEmail(lcEmail.Trim) = False Then
                            llValid = False
                            Exit For
                        End If
                    End If
                Next
            Else
                For Each lcItem As Telerik.WinControls.UI.RadCheckedListDataItem In txtTo.CheckedItems
                    lcCheckedEmail = False
                    If IsEmail(lcItem.Text.Trim) = False Then
                        llValid = False
                        Exit For
                    End If
                Next
            End If

            If lcCheckedEmail Then
                ErrEmpty.SetError(txtTo, "Please check one or more option")
                llRtn = False
            ElseIf llValid = False Then
                ErrEmpty.SetError(txtTo, lcMessageNotValidEmail)
                llRtn = False
            Else
                ErrEmpty.SetError(txtTo, "")
            End If
        End If

        ' CC and BCC are optional, but when filled the whole text must match IsEmail as one
        ' address. A ";" is not in the pattern, so a list of addresses fails.
        If String.IsNullOrWhiteSpace(txtCC.Text) OrElse IsEmail(txtCC.Text) Then
            ErrEmpty.SetError(txtCC, "")
        Else
            ErrEmpty.SetError(txtCC, lcMessageNotValidEmail)
            llRtn = False
        End If

        If String.IsNullOrWhiteSpace(txtBCC.Text) OrElse IsEmail(txtBCC.Text) Then
            ErrEmpty.SetError(txtBCC, "")
        Else
            ErrEmpty.SetError(txtBCC, lcMessageNotValidEmail)
            llRtn = False
        End If

        If String.IsNullOrWhiteSpace(txtSubject.Text) Then
            ErrEmpty.SetError(txtSubject, lcMessageCannotEmpty)
            llRtn = False
        Else
            ErrEmpty.SetError(txtSubject, "")
        End If

        Return llRtn
    End Function

    Private Function IsEmail(ByVal email As String) As Boolean
        Dim pattern As String = "^[a-zA-Z][\w\.-]*[a-zA-Z0-9]@[a-zA-Z0-9][\w\.-]*[a-zA-Z0-9]\.[a-zA-Z][a-zA-Z\.]*[a-zA-Z]$"
        Dim emailAddressMatch As Match = Regex.Match(email, pattern)
        If emailAddressMatch.Success Then
            Return True
        Else
            Return False
        End If
    End Function

    Private Sub btnAttachment_Click(sender As Object, e As EventArgs) Handles btnAttachment.Click
        OpenDialog.ShowDialog()
    End Sub

    Private Sub OpenDialog_FileOk(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles OpenDialog.FileOk
        For Each lcFile As String In OpenDialog.FileNames
            _CreateAttachment(_AttachmentCount, lcFile.Trim)
            _AttachmentCount += 1
        Next
        pnlAttachment.IsExpanded = True
    End Sub

    ''' <summary>
    ''' This is both the number of attachment rows and the index the next row gets.
    ''' </summary>
    Private _AttachmentCount As Integer = 0
    Private Sub _CreateAttachment(ByVal pnCount As Integer, ByVal pcPath As String)
        Dim lobutton As New R_RadButton
        Dim loTextBox As New R_RadTextBox

        With loTextBox
            .Name = "txt_" + pnCount.ToString("00")
            .Size = New Size(790, 20)
            ' Rows are 29 pixels apart, so row 2 sits at y 13 + 58 = 71. The button goes to x 12 +
            ' 790 + 6 = 808.
            .Location = New Point(12, 13 + (pnCount * 29))
            .Text = pcPath.Trim
            .ReadOnly = True
        End With

        pnlAttachment.Controls.Add(loTextBox)

        With lobutton
            .Name = "btn_" + pnCount.ToString("00")
            .Size = New Size(22, 24)
            .Location = New Point(12 + loTextBox.Width + 6, 11 + (pnCount * 29))
            .R_FontType = R_FontTypeEnumeration.eFontType.Reguler
            .Text = "X"
            .ForeColor = Color.Red
        End With

        AddHandler lobutton.Click, AddressOf _btn_Click
        pnlAttachment.Controls.Add(lobutton)
    End Sub

    Private Sub _btn_Click(sender As Object, e As EventArgs)
        Dim loTxt As R_RadTextBox
        Dim lcTextName As String
        Dim lcOrder As Integer

        Dim loButton As R_RadButton
        loButton = CType(sender, R_RadButton)
        ' The row index comes from the last two characters of the button name, so indices must
        ' stay below 100 for "btn_NN" to map back to its row.
        lcOrder = CInt(Strings.Right(loButton.Name.Trim, 2))
        lcTextName = "txt_" + Strings.Right(loButton.Name.Trim, 2)

        loTxt = CType(pnlAttachment.Controls(0).Controls(0).Controls(lcTextName), R_RadTextBox)

        pnlAttachment.Controls(0).Controls(0).Controls.Remove(loTxt)
        RemoveHandler loButton.Click, AddressOf _btn_Click
        pnlAttachment.Controls(0).Controls(0).Controls.Remove(loButton)

        ' Removing the only remaining row collapses the panel.
        If _AttachmentCount = 1 Then
            pnlAttachment.IsExpanded = False
        End If

        loButton.Dispose()
        loButton = Nothing

        loTxt.Dispose()
        loTxt = Nothing

        ' This must run before _AttachmentCount is decremented, because _RepositionAttachment uses
        ' the current count, which still includes the removed row, as its upper bound.
        _RepositionAttachment(lcOrder)

        _AttachmentCount -= 1
        Me.Cursor = Windows.Forms.Cursors.Arrow
    End Sub

    Private Sub _RepositionAttachment(ByVal pnOrder As Integer)
        Dim lcTextName As String
        Dim lcButtonName As String

        Dim loTxt As R_RadTextBox
        Dim loButton As R_RadButton

        Dim llRepositionFromBelow As Integer
        ' pnOrder is the removed row. If it was the last row, nothing sits below it and no row
        ' moves.
        If _AttachmentCount > 0 AndAlso pnOrder <> _AttachmentCount - 1 Then
            llRepositionFromBelow = 1 'Ada yang perlu direposition
        Else
            llRepositionFromBelow = 0 'Tidak ada yang perlu diPosititon
        End If

        If Not llRepositionFromBelow = 0 Then
            ' Each later row moves up one slot and takes the lower name. With a count of 3 and row
            ' 0 removed, rows 1 and 2 become txt_00 and txt_01 at y 13 and 42.
            For lnAtt As Integer = pnOrder + 1 To _AttachmentCount - 1
                lcTextName = "txt_" + lnAtt.ToString("00")
                lcButtonName = "btn_" + lnAtt.ToString("00")

                loTxt = CType(pnlAttachment.Controls(0).Controls(0).Controls(lcTextName), R_RadTextBox)
                loButton = CType(pnlAttachment.Controls(0).Controls(0).Controls(lcButtonName), R_RadButton)

                If Not loTxt Is Nothing Then
                    loTxt.Location = New Point(12, 13 + ((lnAtt - 1) * 29))
                    loTxt.Name = "txt_" + (lnAtt - 1).ToString("00")
                End If

                If Not loButton Is Nothing Then
                    loButton.Location = New Point(12 + loTxt.Width + 6, 11 + ((lnAtt - 1) * 29))
                    loButton.Name = "btn_" + (lnAtt - 1).ToString("00")
                End If
            Next
        End If
    End Sub

End Class
