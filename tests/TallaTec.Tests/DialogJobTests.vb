Imports TallaTec
Imports R_Common

''' <summary>An entity of the dialog and opener tests.</summary>
Public Class DlgCustomer
    Public Property Id As String
    Public Property Name As String
End Class

''' <summary>
''' A data-entry form as a caller builds one: a header conductor over a BindingSource, data buttons,
''' records kept in memory, and an R_LockUnlock handler that asks the stand-in locking service.
''' </summary>
Public Class DlgEntryForm
    Inherits R_FormBase

    Public ReadOnly Source As New BindingSource()
    Public ReadOnly Conductor As New R_Conductor()
    Public ReadOnly EditButton As New R_Edit()
    Public ReadOnly DeleteButton As New R_Delete()
    Public ReadOnly Records As New Dictionary(Of String, DlgCustomer)
    Public ReadOnly Deleted As New List(Of String)
    ''' <summary>Lock keys of this form are unique, so tests never share a record lock.</summary>
    Public ReadOnly KeyPrefix As String = "DLG|" & Guid.NewGuid().ToString("N") & "|"
    Public Property LockUser As String = "ADMIN"
    Public ReadOnly LockCalls As New List(Of String)

    Public Sub New()
        Name = "DlgEntryForm"
        Text = "Customers"
        Source.DataSource = GetType(DlgCustomer)
        Conductor.BeginInit()
        Conductor.R_BindingSource = Source
        Conductor.R_IsHeader = True
        Conductor.R_DisableDeleteConfirmation = True
        EditButton.R_ConductorSource = Conductor
        DeleteButton.R_ConductorSource = Conductor
        DeleteButton.Top = 30
        Controls.Add(EditButton)
        Controls.Add(DeleteButton)
        Conductor.EndInit()
        Records("C1") = New DlgCustomer With {.Id = "C1", .Name = "Alpha"}
        Records("C2") = New DlgCustomer With {.Id = "C2", .Name = "Beta"}
        AddHandler Conductor.R_ServiceGetRecord, Sub(poEntity As Object, ByRef poResult As Object)
                                                     Dim loRec As DlgCustomer = Nothing
                                                     If Records.TryGetValue(CType(poEntity, DlgCustomer).Id, loRec) Then poResult = loRec
                                                 End Sub
        AddHandler Conductor.R_ServiceDelete, Sub(poEntity As Object)
                                                  Deleted.Add(CType(poEntity, DlgCustomer).Id)
                                                  Records.Remove(CType(poEntity, DlgCustomer).Id)
                                              End Sub
        CType(Me, R_IFormAccess)._SetAccess("A,U,D,P,V")
    End Sub

    Public Function LockKey(ByVal pcId As String) As String
        Return KeyPrefix & pcId
    End Function

    Private Sub DlgEntryForm_R_LockUnlock(peLockUnlock As R_eLockUnlock, poEntity As Object, ByRef plSuccessLockUnlock As Boolean) Handles Me.R_LockUnlock
        Dim lcKey As String = LockKey(CType(poEntity, DlgCustomer).Id)
        LockCalls.Add(peLockUnlock.ToString() & " " & CType(poEntity, DlgCustomer).Id)
        If peLockUnlock = R_eLockUnlock.Lock Then
            plSuccessLockUnlock = DialogJobTests.Lock(lcKey, LockUser)
        Else
            plSuccessLockUnlock = DialogJobTests.Unlock(lcKey, LockUser)
        End If
    End Sub

    Public Sub ShowRecord(ByVal pcId As String)
        Conductor.R_GetEntity(New DlgCustomer With {.Id = pcId})
    End Sub

    Public ReadOnly Property Current As DlgCustomer
        Get
            Return TryCast(Source.Current, DlgCustomer)
        End Get
    End Property

End Class

