' A button that opens an inquiry form, chosen by a class name that event handlers supply, as a tab
' in the RadDock four parent levels above the button's form. The class name must have the form
' "first.second". It is loaded dynamically and always given view access. An existing tab keyed by
' the form's Text is reused, and the new instance is then disposed. A new tab hosts the form in
' inquiry mode and links it back to the opener. It also opens one extra tab for each
' R_PredefinedDock component the form holds, in R_DockIndex order. The opener form is then
' disabled.
Imports System.ComponentModel
Imports R_Common
Imports System.Windows.Forms
Imports Telerik.WinControls.UI
Imports Telerik.WinControls.UI.Docking
<System.ComponentModel.LicenseProviderAttribute(GetType(R_LicenseProvider)),
      System.Drawing.ToolboxBitmap(GetType(RadButton))>
Public Class R_Inquiry
    Inherits R_RadButton

#Region "Property"
    Private _cTitle As String

    <CategoryAttribute("Sollania Form Title")>
    <Browsable(True)>
    <DescriptionAttribute("Set title form")>
    Public Property R_Title As String
        Get
            Return _cTitle
        End Get
        Set(ByVal value As String)
            _cTitle = value
        End Set
    End Property

#End Region

#Region "Event"

    ''' <summary>
    ''' Despite its name, pcClassTargetForm carries the class name to load; the handler also
    ''' supplies the parameters passed to the inquiry form.
    ''' </summary>
    Public Event R_Before_Open_Form(ByRef pcClassTargetForm As String, ByRef poParameter As Object)

#End Region

