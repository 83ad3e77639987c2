' A button that, when clicked, asks its handlers for a target form and parameter, then opens that
' form docked inside the RadDock that hosts the button's form. The click handler checks the form
' against the global program access list and replaces any window already open for the same form.
' CreateProgram builds a parent document window holding a TemplateProgram, puts the target form in
' a child window, passes on its access codes, and adds tabs for the predefined dock components
' that ReadComponents collects. Errors are gathered in one R_Exception and shown on the owning
' form. Option Compare Text makes the "=" string comparisons below case-insensitive.
Option Compare Text

Imports System.ComponentModel
Imports R_Common
Imports TallaTec.Controls.Dock
Imports TallaTec.Services
Imports Telerik.WinControls.UI.Docking

<ToolboxBitmap(GetType(Telerik.WinControls.UI.RadButton))> _
Partial Public Class R_RunProg
    Inherits TallaTec.R_RadButton

    Private _RunAsModal As Boolean = True
    ''' <summary>
    ''' When False, the click handler raises R_Before_Open_Form but opens nothing afterwards.
    ''' </summary>
    Private _WithAccess As Boolean = True
    Private _cTitle As String

    ''' <summary>
    ''' Found again on each access-checked click and then used by CreateProgram.
    ''' </summary>
    Private goRadDock As Telerik.WinControls.UI.Docking.RadDock

    ''' <summary>
    ''' Set by the window lookup, cleared when none is found, or set by CreateProgram; the Finally
    ''' block in the click handler activates whatever it holds.
    ''' </summary>
    Private loDockWindowParent As R_DocumentWindow

    ''' <summary>
    ''' Both hold only the most recently opened program and are overwritten on each open.
    ''' </summary>
    Private loTemplateProgram As TemplateProgram
    Private loDockWindowChild As R_DocumentWindow

    <CategoryAttribute("Sollania Property"), DefaultValueAttribute(True)>
    Public Property R_Run_As_Modal() As Boolean
        Get
            Return _RunAsModal
        End Get
        Set(ByVal value As Boolean)
            _RunAsModal = value
        End Set
    End Property

    <CategoryAttribute("Sollania Property"), DefaultValueAttribute(True)>
    Public Property R_WithAccess As Boolean
        Get
            Return _WithAccess
        End Get
        Set(ByVal value As Boolean)
            _WithAccess = value
        End Set
    End Property

    <CategoryAttribute("Sollania Form Title"), BrowsableAttribute(False)>
    <Obsolete("Not used again!")>
    <Description("Set title form")>
    Public Property R_Title() As String
        Get
            Return _cTitle
        End Get
        Set(ByVal value As String)
            _cTitle = value
        End Set
    End Property

    ''' <summary>
    ''' Both arguments are ByRef so a handler can supply the form and its parameter; if no handler
    ''' sets a form, the click does nothing.
    ''' </summary>
    Public Delegate Sub R_Before_Open_FormEventHandler(ByRef poTargetForm As R_FormBase, ByRef poParameter As Object)
    Public Event R_Before_Open_Form As R_Before_Open_FormEventHandler

    Private Sub R_RunProg_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Click
        Dim poTargetForm As R_FormBase = Nothing
        Dim liResult As Object = Nothing
        Dim loProgramAccessDTOList As New List(Of _MenuProgramAccessDTO)
        ' Typed as Object, so the loop reads the six properties late-bound and each item must
        ' expose them.
        Dim loTempDTOList As Object = R_GlobalVar.ProgramAccessDTOList
        Dim loEx As New R_Exception

        Try
            RaiseEvent R_Before_Open_Form(poTargetForm, liResult)

            If Not poTargetForm Is Nothing Then
                If Me._WithAccess = True Then

                    For Each loTempDTO In loTempDTOList
                        loProgramAccessDTOList.Add(New _MenuProgramAccessDTO With {.CCOMPANY_ID = loTempDTO.CCOMPANY_ID,
                                                                                    .CMENU_ID = loTempDTO.CMENU_ID,
                                                                                    .CPROGRAM_ID = loTempDTO.CPROGRAM_ID,
                                                                                    .CACCESS_ID = loTempDTO.CACCESS_ID,
                                                                                    .CPROGRAM_NAME = loTempDTO.CPROGRAM_NAME,
                                                                                    .CTOOL_TIP = loTempDTO.CTOOL_TIP})

                    Next
                    ' The match on form name is case-insensitive under Option Compare Text; with
                    ' duplicates the first row wins.
                    Dim loAccessData As _MenuProgramAccessDTO = loProgramAccessDTOList.Where(Function(x) x.CPROGRAM_ID = poTargetForm.Name).FirstOrDefault

                    If loAccessData Is Nothing Then
                        ' No access row for this form means it cannot open; the message for EFC052
                        ' is caught below and displayed.
                        Throw New Exception(R_ExternalException.R_GetClassError("EFC052", "", "", "").ErrDescp)

                    End If


                    ' Assumes the RadDock is exactly nine Parent levels above the form; a shorter
                    ' or different chain throws, and the outer Catch reports it.
                    goRadDock = Me.FindForm.Parent.Parent.Parent.Parent.Parent.Parent.Parent.Parent.Parent
                    Try
                        Try
                            ' The key joins trimmed form name and text, the same name
                            ' CreateProgram gives its parent window; the code treats
                            ' KeyNotFoundException as "not open yet".
                            loDockWindowParent = goRadDock.DockWindows("DockWindowParent" & poTargetForm.Name.Trim & poTargetForm.Text.Trim)
                            Dim llResult As Boolean = True
                            ' Validation runs before the existing window is closed, so a refusal
                            ' leaves that window open, and the Finally block brings it to the
                            ' front.
                            poTargetForm._ValidationOpenForm(llResult, loEx)
                            If llResult = False Then
                                Exit Try
                            End If
                            goRadDock.CloseWindow(loDockWindowParent)

                            CreateProgram(poTargetForm, loAccessData, liResult)
                        Catch ex As KeyNotFoundException
                            ' Cleared so the Finally block does not activate a window left in the
                            ' field by an earlier click.
                            loDockWindowParent = Nothing
                            Dim llResult As Boolean = True
                            poTargetForm._ValidationOpenForm(llResult, loEx)
                            If llResult = False Then
                                Exit Try
                            End If
                            CreateProgram(poTargetForm, loAccessData, liResult)

                        End Try
                    Catch ex As Exception
                        ' Creation errors go into loEx instead of escaping; the Finally block
                        ' still runs.
                        loEx.Add(ex)
                    Finally
                        If loDockWindowParent IsNot Nothing Then
                            goRadDock.ActiveWindow = loDockWindowParent
                        End If
                    End Try


                End If
            End If

        Catch ex As Exception
            loEx.Add(ex)
        End Try

        ' Errors are shown only when the button sits on a form, which must be an R_FormBase.
        If loEx.Haserror AndAlso Me.FindForm IsNot Nothing Then
            CType(Me.FindForm, R_FormBase).R_DisplayException(loEx)
        End If

    End Sub

    ''' <summary>
    ''' poProgData must be a _MenuProgramAccessDTO or the DirectCast throws.
    ''' </summary>
    Private Sub CreateProgram(poTargetForm As R_FormBase, poProgData As Object, poParameter As Object)
        Dim loProgAccessDTO As _MenuProgramAccessDTO = DirectCast(poProgData, _MenuProgramAccessDTO)

        loDockWindowParent = New R_DocumentWindow()

        loDockWindowParent.Name = "DockWindowParent" + poTargetForm.Name.Trim + poTargetForm.Text.Trim

        Me.goRadDock.BringToFront()
        loDockWindowParent.Text = loProgAccessDTO.CPROGRAM_NAME
        Me.loDockWindowParent.R_ProgramId = poTargetForm.Name.Trim
        loDockWindowParent.ToolTipText = loProgAccessDTO.CTOOL_TIP

        ' The template is embedded borderless and filling the parent window; its RadDockTemplate
        ' holds the program's child documents.
        loTemplateProgram = New TemplateProgram
        loTemplateProgram.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        loTemplateProgram.TopLevel = False
        loTemplateProgram.Dock = System.Windows.Forms.DockStyle.Fill
        loDockWindowParent.Controls.Add(loTemplateProgram)
        loTemplateProgram.Show()

        'add child docwindow
        loDockWindowChild = New R_DocumentWindow
        loDockWindowChild.Name = "DockWindow" & poTargetForm.Text.Trim

        ' The form's own header title wins; the program name is the fallback.
        loDockWindowChild.Text = If(String.IsNullOrEmpty(poTargetForm.R_HeaderTitle), loProgAccessDTO.CPROGRAM_NAME, poTargetForm.R_HeaderTitle)

        ' Builds a comma-joined code list in the fixed order A, U, D, P, V. For CACCESS_ID "VAU"
        ' the steps give ",A", then ",A,U", then ",A,U,V", with a leading comma because the list
        ' starts empty. String.Contains is case-sensitive, so lowercase letters are not matched.
        Dim lcAccess_id As String = ""
        If loProgAccessDTO.CACCESS_ID.Contains("A") Then
            lcAccess_id = String.Join(",", {lcAccess_id, "A"})
        End If

        If loProgAccessDTO.CACCESS_ID.Contains("U") Then
            lcAccess_id = String.Join(",", {lcAccess_id, "U"})
        End If

        If loProgAccessDTO.CACCESS_ID.Contains("D") Then
            lcAccess_id = String.Join(",", {lcAccess_id, "D"})
        End If

        If loProgAccessDTO.CACCESS_ID.Contains("P") Then
            lcAccess_id = String.Join(",", {lcAccess_id, "P"})
        End If

        If loProgAccessDTO.CACCESS_ID.Contains("V") Then
            lcAccess_id = String.Join(",", {lcAccess_id, "V"})
        End If

        ' With no recognised code the form gets view access "V" alone.
        If lcAccess_id = "" Then
            lcAccess_id = "V"
        End If

        ' The target form must implement R_IFormAccess or this cast throws.
        With CType(poTargetForm, R_IFormAccess)
            ._SetAccess(lcAccess_id)
        End With

        poTargetForm.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        poTargetForm.TopLevel = False
        ' Unlike the template and predefined forms it is not filled, so it keeps its own size, and
        ' the child window's AutoScroll lets the user scroll it.
        poTargetForm.Dock = System.Windows.Forms.DockStyle.None
        poTargetForm._SetRunProgOwner(CType(Me.FindForm, R_FormBase))

        loDockWindowChild.Controls.Add(poTargetForm)
        Me.loDockWindowChild.R_Form = poTargetForm
        loDockWindowChild.AutoScroll = True

        ' The parameter from R_Before_Open_Form reaches the form here, before it is shown.
        poTargetForm._InitFromMaster(poParameter, R_eFormModel.RunProg, Me, Nothing)
        poTargetForm.Show()

        ' The main form's window is added first, so it comes before any predefined tabs.
        loTemplateProgram.RadDockTemplate.AddDocument(loDockWindowChild)


        If Not poTargetForm.R_Components Is Nothing Then
            Dim loPredefinedList As New List(Of R_PredefinedDTO)
            ReadComponents(poTargetForm, loPredefinedList)
            If loPredefinedList.Count > 0 Then
                loDockWindowChild.R_IsPredefined = True
                ' Predefined tabs are ordered by R_DockIndex; LINQ ordering is stable, so equal
                ' indices keep component order.
                Dim oPredefined = From R_PredefinedDTO In loPredefinedList
                                  Order By R_PredefinedDTO.lnIndex
                                  Select R_PredefinedDTO.loPredefineDock

                For Each loPredefine As R_PredefinedDock In oPredefined
                    Dim lform As R_FormBase
                    ' A predefined dock that yields no form instance is skipped.
                    loPredefine.R_GetInstance(lform)
                    If Not lform Is Nothing Then
                        Dim loDocWin As New R_DocumentWindow
                        loDocWin.Name = "DockWindow" + loPredefine.R_HeaderTitle.ToString.Trim
                        loDocWin.Text = loPredefine.R_HeaderTitle.ToString.Trim
                        loDocWin.R_IsPredefined = True
                        loDocWin.R_Form = lform
                        loDocWin.R_PredefinedDockComponent = loPredefine

                        loDocWin.AllowedDockState = AllowedDockState.TabbedDocument
                        lform.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
                        lform.TopLevel = False
                        lform.Dock = System.Windows.Forms.DockStyle.Fill
                        lform.ThemeName = "ControlDefaultEDIT"

                        loDocWin.Controls.Add(lform)
                        lform.Show()
                        loTemplateProgram.RadDockTemplate.AddDocument(loDocWin)
                    End If

                Next

            End If
        End If
        ' The parent window joins the main dock only after all child documents exist;
        ' _InitPredefine then runs once the whole layout is in place.
        goRadDock.AddDocument(loDockWindowParent)
        poTargetForm._InitPredefine()

    End Sub

    ''' <summary>
    ''' The list is passed as Object but must be a List(Of R_PredefinedDTO); found docks are
    ''' appended to it. Each dock is told its parent form before it is recorded.
    ''' </summary>
    Private Sub ReadComponents(poTargetForm As R_FormBase, ByRef poPredefinedList As Object)
        Dim loPredefinedList As List(Of R_PredefinedDTO) = DirectCast(poPredefinedList, List(Of R_PredefinedDTO))
        Dim loContainer As Object
        Dim loPredefinedDOck As R_PredefinedDTO
        ' A Container is enumerated through its Components collection; any other value is
        ' enumerated directly, late-bound.
        If TypeOf poTargetForm.R_Components Is System.ComponentModel.Container Then
            For Each loContainer In DirectCast(poTargetForm.R_Components, System.ComponentModel.Container).Components
                If TypeOf loContainer Is R_PredefinedDock Then
                    DirectCast(loContainer, R_PredefinedDock).R_SetFormParent(poTargetForm)
                    loPredefinedDOck = New R_PredefinedDTO
                    loPredefinedDOck.loPredefineDock = DirectCast(loContainer, R_PredefinedDock)
                    loPredefinedDOck.lnIndex = DirectCast(loContainer, R_PredefinedDock).R_DockIndex
                    loPredefinedList.Add(loPredefinedDOck)

                End If
            Next
        Else


            For Each loContainer In poTargetForm.R_Components
                If TypeOf loContainer Is R_PredefinedDock Then
                    DirectCast(loContainer, R_PredefinedDock).R_SetFormParent(poTargetForm)

                    loPredefinedDOck = New R_PredefinedDTO
                    loPredefinedDOck.loPredefineDock = DirectCast(loContainer, R_PredefinedDock)
                    loPredefinedDOck.lnIndex = DirectCast(loContainer, R_PredefinedDock).R_DockIndex
                    loPredefinedList.Add(loPredefinedDOck)

                End If

            Next
        End If

    End Sub

End Class

''' <summary>
''' Pairs a predefined dock with its R_DockIndex so CreateProgram can order the tabs.
''' </summary>
Friend Class R_PredefinedDTO

    Public Property lnIndex As Integer
    Public Property loPredefineDock As R_PredefinedDock

End Class