''' <summary>A grid whose double click a test can raise, as the mouse does over a row.</summary>
Public Class DlgGrid
    Inherits R_RadGridView

    Public Sub DoubleClickFirstRow()
        OnMouseDoubleClick(New MouseEventArgs(MouseButtons.Left, 2, 5, 27, 0))
    End Sub
End Class

''' <summary>A find or lookup form: a grid and R_ReturnLookUpAndFind over the same list.</summary>
Public Class DlgPickForm
    Inherits R_FormBase

    Public ReadOnly Source As New BindingSource()
    Public ReadOnly Grid As New DlgGrid()
    Public ReadOnly Buttons As New R_ReturnLookUpAndFind()
    Public ReadOnly Received As New List(Of Object)

    Public Sub New(ByVal paRows As IEnumerable(Of DlgCustomer))
        Name = "DlgPickForm"
        Text = "Pick"
        Source.DataSource = paRows.ToList()
        Grid.BeginInit()
        Grid.Size = New Drawing.Size(300, 150)
        Grid.DataSource = Source
        Grid.Columns.Add(New R_GridViewTextBoxColumn With {.Name = "Id", .FieldName = "Id", .HeaderText = "Id"})
        Grid.Columns.Add(New R_GridViewTextBoxColumn With {.Name = "Name", .FieldName = "Name", .HeaderText = "Name"})
        Buttons.Top = 160
        Buttons.R_BindingSource = Source
        Controls.Add(Grid)
        Controls.Add(Buttons)
        Grid.EndInit()
    End Sub

    Private Sub DlgPickForm_R_Init_From_Master(poParameter As Object) Handles Me.R_Init_From_Master
        Received.Add(poParameter)
    End Sub
End Class