#Region "Method"


    Private Sub R_Inquiry_Click(sender As Object, e As EventArgs) Handles Me.Click
        ' Inquiry forms are always opened with view access, whatever the opener's own access is.
        Dim lcAccessDetail As String = "V"
        Dim lcTitle As String = ""

        Dim loFormTarget As R_FormBase = Nothing
        Dim loParams As Object = Nothing
        Dim loEx As New R_Exception

        Try
            ' The handler writes the class name into lcTitle; leaving it blank or whitespace makes
            ' the click return quietly without an error.
            RaiseEvent R_Before_Open_Form(lcTitle, loParams)

            If Not String.IsNullOrWhiteSpace(lcTitle) Then


                ' "InvLib.FrmItem" splits into "InvLib" and "FrmItem": the first part fills both
                ' the first and second arguments and the second part the third. A name such as
                ' "Inv.Lib.FrmItem" gives three parts and is rejected.
                Dim lcTempArray() As String = lcTitle.Split(".")
                If lcTempArray.Length = 2 Then
                    loFormTarget = R_DeployUtility.R_DynamicLoadObject(lcTempArray(0), lcTempArray(0), lcTempArray(1), Nothing)
                Else
                    Throw New Exception(R_ExternalException.R_GetClassError("EFC041", "", "", "").ErrDescp) 'Wrong Format Class Name
                End If
            Else
                Exit Sub
            End If

            If loFormTarget IsNot Nothing Then
                DirectCast(loFormTarget, R_IFormAccess)._SetAccess(lcAccessDetail)
                ' Unlike the detail button, the tab key uses the form's Text with no suffix, so
                ' Text "Item List" gives "DockWindowItem List".
                Dim lcNameForm As String = loFormTarget.Text.ToString().Trim()

                Dim loRad As RadDock = CType(Me.FindForm.Parent.Parent.Parent.Parent, RadDock)
                Dim loDocumentWindowTarget As R_DocumentWindow
                Try
                    loDocumentWindowTarget = loRad.DockWindows("DockWindow" & lcNameForm.Trim())
                    ' A tab with this key already exists, so the freshly loaded instance is always
                    ' discarded and the open tab is reused.
                    loFormTarget.Dispose()
                Catch ex As Collections.Generic.KeyNotFoundException
                    loDocumentWindowTarget = New R_DocumentWindow
                    loDocumentWindowTarget.Name = "DockWindow" & lcNameForm.Trim()
                    loDocumentWindowTarget.Text = lcNameForm
                    loDocumentWindowTarget.R_Form = loFormTarget
                    ' Closing the tab disposes the hosted form, so the next click finds no key and
                    ' loads a fresh instance.
                    loDocumentWindowTarget.CloseAction = DockWindowCloseAction.CloseAndDispose
                    loDocumentWindowTarget.R_DocumentIndex = loRad.DockWindows.Count
                    loFormTarget.Owner = Me.FindForm
                    loFormTarget.FormBorderStyle = Windows.Forms.FormBorderStyle.None
                    loFormTarget.TopLevel = False
                    loFormTarget.Dock = DockStyle.Fill
                    ' These three links let the inquiry form find the form and button that opened
                    ' it.
                    loFormTarget.R_OwnerFormName = Me.FindForm.Name
                    loFormTarget.R_IsInquiryForm = True
                    loFormTarget.R_InquiryOwner = DirectCast(Me.FindForm, R_FormBase)
                    loDocumentWindowTarget.Controls.Add(loFormTarget)
                    If Not String.IsNullOrEmpty(_cTitle) Then
                        loDocumentWindowTarget.Text = _cTitle
                    End If




                    'untuk inquiry dikirimkan saja model dan access view foactionnya
                    DirectCast(loFormTarget, R_IFormBase)._InitFromMaster(loParams, R_eFormModel.Inquiry, Me, Nothing)
                    ' Here _InitFromMaster runs before the window is docked and shown, the reverse
                    ' of the detail button's order.
                    loRad.AddDocument(loDocumentWindowTarget)
                    loDocumentWindowTarget.TabStrip.TabIndex = 0
                    loFormTarget.Show()

                    ' When R_Components is a Container, its Components collection is scanned;
                    ' otherwise R_Components itself is enumerated. Both loops collect each
                    ' R_PredefinedDock with its R_DockIndex.
                    If loFormTarget.R_Components IsNot Nothing Then
                        Dim llistPredefinedDock As New List(Of R_InquiryPredefinedDTO)
                        Dim loDockComponent As Object
                        If TypeOf loFormTarget.R_Components Is System.ComponentModel.Container Then
                            For Each loDockComponent In CType(loFormTarget.R_Components, System.ComponentModel.Container).Components

                                If TypeOf loDockComponent Is R_PredefinedDock Then
                                    ' Each predefined dock is bound to the inquiry form before its
                                    ' instance is requested further down.
                                    DirectCast(loDockComponent, R_PredefinedDock).R_SetFormParent(loFormTarget)
                                    Dim loInquiryPredefinedDTO As New R_InquiryPredefinedDTO
                                    loInquiryPredefinedDTO.loPredefineDock = DirectCast(loDockComponent, R_PredefinedDock)
                                    loInquiryPredefinedDTO.lnIndex = DirectCast(loDockComponent, R_PredefinedDock).R_DockIndex
                                    llistPredefinedDock.Add(loInquiryPredefinedDTO)
                                End If
                            Next
                        Else
                            For Each loDockComponent In loFormTarget.R_Components
                                If TypeOf loDockComponent Is R_PredefinedDock Then
                                    DirectCast(loDockComponent, R_PredefinedDock).R_SetFormParent(loFormTarget)
                                    Dim loInquiryPredefinedDTO As New R_InquiryPredefinedDTO
                                    loInquiryPredefinedDTO.loPredefineDock = DirectCast(loDockComponent, R_PredefinedDock)
                                    loInquiryPredefinedDTO.lnIndex = DirectCast(loDockComponent, R_PredefinedDock).R_DockIndex
                                    llistPredefinedDock.Add(loInquiryPredefinedDTO)
                                End If
                            Next
                        End If

                        ' Only when at least one predefined dock is found are both the inquiry
                        ' window and the added tabs flagged R_IsPredefined.
                        If llistPredefinedDock.Count > 0 Then
                            loDocumentWindowTarget.R_IsPredefined = True
                            ' Sorts ascending by index and keeps discovery order for ties, so
                            ' docks with indexes 2, 0 and 1 become tabs in the order 0, 1, 2.
                            Dim source = (From loPredefined In llistPredefinedDock Order By loPredefined.lnIndex).Select(Function(p) p.loPredefineDock)
                            Dim loForm As R_FormBase
                            Dim loDocPredefined As R_PredefinedDock
                            For Each loDocPredefined In source
                                ' A dock that yields Nothing here gets no tab; the rest are added
                                ' in sorted order.
                                loDocPredefined.R_GetInstance(loForm)
                                If loForm IsNot Nothing Then
                                    Dim DocumentWindowPredefined As New R_DocumentWindow
                                    With DocumentWindowPredefined
                                        ' The header title serves as both caption and window key,
                                        ' so it also sets which tab a later lookup by that key
                                        ' finds.
                                        .Name = "DockWindow" & loDocPredefined.R_HeaderTitle.ToString().Trim  'juga kode header detail
                                        .Text = loDocPredefined.R_HeaderTitle.ToString().Trim
                                        .R_IsPredefined = True
                                        .R_Form = loForm
                                        .R_PredefinedDockComponent = loDocPredefined
                                        .CloseAction = DockWindowCloseAction.CloseAndDispose
                                        ' Predefined tabs may only stay docked, so they cannot be
                                        ' floated or auto-hidden.
                                        .AllowedDockState = AllowedDockState.Docked
                                    End With

                                    With loForm
                                        loForm.FormBorderStyle = Windows.Forms.FormBorderStyle.None
                                        loForm.TopLevel = False
                                        loForm.Dock = DockStyle.Fill
                                        loForm.ThemeName = "ControlDefaultEDIT"
                                        DocumentWindowPredefined.Controls.Add(loForm)
                                        loForm.Show()
                                    End With

                                    loRad.AddDocument(DocumentWindowPredefined)
                                End If
                            Next
                        End If
                    End If

                Finally
                    ' Runs last, so the inquiry tab is in front even after the predefined tabs
                    ' have been added behind it.
                    If loDocumentWindowTarget IsNot Nothing Then loRad.ActiveWindow = loDocumentWindowTarget
                End Try
                Me.FindForm.Enabled = False 'tambahan supaya form tidak di klik lagi
            End If


        Catch ex As Exception
            ' Errors, including a wrong class-name format, are gathered here and shown through the
            ' opener form after the Try.
            loEx.Add(ex)
        End Try
        If loEx.Haserror Then
            DirectCast(Me.FindForm, R_FormBase).R_DisplayException(loEx)
        End If

    End Sub
#End Region

End Class
