Imports R_Common
Imports TallaTec
Imports Telerik.WinControls.UI

''' <summary>
''' Jobs F1-F6, F14, F15: the data-entry form of FormJobForm driven as a user drives it (data
''' buttons clicked, text typed, message boxes and the error form answered).
''' </summary>
Public Class FormJobTests

    Public Sub New()
        TestSession.InitGlobals()
    End Sub

    ''' <summary>The form as a host opens it: access letters, then shown, with one stored record.</summary>
    Private Shared Function OpenForm(Optional ByVal pcAccess As String = "A,U,D,P,V") As FormJobForm
        Dim loForm As New FormJobForm()
        loForm.Store("C1") = New FormJobCustomer With {.CCODE = "C1", .CNAME = "ALPHA"}
        CType(loForm, R_IFormAccess)._SetAccess(pcAccess)
        loForm.Show()
        Application.DoEvents()
        Return loForm
    End Function

    Private Shared Sub ShowC1(ByVal poForm As FormJobForm)
        poForm.conCustomer.R_GetEntity(New FormJobCustomer With {.CCODE = "C1"})
        poForm.Log.Clear()
    End Sub

    ''' <summary>Enabled state of Add, Edit, Save, Delete as a four-letter mask ("AE-D").</summary>
    Private Shared Function Buttons(ByVal poForm As FormJobForm) As String
        Return If(poForm.btnAdd.Enabled, "A", "-") & If(poForm.btnEdit.Enabled, "E", "-") &
               If(poForm.btnSave.Enabled, "S", "-") & If(poForm.btnDelete.Enabled, "D", "-")
    End Function

    ''' <summary>The rows of the error forms shown meanwhile: "errno|description".</summary>
    Private Shared Function ErrorRows(ByVal poModal As Modal) As List(Of String)
        Return poModal.Seen.SelectMany(Function(f) f.Controls.OfType(Of RadGridView)().First().Rows.Select(Function(r) CType(r.DataBoundItem, R_Error).ErrNo & "|" & CType(r.DataBoundItem, R_Error).ErrDescp)).ToList()
    End Function

    <Fact>
    Public Sub F1_GetEntityShowsTheRecord()
        Using loForm = OpenForm()
            Assert.Equal("A---", Buttons(loForm))
            loForm.conCustomer.R_GetEntity(New FormJobCustomer With {.CCODE = "C1"})

            Assert.Equal("ALPHA", loForm.txtName.Text)
            Assert.Equal("C1", loForm.txtCode.Text)
            Assert.Equal({"GetRecord", "Display C1", "Evaluate C1"}, loForm.Log.ToArray())
            Assert.Equal(R_Conductor.e_Mode.NormalMode, loForm.conCustomer.R_Mode)
            Assert.Equal("AE-D", Buttons(loForm))
        End Using
    End Sub

    <Fact>
    Public Sub F1_MissingRecordGivesEfc017AndClearsTheForm()
        Using loForm = OpenForm()
            ShowC1(loForm)
            Using loModal = Modal.Forms(Of R_ErrorForm)()
                loForm.conCustomer.R_GetEntity(New FormJobCustomer With {.CCODE = "C9"})
                Assert.Equal("efc017", ErrorRows(loModal).Single().Split("|"c)(0))
            End Using
            Assert.Equal(0, loForm.bsCustomer.Count)
            Assert.Equal("", loForm.txtName.Text)
            Assert.DoesNotContain("Display C9", loForm.Log)

            ' With R_DisableDataNotFound the same miss shows nothing.
            loForm.conCustomer.R_DisableDataNotFound = True
            Using loModal = Modal.Forms(Of R_ErrorForm)()
                loForm.conCustomer.R_GetEntity(New FormJobCustomer With {.CCODE = "C9"})
                Assert.Empty(loModal.Seen)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub F2_AddButtonStartsANewRecordAndSaveStoresIt()
        Using loForm = OpenForm()
            ShowC1(loForm)
            loForm.btnAdd.PerformClick()

            Assert.Equal({"BeforeAdd", "AfterAdd", "Display "}, loForm.Log.ToArray())
            Assert.Equal(R_Conductor.e_Mode.AddMode, loForm.conCustomer.R_Mode)
            Assert.Equal("(new)", loForm.txtName.Text)
            Assert.Equal("", loForm.txtCode.Text)
            Assert.True(loForm.txtCode.Enabled)
            Assert.True(loForm.txtName.Enabled)
            Assert.Equal("--S-", Buttons(loForm))
            Assert.True(loForm.R_IsCRUDActive)

            FormJobForm.TypeInto(loForm.txtCode, "C2")
            FormJobForm.TypeInto(loForm.txtName, "gamma")
            loForm.btnSave.PerformClick()

            Assert.Equal("GAMMA", loForm.Store("C2").CNAME)
            Assert.Equal("GAMMA", loForm.txtName.Text)
            Assert.Equal(R_Conductor.e_Mode.NormalMode, loForm.conCustomer.R_Mode)
            Assert.Contains("AfterSave AddMode", loForm.Log)
            Assert.False(loForm.R_IsCRUDActive)
        End Using
    End Sub

    <Fact>
    Public Sub F2_BeforeAddCancelKeepsTheShownRecord()
        Using loForm = OpenForm()
            ShowC1(loForm)
            loForm.CancelAdd = True
            loForm.btnAdd.PerformClick()

            Assert.Equal({"BeforeAdd"}, loForm.Log.ToArray())
            Assert.Equal(R_Conductor.e_Mode.NormalMode, loForm.conCustomer.R_Mode)
            Assert.Equal("ALPHA", loForm.txtName.Text)
            Assert.Equal("AE-D", Buttons(loForm))
            Assert.False(loForm.R_IsCRUDActive)
        End Using
    End Sub

    <Fact>
    Public Sub F3_EditAndSaveRebindsTheServiceResult()
        Using loForm = OpenForm()
            ShowC1(loForm)
            loForm.btnEdit.PerformClick()
            Assert.Equal(R_Conductor.e_Mode.EditMode, loForm.conCustomer.R_Mode)
            Assert.False(loForm.txtCode.Enabled)
            Assert.True(loForm.txtName.Enabled)
            Assert.Equal("--S-", Buttons(loForm))

            FormJobForm.TypeInto(loForm.txtName, "  beta ")
            loForm.btnSave.PerformClick()

            Assert.Equal({"Display C1", "Validation", "Saving", "ServiceSave EditMode", "Display C1", "AfterSave EditMode"}, loForm.Log.ToArray())
            Assert.Equal("BETA", loForm.Store("C1").CNAME)
            Assert.Equal("BETA", loForm.txtName.Text)
            Assert.Equal(R_Conductor.e_Mode.NormalMode, loForm.conCustomer.R_Mode)
            Assert.Equal("AE-D", Buttons(loForm))
        End Using
    End Sub

    <Fact>
    Public Sub F3_ValidationCancelAndErrorProviderStopTheSave()
        Using loForm = OpenForm()
            ShowC1(loForm)

            ' R_Validation cancels (no code): nothing saved, no message, still adding.
            loForm.btnAdd.PerformClick()
            FormJobForm.TypeInto(loForm.txtName, "delta")
            Using loModal = Modal.Forms(Of R_ErrorForm)()
                loForm.btnSave.PerformClick()
                Assert.Empty(loModal.Seen)
            End Using
            Assert.DoesNotContain("Saving", loForm.Log)
            Assert.Equal(R_Conductor.e_Mode.AddMode, loForm.conCustomer.R_Mode)
            loForm.conCustomer._CANCEL()

            ' An error left on the registered error provider is shown and stops the save.
            loForm.btnEdit.PerformClick()
            FormJobForm.TypeInto(loForm.txtName, "")
            loForm.Log.Clear()
            Using loModal = Modal.Forms(Of R_ErrorForm)()
                loForm.btnSave.PerformClick()
                Assert.Contains("Name is required", ErrorRows(loModal).Single())
            End Using
            Assert.DoesNotContain("Saving", loForm.Log)
            Assert.Equal(R_Conductor.e_Mode.EditMode, loForm.conCustomer.R_Mode)
            Assert.Equal("ALPHA", loForm.Store("C1").CNAME)

            ' Corrected, the save goes through.
            FormJobForm.TypeInto(loForm.txtName, "epsilon")
            loForm.btnSave.PerformClick()
            Assert.Equal("EPSILON", loForm.Store("C1").CNAME)
            Assert.Equal(R_Conductor.e_Mode.NormalMode, loForm.conCustomer.R_Mode)
        End Using
    End Sub

    <Fact>
    Public Sub F3_SaveWithNothingFromTheServiceGivesEfc017()
        Using loForm = OpenForm()
            ShowC1(loForm)
            loForm.btnEdit.PerformClick()
            loForm.ServiceSaveReturnsNothing = True
            Using loModal = Modal.Forms(Of R_ErrorForm)()
                loForm.btnSave.PerformClick()
                Assert.Equal("efc017", ErrorRows(loModal).Single().Split("|"c)(0))
            End Using
            Assert.DoesNotContain("AfterSave EditMode", loForm.Log)
            Assert.Equal(0, loForm.bsCustomer.Count)
        End Using
    End Sub

    <Fact>
    Public Sub F4_DeleteAsksAndRemovesTheRecord()
        Using loForm = OpenForm()
            ShowC1(loForm)
            Using loModal = Modal.MessageBoxes(DialogResult.Yes)
                loForm.btnDelete.PerformClick()
                Assert.Equal({"Delete this record?"}, loModal.Texts.ToArray())
            End Using

            Assert.False(loForm.Store.ContainsKey("C1"))
            Assert.Equal(0, loForm.bsCustomer.Count)
            Assert.Equal("", loForm.txtCode.Text)
            Assert.Equal("", loForm.txtName.Text)
            Assert.Equal({"ServiceDelete", "Display -", "AfterDelete"}, loForm.Log.ToArray())
            Assert.Equal("A---", Buttons(loForm))
        End Using
    End Sub

    <Fact>
    Public Sub F4_DeleteConfirmationNoAndDisabled()
        Using loForm = OpenForm()
            ShowC1(loForm)
            Using loModal = Modal.MessageBoxes(DialogResult.No)
                loForm.btnDelete.PerformClick()
                Assert.Single(loModal.Texts)
            End Using
            Assert.True(loForm.Store.ContainsKey("C1"))
            Assert.Equal("ALPHA", loForm.txtName.Text)
            Assert.Empty(loForm.Log)

            loForm.conCustomer.R_DisableDeleteConfirmation = True
            Using loModal = Modal.MessageBoxes(DialogResult.No)
                loForm.btnDelete.PerformClick()
                Assert.Empty(loModal.Texts)
            End Using
            Assert.False(loForm.Store.ContainsKey("C1"))
        End Using
    End Sub

    <Fact>
    Public Sub F5_CancelRestoresTheEntity()
        Using loForm = OpenForm()
            ShowC1(loForm)
            loForm.btnEdit.PerformClick()
            FormJobForm.TypeInto(loForm.txtName, "changed")
            loForm.conCustomer._CANCEL()

            Assert.Equal("ALPHA", loForm.txtName.Text)
            Assert.Equal("ALPHA", CType(loForm.bsCustomer.Current, FormJobCustomer).CNAME)
            Assert.Equal(R_Conductor.e_Mode.NormalMode, loForm.conCustomer.R_Mode)
            Assert.Equal("AE-D", Buttons(loForm))
            Assert.False(loForm.R_IsCRUDActive)

            ' Cancelling an add brings back the record shown before it.
            loForm.btnAdd.PerformClick()
            FormJobForm.TypeInto(loForm.txtCode, "C7")
            loForm.conCustomer._CANCEL()
            Assert.Equal("C1", loForm.txtCode.Text)
            Assert.Equal(1, loForm.bsCustomer.Count)
            Assert.False(loForm.Store.ContainsKey("C7"))

            ' With the cancel confirmation on, No keeps the typed text and Yes restores.
            loForm.conCustomer.R_DisableCancelConfirmation = False
            loForm.btnEdit.PerformClick()
            FormJobForm.TypeInto(loForm.txtName, "changed")
            loForm.Locks.Clear()
            Using loModal = Modal.MessageBoxes(DialogResult.No)
                loForm.conCustomer._CANCEL()
                Assert.Equal({"Cancel the changes made to this record?"}, loModal.Texts.ToArray())
            End Using
            Assert.Equal("changed", loForm.txtName.Text)
            Assert.Equal(R_Conductor.e_Mode.EditMode, loForm.conCustomer.R_Mode)
            ' The edit goes on: the record stays locked and the form stays in its CRUD state.
            Assert.Empty(loForm.Locks)
            Assert.True(loForm.R_IsCRUDActive)
            Using loModal = Modal.MessageBoxes(DialogResult.Yes)
                loForm.conCustomer._CANCEL()
            End Using
            Assert.Equal("ALPHA", loForm.txtName.Text)
            Assert.Equal(R_Conductor.e_Mode.NormalMode, loForm.conCustomer.R_Mode)
        End Using
    End Sub

    <Fact>
    Public Sub F6_ControlsAndPanelFollowTheMode()
        Using loForm = OpenForm()
            ' init: nothing to type in; the child's panel is untouched by the header's init.
            Assert.False(loForm.txtCode.Enabled)
            Assert.False(loForm.txtName.Enabled)
            ShowC1(loForm)
            Assert.False(loForm.txtName.Enabled)
            Assert.True(loForm.pnlContact.Enabled)

            loForm.btnEdit.PerformClick()
            Assert.False(loForm.pnlContact.Enabled)
            loForm.btnSave.PerformClick()
            Assert.True(loForm.pnlContact.Enabled)
            Assert.False(loForm.txtName.Enabled)

            loForm.btnAdd.PerformClick()
            Assert.False(loForm.pnlContact.Enabled)
            loForm.conCustomer._CANCEL()
            Assert.True(loForm.pnlContact.Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub F6_GroupBoxOfAChildGridFollowsTheHeader()
        Using loForm As New FormJobForm()
            ' A child grid conductor with its group box, added as the designer would.
            Dim loConductor As New R_ConductorGrid()
            Dim loGroup As New R_RadGroupBox() With {.Text = "Contacts"}
            Dim loGrid As New R_RadGridView()
            CType(loConductor, ComponentModel.ISupportInitialize).BeginInit()
            loGrid.R_ConductorGridSource = loConductor
            loGroup.R_ConductorGridSource = loConductor
            loConductor.R_ConductorParent = loForm.conCustomer
            loConductor.R_RadGroupBox = loGroup
            loGroup.Controls.Add(loGrid)
            loForm.Controls.Add(loGroup)
            CType(loConductor, ComponentModel.ISupportInitialize).EndInit()
            loForm.Store("C1") = New FormJobCustomer With {.CCODE = "C1", .CNAME = "ALPHA"}
            CType(loForm, R_IFormAccess)._SetAccess("A,U,D,P,V")
            loForm.Show()
            Application.DoEvents()

            ShowC1(loForm)
            ' normal: enabled only when the grid has data (it has none).
            Assert.False(loGroup.Enabled)
            loForm.btnEdit.PerformClick()
            Assert.False(loGroup.Enabled)
            loForm.btnSave.PerformClick()
            Assert.True(loGroup.Enabled)
            loForm.btnAdd.PerformClick()
            Assert.False(loGroup.Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub F6_AccessLettersReachTheButtonsAndTheChildren()
        Dim laCases = {New With {.Access = "V", .Buttons = "----", .Child = "V"},
                       New With {.Access = "A,V", .Buttons = "A---", .Child = "V"},
                       New With {.Access = "U,V", .Buttons = "-E--", .Child = "A,U,D,P,V"},
                       New With {.Access = "D,V", .Buttons = "---D", .Child = "V"},
                       New With {.Access = " A,U,D,P,V ", .Buttons = "AE-D", .Child = "A,U,D,P,V"}}
        For Each loCase In laCases
            Using loForm = OpenForm(loCase.Access)
                ShowC1(loForm)
                Assert.Equal(loCase.Buttons, Buttons(loForm))
                Assert.Equal(loCase.Child, CType(loForm, R_IFormAccess).R_AccessDetail)
                Assert.Equal(loCase.Access.Trim(), loForm.R_Access)
            End Using
        Next

        ' A header added with "A" only gives its children full access once it is saved.
        Using loForm = OpenForm("A,V")
            loForm.btnAdd.PerformClick()
            FormJobForm.TypeInto(loForm.txtCode, "C5")
            loForm.btnSave.PerformClick()
            Assert.Equal("A,U,D,P,V", CType(loForm, R_IFormAccess).R_AccessDetail)
            Assert.Equal("A---", Buttons(loForm))
        End Using

        ' Access changed while a record is shown takes effect at once.
        Using loForm = OpenForm("V")
            ShowC1(loForm)
            CType(loForm, R_IFormAccess)._SetAccess("U")
            Assert.Equal("-E--", Buttons(loForm))
        End Using
    End Sub

    <Fact>
    Public Sub F14_DisplayExceptionShowsErrorsWithDetails()
        Using loForm = OpenForm()
            Dim loEx As New R_Exception()
            Dim loError As New R_Error("E01", "Customer is used")
            loError.ErrorDetails.Add(New R_ErrorDetail("D1", "Invoice 7"))
            loError.ErrorDetails.Add(New R_ErrorDetail("D2", "Invoice 9"))
            loEx.Add(loError)
            loEx.Add("E02", "Second")

            Dim loGrid As RadGridView = Nothing
            Dim loErrors As List(Of R_Error) = Nothing
            Using loModal = Modal.Forms(Of R_ErrorForm)(Sub(f)
                                                             loGrid = f.Controls.OfType(Of RadGridView)().First()
                                                             loErrors = loGrid.Rows.Select(Function(r) CType(r.DataBoundItem, R_Error)).ToList()
                                                         End Sub)
                loForm.R_DisplayException(loEx)
                Assert.Single(loModal.Seen)
            End Using

            Assert.Equal({"E01", "E02"}, loErrors.Select(Function(e) e.ErrNo).ToArray())
            Assert.IsType(Of GridViewHierarchyRowInfo)(loGrid.Rows(0))
            Dim loRelation = loGrid.Relations.Single()
            Assert.Equal("ErrorDetails", loRelation.ParentColumnNames(0))
            Assert.Equal("ErrorDetails", loRelation.ChildColumnNames(0))
            Assert.Equal({"ErrNo", "ErrDescp"}, loRelation.ChildTemplate.Columns.Select(Function(c) c.FieldName).ToArray())
            Assert.Equal({"D1", "D2"}, loErrors(0).ErrorDetails.Select(Function(d) d.ErrNo).ToArray())

            ' An exception without errors shows nothing.
            Using loModal = Modal.Forms(Of R_ErrorForm)()
                loForm.R_DisplayException(New R_Exception())
                Assert.Empty(loModal.Seen)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub F15_CloseAsksWhileCrudIsActive()
        Using loForm = OpenForm()
            loForm.R_ShowCloseConfirmation = True
            ShowC1(loForm)

            ' Not editing: closes without a question (a second form is used for this).
            Using loOther = OpenForm()
                loOther.R_ShowCloseConfirmation = True
                Using loModal = Modal.MessageBoxes(DialogResult.Cancel)
                    loOther.Close()
                    Assert.Empty(loModal.Texts)
                End Using
                Assert.False(loOther.Visible)
                Assert.Equal(1, loOther.ClosingSeen)
            End Using

            loForm.btnEdit.PerformClick()
            Using loModal = Modal.MessageBoxes(DialogResult.Cancel)
                loForm.Close()
                Assert.Equal({"Close ? Changes that are not saved will be lost."}, loModal.Texts.ToArray())
            End Using
            Assert.True(loForm.Visible)
            Assert.Equal(1, loForm.ClosingSeen)

            ' An R_FormClosing handler can keep the form open after an OK.
            loForm.CancelClosing = True
            Using loModal = Modal.MessageBoxes(DialogResult.OK)
                loForm.Close()
                Assert.Single(loModal.Texts)
            End Using
            Assert.True(loForm.Visible)

            loForm.CancelClosing = False
            loForm.Locks.Clear()
            Using loModal = Modal.MessageBoxes(DialogResult.OK)
                loForm.Close()
                Assert.Single(loModal.Texts)
            End Using
            Assert.False(loForm.Visible)
            Assert.Equal(3, loForm.ClosingSeen)
            ' The record held is unlocked on close.
            Assert.Equal({"Unlock C1"}, loForm.Locks.ToArray())
        End Using

        ' Hosted as R_RunProg hosts a program (a TemplateProgram in the program's tab), closing that
        ' tab while editing asks with the tab's tool tip: Cancel keeps the tab, OK closes it and unlocks.
        Using loHost As New Form(), loTabbed As New FormJobForm() With {.R_ShowCloseConfirmation = True, .FormBorderStyle = FormBorderStyle.None, .TopLevel = False}
            Dim loDock As New Telerik.WinControls.UI.Docking.RadDock With {.Dock = DockStyle.Fill}
            Dim loTab As New R_DocumentWindow With {.ToolTipText = "Customers"}
            Dim loProgram As New TallaTec.Controls.Dock.TemplateProgram With {.FormBorderStyle = FormBorderStyle.None, .TopLevel = False, .Dock = DockStyle.Fill}
            Dim loChild As New R_DocumentWindow With {.R_Form = loTabbed}
            loHost.Controls.Add(loDock)
            loTab.Controls.Add(loProgram)
            loChild.Controls.Add(loTabbed)
            loProgram.RadDockTemplate.AddDocument(loChild)
            loDock.AddDocument(loTab)
            AddHandler loDock.DockWindowClosing, Sub(s, e) loTabbed.R_Closing(e)
            loTabbed.Store("C1") = New FormJobCustomer With {.CCODE = "C1", .CNAME = "ALPHA"}
            CType(loTabbed, R_IFormAccess)._SetAccess("A,U,D,P,V")
            loHost.Show() : loProgram.Show() : loTabbed.Show()
            ShowC1(loTabbed)
            loTabbed.btnEdit.PerformClick()
            loTabbed.Locks.Clear()

            Using loModal = Modal.MessageBoxes(DialogResult.Cancel)
                loDock.CloseWindow(loTab)
                Assert.Equal({"Close Customers? Changes that are not saved will be lost."}, loModal.Texts.ToArray())
            End Using
            Assert.NotNull(loTab.Parent)
            Assert.Equal(R_Conductor.e_Mode.EditMode, loTabbed.conCustomer.R_Mode)
            Using loModal = Modal.MessageBoxes(DialogResult.OK)
                loDock.CloseWindow(loTab)
                Assert.Single(loModal.Texts)
            End Using
            Assert.Null(loTab.Parent)
            Assert.Equal({"Unlock C1"}, loTabbed.Locks.ToArray())
        End Using
    End Sub

    <Fact>
    Public Sub F15_InitFromMasterSetsTheIconFromResources()
        Using loForm As New FormJobForm()
            loForm._InitFromMaster(Nothing, R_eFormModel.MainForm, Nothing)
            Dim loResources As New Resources.ResourceManager("TallaTec.Resources", GetType(R_FormBase).Assembly)
            Dim loIcon = CType(loResources.GetObject("icon"), Drawing.Icon)
            Dim loBytes = Function(poIcon As Drawing.Icon)
                              Using loStream As New IO.MemoryStream()
                                  poIcon.Save(loStream)
                                  Return loStream.ToArray()
                              End Using
                          End Function
            Assert.Equal(loBytes(loIcon), loBytes(loForm.Icon))
        End Using
    End Sub

End Class