''' <summary>A popup form with R_ReturnPopUp; OK hands back the record typed in.</summary>
Public Class DlgPopupForm
    Inherits R_FormBase

    Public ReadOnly Buttons As New R_ReturnPopUp()
    Public Property Answer As DlgCustomer
    Public Property Action As Action(Of DlgPopupForm)

    Public Sub New()
        Name = "DlgPopupForm"
        Text = "Popup"
        Controls.Add(Buttons)
        AddHandler Buttons.R_SetPopUpResult, Sub(ByRef poResult As Object) poResult = Answer
    End Sub

    Protected Overrides Sub OnShown(e As EventArgs)
        MyBase.OnShown(e)
        ' The user's answer, given once the dialog shows.
        If Action IsNot Nothing Then BeginInvoke(Action, Me)
    End Sub
End Class

''' <summary>F7-F10: record lock, find, lookup and popup.</summary>
Public Class DialogJobTests

    Public Sub New()
        TestSession.StartServices()
    End Sub

    ''' <summary>Texts of the errors shown through R_DisplayException while poAct runs.</summary>
    Friend Shared Function ErrorsShown(ByVal poAct As Action) As List(Of String)
        Dim laErrors As New List(Of String)
        Using Modal.Errors(laErrors, Function(x) x.ErrDescp)
            poAct()
            Application.DoEvents()
        End Using
        Return laErrors
    End Function

    ''' <summary>
    ''' A service call from the UI thread, as the host's handler makes it. Under Mono the HTTP client may post
    ''' its completion to the WinForms synchronization context, which a blocked UI thread never runs; so the
    ''' call is made without one.
    ''' </summary>
    Friend Shared Function OffUi(Of T)(ByVal poCall As Func(Of T)) As T
        Dim loContext = Threading.SynchronizationContext.Current
        Threading.SynchronizationContext.SetSynchronizationContext(Nothing)
        Try
            Return poCall()
        Finally
            Threading.SynchronizationContext.SetSynchronizationContext(loContext)
        End Try
    End Function

    Friend Shared Function Lock(ByVal pcKey As String, ByVal pcUser As String) As Boolean
        Return OffUi(Function() R_LockingClient.R_Lock(New R_LockPar With {.RecordKey = pcKey, .UserId = pcUser})).IsSuccess
    End Function

    Friend Shared Function Unlock(ByVal pcKey As String, ByVal pcUser As String) As Boolean
        Return OffUi(Function() R_LockingClient.R_Unlock(New R_UnlockPar With {.RecordKey = pcKey, .UserId = pcUser})).IsSuccess
    End Function

    Friend Shared Function ErrorText(ByVal pcCode As String) As String
        Return R_ExternalException.R_GetClassError(pcCode, "", "", "").ErrDescp
    End Function

    <Fact>
    Public Sub F7_EditLocksTheRecordAtTheLockingServiceAndCancelReleasesIt()
        Using loForm As New DlgEntryForm()
            loForm.Show()
            loForm.ShowRecord("C1")
            Assert.True(loForm.EditButton.Enabled)

            Assert.Empty(ErrorsShown(Sub() loForm.EditButton.PerformClick()))
            Assert.Equal(R_Conductor.e_Mode.EditMode, loForm.Conductor.R_Mode)
            Assert.True(loForm.R_AlreadyLocked)
            ' A second user is refused while the form holds the record.
            Dim loOther = OffUi(Function() R_LockingClient.R_Lock(New R_LockPar With {.RecordKey = loForm.LockKey("C1"), .UserId = "USER1"}))
            Assert.False(loOther.IsSuccess)
            Assert.Equal("Locking by ADMIN", loOther.Exception.ErrorList(0).ErrDescp)
            Assert.Equal({"Lock C1"}, loForm.LockCalls)

            ' Cancel releases it.
            loForm.Conductor._CANCEL()
            Assert.Equal({"Lock C1", "Unlock C1"}, loForm.LockCalls)
            Assert.True(Lock(loForm.LockKey("C1"), "USER1"))
        End Using
    End Sub

    <Fact>
    Public Sub F7_RefusedLockStopsEditDeleteAndAddAndDropsTheChildrenToView()
        Using loForm As New DlgEntryForm()
            ' A detail conductor with its add button; its add locks the header's record.
            Dim loDetail As New R_Conductor()
            Dim loDetailAdd As New R_Add() With {.Top = 60}
            Dim llAdded As Boolean
            loDetail.BeginInit()
            loDetail.R_BindingSource = New BindingSource() With {.DataSource = GetType(DlgCustomer)}
            loDetail.R_ConductorParent = loForm.Conductor
            loDetailAdd.R_ConductorSource = loDetail
            loForm.Controls.Add(loDetailAdd)
            loDetail.EndInit()
            AddHandler loDetail.R_AfterAdd, Sub(ByRef poEntity As Object) llAdded = True
            loForm.Show()
            loForm.ShowRecord("C1")
            Assert.True(Lock(loForm.LockKey("C1"), "USER1"))

            ' Edit: EFC020, the form stays in normal mode, unlocked.
            Assert.Equal({ErrorText("EFC020")}, ErrorsShown(Sub() loForm.EditButton.PerformClick()))
            Assert.Equal(R_Conductor.e_Mode.NormalMode, loForm.Conductor.R_Mode)
            Assert.False(loForm.R_AlreadyLocked)
            Assert.False(loForm.R_IsCRUDActive)

            ' Detail add: the EFC019 message, and no add mode.
            Using loModal = Modal.MessageBoxes(DialogResult.OK)
                loDetail._ADD()
                Assert.Equal({"CONDUCTOR._ADD - " & ErrorText("EFC019")}, loModal.Texts)
            End Using
            Assert.False(llAdded)
            Assert.NotEqual(R_Conductor.e_Mode.AddMode, loDetail.R_Mode)
            Assert.False(loForm.R_IsCRUDActive)

            ' Delete: EFC021, nothing deleted, the record still shown.
            Assert.Contains(ErrorText("EFC021"), ErrorsShown(Sub() loForm.DeleteButton.PerformClick()))
            Assert.Empty(loForm.Deleted)
            Assert.Equal("C1", loForm.Current.Id)

            ' A detail lock (as R_Detail/R_PopUp take it): EFC040 and the header and children get "V".
            Assert.Equal({ErrorText("EFC040")}, ErrorsShown(Sub() loForm.R_LockUnlockSubDetail(R_eLockUnlock.Lock)))
            Assert.False(loForm.EditButton.Enabled)
            Assert.False(loForm.DeleteButton.Enabled)
            Assert.Equal("V", CType(loForm, R_IFormAccess).R_AccessDetail)

            ' Once the other user lets go, delete locks, deletes and unlocks.
            Assert.True(Unlock(loForm.LockKey("C1"), "USER1"))
            CType(loForm, R_IFormAccess)._SetAccess("A,U,D,P,V")
            Assert.Empty(ErrorsShown(Sub() loForm.DeleteButton.PerformClick()))
            Assert.Equal({"C1"}, loForm.Deleted)
            Assert.True(Lock(loForm.LockKey("C1"), "USER1"))
        End Using
    End Sub

    <Fact>
    Public Sub F7_FindWithLockLocksTheFoundRecordAndUnlocksItWhenAnotherIsFound()
        Using loForm As New DlgEntryForm()
            loForm.R_FindWithLock = True
            loForm.Show()
            loForm.ShowRecord("C1")
            Assert.True(loForm.R_AlreadyLocked)
            loForm.ShowRecord("C2")
            Assert.Equal({"Lock C1", "Unlock C1", "Lock C2"}, loForm.LockCalls)
            Assert.True(Lock(loForm.LockKey("C1"), "USER1"))
            Assert.False(Lock(loForm.LockKey("C2"), "USER1"))
        End Using
    End Sub

    <Fact>
    Public Sub F8_FindFormReturnsTheChosenRowByDoubleClickOrOk()
        Using loForm As New DlgEntryForm()
            Dim loFind As New R_Find() With {.Top = 60}
            loFind.R_ConductorSource = loForm.Conductor
            loForm.Controls.Add(loFind)
            Dim loPick As DlgPickForm = Nothing
            Dim laModels As New List(Of R_eFindModel)
            AddHandler loFind.R_Before_Open_Form, Sub(ByRef poForm As R_FormBase, ByRef poPar As Object)
                                                      loPick = New DlgPickForm(loForm.Records.Values)
                                                      poForm = loPick
                                                      poPar = "find-par"
                                                  End Sub
            AddHandler loFind.R_FindModel, Sub(ByRef peModel As R_eFindModel, poObject As Object) laModels.Add(peModel)
            AddHandler loFind.R_Return_Find, Sub(poObject As Object) loForm.Conductor.R_GetEntity(poObject)
            loForm.Show()

            loFind.PerformClick()
            Assert.True(loPick.Visible)
            Assert.False(loPick.Modal)
            Assert.Same(loForm, loPick.Owner)
            Assert.False(loForm.Enabled)
            Assert.Equal(R_eFormModel.Find, loPick.R_FormModel)
            Assert.Equal({"find-par"}, loPick.Received)

            ' Double click on the grid: the current row comes back and the find form closes.
            loPick.Source.Position = 1
            loPick.Grid.DoubleClickFirstRow()
            Assert.False(loPick.Visible)
            Assert.True(loForm.Enabled)
            Assert.Equal("C2", loForm.Current.Id)
            Assert.Equal(R_eFindModel.Normal, laModels.Single())

            ' OK of R_ReturnLookUpAndFind does the same.
            loFind.PerformClick()
            loPick.Source.Position = 0
            loPick.Buttons.R_OKButton.PerformClick()
            Assert.False(loPick.Visible)
            Assert.True(loForm.Enabled)
            Assert.Equal("C1", loForm.Current.Id)
        End Using
    End Sub

    <Fact>
    Public Sub F8_FindModelNoDisplayReturnsNothingAndValueChangeDropsToView()
        Using loForm As New DlgEntryForm()
            Dim loFind As New R_Find()
            loFind.R_ConductorSource = loForm.Conductor
            loForm.Controls.Add(loFind)
            Dim leModel As R_eFindModel
            Dim laReturned As New List(Of Object)
            Dim loPick As DlgPickForm = Nothing
            AddHandler loFind.R_Before_Open_Form, Sub(ByRef poForm As R_FormBase, ByRef poPar As Object)
                                                      loPick = New DlgPickForm(loForm.Records.Values)
                                                      poForm = loPick
                                                  End Sub
            AddHandler loFind.R_FindModel, Sub(ByRef peModel As R_eFindModel, poObject As Object) peModel = leModel
            AddHandler loFind.R_Return_Find, Sub(poObject As Object)
                                                 laReturned.Add(poObject)
                                                 If poObject IsNot Nothing Then loForm.Conductor.R_GetEntity(poObject)
                                             End Sub
            loForm.Show()
            loForm.ShowRecord("C1")

            leModel = R_eFindModel.NoDisplay
            loFind.PerformClick()
            loPick.Buttons.R_OKButton.PerformClick()
            Assert.Equal({CObj(Nothing)}, laReturned)
            Assert.True(loForm.EditButton.Enabled)

            leModel = R_eFindModel.ValueChange
            loFind.PerformClick()
            loPick.Source.Position = 1
            loPick.Buttons.R_OKButton.PerformClick()
            Assert.Equal("C2", loForm.Current.Id)
            Assert.False(loForm.EditButton.Enabled)
            Assert.Equal("V", CType(loForm, R_IFormAccess).R_AccessDetail)
        End Using
    End Sub

    <Fact>
    Public Sub F9_LookUpFillsTheTwoTextBoxesFromTheChosenRow()
        Using loForm As New DlgEntryForm()
            Dim loValue As New R_RadTextBox() With {.Top = 60}
            Dim loDescription As New R_RadTextBox() With {.Top = 90}
            Dim loLookUp As New R_LookUp() With {.Top = 120, .R_TextBox_Value = loValue, .R_TextBox_Description = loDescription, .R_Field_Value = "Id", .R_Field_Description = "Name"}
            loForm.Controls.AddRange({loValue, loDescription, loLookUp})
            Dim loPick As DlgPickForm = Nothing
            Dim laReturned As New List(Of Object)
            AddHandler loLookUp.R_Before_Open_Form, Sub(ByRef poForm As R_FormBase, ByRef poPar As Object)
                                                        loPick = New DlgPickForm(loForm.Records.Values)
                                                        poForm = loPick
                                                    End Sub
            AddHandler loLookUp.R_Return_LookUp, Sub(poObject As Object) laReturned.Add(poObject)
            loForm.Show()

            loLookUp.PerformClick()
            Assert.True(loPick.Visible)
            Assert.False(loForm.Enabled)
            Assert.Equal(R_eFormModel.LookUp, loPick.R_FormModel)
            loPick.Source.Position = 1
            Assert.Empty(ErrorsShown(Sub() loPick.Buttons.R_OKButton.PerformClick()))
            Assert.Equal("C2", loValue.Text)
            Assert.Equal("Beta", loDescription.Text)
            Assert.True(loDescription.ReadOnly)
            Assert.Equal("C2", CType(laReturned.Single(), DlgCustomer).Id)
            Assert.True(loForm.Enabled)
            Assert.False(loPick.Visible)

            ' A field the row does not have: EFC051 with its name, no return, the owner usable again.
            loLookUp.R_Field_Description = "City"
            loLookUp.PerformClick()
            Dim laErrors = ErrorsShown(Sub() loPick.Buttons.R_OKButton.PerformClick())
            Assert.Equal({String.Format(ErrorText("EFC051"), "City")}, laErrors)
            Assert.Single(laReturned)
            Assert.True(loForm.Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub F10_PopUpWithLockHandsBackTheClonedEntityAndReleasesTheLock()
        Using loForm As New DlgEntryForm()
            Dim loPopUp As New R_PopUp() With {.Top = 60, .R_WithLock = True}
            loForm.Controls.Add(loPopUp)
            Dim loAnswer As New DlgCustomer With {.Id = "C9", .Name = "Answer"}
            Dim laAfter As New List(Of String)
            Dim loAct As Action(Of DlgPopupForm) = Nothing
            Dim llHeldMeanwhile As Boolean
            AddHandler loPopUp.R_Before_Open_Form, Sub(ByRef poForm As R_FormBase, ByRef poPar As Object) poForm = New DlgPopupForm With {.Answer = loAnswer, .Action = loAct}
            AddHandler loPopUp.R_After_Open_Form, Sub(peResult As DialogResult, poEntity As Object)
                                                      laAfter.Add(peResult.ToString() & " " & If(poEntity Is Nothing, "-", CType(poEntity, DlgCustomer).Name & If(poEntity Is loAnswer, " same", " clone")))
                                                  End Sub
            loForm.Show()
            loForm.ShowRecord("C1")

            loAct = Sub(f)
                        llHeldMeanwhile = Not Lock(loForm.LockKey("C1"), "USER1")
                        f.Buttons.R_OKButton.PerformClick()
                    End Sub
            Assert.Empty(ErrorsShown(Sub() loPopUp.PerformClick()))
            Assert.True(llHeldMeanwhile)
            Assert.Equal({"OK Answer clone"}, laAfter)
            Assert.Equal(DialogResult.OK, loForm.R_PopUpResult)
            Assert.True(loForm.Enabled)
            Assert.Equal("Lock C1", loForm.LockCalls.First())
            Assert.Equal("Unlock C1", loForm.LockCalls.Last())
            Assert.True(Lock(loForm.LockKey("C1"), "USER1"))
            Assert.True(Unlock(loForm.LockKey("C1"), "USER1"))

            ' Without lock, Cancel: no entity, no lock asked for.
            loPopUp.R_WithLock = False
            loForm.LockCalls.Clear()
            loAct = Sub(f) f.Buttons.R_CancelButton.PerformClick()
            loPopUp.PerformClick()
            Assert.Equal({"OK Answer clone", "Cancel -"}, laAfter)
            Assert.Empty(loForm.LockCalls)
        End Using
    End Sub

    <Fact>
    Public Sub F10_MenuPopupItemGetsItsFormFromTheDropDownButtonAndReportsTheResult()
        Using loForm As New DlgEntryForm()
            Dim loDrop As New R_RadDropDownButton() With {.Top = 60}
            Dim loItem As New R_RadMenuPopupItem() With {.R_WithLock = True}
            loDrop.Items.Add(loItem)
            loForm.Controls.Add(loDrop)
            Dim loAnswer As New DlgCustomer With {.Id = "C8", .Name = "Menu answer"}
            Dim laAfter As New List(Of String)
            Dim loPopup As DlgPopupForm = Nothing
            AddHandler loItem.R_Before_Open_Form, Sub(ByRef poForm As R_FormBase, ByRef poPar As Object)
                                                      loPopup = New DlgPopupForm With {.Answer = loAnswer, .Action = Sub(f) f.Buttons.R_OKButton.PerformClick()}
                                                      poForm = loPopup
                                                  End Sub
            AddHandler loItem.R_After_Open_Form, Sub(peResult As DialogResult, poEntity As Object) laAfter.Add(peResult.ToString() & " " & CType(poEntity, DlgCustomer).Name)
            loForm.Show()
            loForm.ShowRecord("C1")

            loDrop.ShowDropDown()
            Assert.Same(loForm, loItem.R_FormParent)
            Assert.Empty(ErrorsShown(Sub() loItem.PerformClick()))
            Assert.Equal(R_eFormModel.PopUp, loPopup.R_FormModel)
            Assert.Equal({"OK Menu answer"}, laAfter)
            Assert.Equal({"Lock C1", "Unlock C1"}, loForm.LockCalls)
            Assert.True(loForm.Enabled)
        End Using
    End Sub

End Class
