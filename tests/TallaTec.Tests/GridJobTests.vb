Imports System.Drawing
Imports System.Runtime.Serialization
Imports TallaTec
Imports Telerik.WinControls.UI

''' <summary>The record of the grid tests (cloned through DataContract, as the library clones).</summary>
<Serializable, DataContract>
Public Class GridItem
    <DataMember> Public Property CID As String
    <DataMember> Public Property CNAME As String
    <DataMember> Public Property NSEQ As Integer

    Public Function Copy() As GridItem
        Return DirectCast(MemberwiseClone(), GridItem)
    End Function
End Class

''' <summary>An R_RadGridView that lets the test press keys as a user does.</summary>
Public Class KeyGrid
    Inherits R_RadGridView

    Public Sub Press(ByVal peKey As Keys)
        OnPreviewKeyDown(New PreviewKeyDownEventArgs(peKey))
        Dim loDown As New KeyEventArgs(peKey)
        OnKeyDown(loDown)
        OnKeyUp(New KeyEventArgs(peKey))
    End Sub

    Public Sub TypeChar(ByVal pcChar As Char)
        OnKeyPress(New KeyPressEventArgs(pcChar))
    End Sub

    ''' <summary>A double click on the first cell of the current row.</summary>
    Public Sub DoubleClickCurrent()
        Dim lnIndex As Integer = Rows.IndexOf(CurrentRow) + If(AllowAddNewRow, 1, 0)
        Dim lnY As Integer = 22 + TableElement.RowHeight * lnIndex + TableElement.RowHeight \ 2
        OnMouseDoubleClick(New MouseEventArgs(MouseButtons.Left, 2, 5, lnY, 0))
    End Sub
End Class

''' <summary>
''' A form as a caller builds one around a grid: an R_ConductorGrid (header) and an R_RadGridView
''' on a BindingSource, with handlers that keep the records in a list (the "server").
''' </summary>
Public Class GridTestForm
    Inherits R_FormBase

    Public WithEvents Conductor As R_ConductorGrid
    Public WithEvents Grid As KeyGrid
    Public WithEvents SaveBatch As R_SaveBatch
    Public ReadOnly Source As New BindingSource With {.DataSource = GetType(GridItem)}
    Public ReadOnly Store As New List(Of GridItem)
    Public ReadOnly Log As New List(Of String)
    Public ReadOnly Locks As New List(Of String)
    Public LockRefused As Boolean
    Public RejectName As String
    Public NextSeq As Integer = 100
    Public BatchSaved As List(Of GridItem)
    Public SaveNothing As Boolean

    Public Sub New(ByVal peType As R_eGridType, Optional ByVal pcAccess As String = "A,U,D,P,V")
        Conductor = New R_ConductorGrid()
        Grid = New KeyGrid()
        SaveBatch = New R_SaveBatch()
        Dim laInit As System.ComponentModel.ISupportInitialize() = {Conductor, Grid, SaveBatch}
        For Each loItem In laInit : loItem.BeginInit() : Next
        Conductor.R_IsHeader = True
        Grid.R_GridType = peType
        Grid.R_ConductorGridSource = Conductor
        Grid.DataSource = Source
        Grid.Columns.Add(New R_GridViewTextBoxColumn With {.Name = "CID", .FieldName = "CID", .HeaderText = "Id", .R_EnableADD = True})
        Grid.Columns.Add(New R_GridViewTextBoxColumn With {.Name = "CNAME", .FieldName = "CNAME", .HeaderText = "Name", .R_EnableADD = True, .R_EnableEDIT = True})
        Grid.Columns.Add(New R_GridViewDecimalColumn With {.Name = "NSEQ", .FieldName = "NSEQ", .HeaderText = "Seq"})
        Grid.Size = New Size(500, 200)
        SaveBatch.R_ConductorGrid = Conductor
        SaveBatch.Location = New Point(0, 210)
        Controls.Add(Grid)
        Controls.Add(SaveBatch)
        For Each loItem In laInit : loItem.EndInit() : Next
        DirectCast(Me, R_IFormAccess)._SetAccess(pcAccess)
        Store.Add(New GridItem With {.CID = "A01", .CNAME = "Ann", .NSEQ = 1})
        Store.Add(New GridItem With {.CID = "B02", .CNAME = "Bob", .NSEQ = 2})
    End Sub

    Public Function Row(ByVal pcId As String) As GridViewRowInfo
        Return Grid.Rows.First(Function(r) CType(r.DataBoundItem, GridItem).CID = pcId)
    End Function

    ''' <summary>Types a value into a cell of the current row, as a user does.</summary>
    Public Sub Type(ByVal pcColumn As String, ByVal poValue As Object)
        Grid.CurrentColumn = Grid.Columns(pcColumn)
        Assert.True(Grid.BeginEdit(), "editor opens on " & pcColumn)
        Grid.ActiveEditor.Value = poValue
        Grid.EndEdit()
    End Sub

    Private Sub Grid_R_ServiceGetListRecord(poEntity As Object, ByRef poListEntityResult As Object) Handles Grid.R_ServiceGetListRecord
        Log.Add("list")
        poListEntityResult = Store.Select(Function(x) x.Copy()).ToList()
    End Sub

    Private Sub Grid_R_ServiceGetRecord(poEntity As Object, ByRef poEntityResult As Object) Handles Grid.R_ServiceGetRecord
        Log.Add("get")
        Dim loFound = Store.FirstOrDefault(Function(x) x.CID = CType(poEntity, GridItem).CID)
        poEntityResult = If(loFound Is Nothing, Nothing, loFound.Copy())
    End Sub

    Private Sub Grid_R_Validation(poGridCellCollection As GridViewCellInfoCollection, peGridMode As R_eGridMode, ByRef plCancel As Boolean, ByRef pcError As String) Handles Grid.R_Validation
        Log.Add("validation")
        If RejectName IsNot Nothing AndAlso CStr(poGridCellCollection("CNAME").Value) = RejectName Then
            plCancel = True
            pcError = "name refused"
        End If
    End Sub

    Private Sub Grid_R_Saving(ByRef poEntity As Object, poGridCellCollection As GridViewCellInfoCollection, peGridMode As R_eGridMode) Handles Grid.R_Saving
        Log.Add("saving")
    End Sub

    Private Sub Grid_R_ServiceSave(poEntity As Object, peGridMode As R_eGridMode, ByRef poEntityResult As Object) Handles Grid.R_ServiceSave
        Log.Add("save " & peGridMode.ToString())
        Dim loItem = CType(poEntity, GridItem).Copy()
        If peGridMode = R_eGridMode.Add Then
            loItem.NSEQ = NextSeq
            Store.Add(loItem)
        Else
            Store(Store.FindIndex(Function(x) x.CID = loItem.CID)) = loItem
        End If
        poEntityResult = If(SaveNothing, Nothing, loItem.Copy())
    End Sub

    Private Sub Grid_R_ServiceDelete(poEntity As Object) Handles Grid.R_ServiceDelete
        Log.Add("delete")
        Store.RemoveAll(Function(x) x.CID = CType(poEntity, GridItem).CID)
    End Sub

    Private Sub Grid_R_ServiceSaveBatch(poEntityCollection As Object) Handles Grid.R_ServiceSaveBatch
        Log.Add("savebatch")
        BatchSaved = CType(poEntityCollection, List(Of GridItem))
    End Sub

    Private Sub Grid_R_AfterSaveBatch(poEntity As Object, poGridRowCollection As GridViewRowCollection) Handles Grid.R_AfterSaveBatch
        Log.Add("aftersavebatch")
    End Sub

    Private Sub Form_R_LockUnlock(peLockUnlock As R_eLockUnlock, poEntity As Object, ByRef plSuccessLockUnlock As Boolean) Handles Me.R_LockUnlock
        Locks.Add(peLockUnlock.ToString() & " " & CType(poEntity, GridItem).CID)
        plSuccessLockUnlock = Not (LockRefused AndAlso peLockUnlock = R_eLockUnlock.Lock)
    End Sub
End Class

''' <summary>A form with an R_Conductor whose entity a navigator grid shows and follows.</summary>
Public Class NavigatorTestForm
    Inherits R_FormBase

    Public WithEvents Conductor As R_Conductor
    Public WithEvents Grid As R_RadGridView
    Public ReadOnly Entity As New BindingSource With {.DataSource = GetType(GridItem)}
    Public ReadOnly List As New BindingSource With {.DataSource = GetType(GridItem)}
    Public ReadOnly Store As New List(Of GridItem) From {
        New GridItem With {.CID = "A01", .CNAME = "Ann"}, New GridItem With {.CID = "B02", .CNAME = "Bob"}}
    Public ReadOnly Gets As New List(Of String)
    Public ReadOnly TxtId As New R_RadTextBox()
    Public ReadOnly TxtName As New R_RadTextBox()

    Public Sub New()
        Conductor = New R_Conductor()
        Grid = New R_RadGridView()
        Dim laInit As System.ComponentModel.ISupportInitialize() = {Conductor, Grid, TxtId, TxtName}
        For Each loItem In laInit : loItem.BeginInit() : Next
        Conductor.R_BindingSource = Entity
        Conductor.R_IsHeader = True
        For Each loPair In {(TxtId, "CID"), (TxtName, "CNAME")}
            loPair.Item1.R_ConductorSource = Conductor
            loPair.Item1.R_EnableADD = True
            loPair.Item1.R_EnableEDIT = loPair.Item2 = "CNAME"
            loPair.Item1.DataBindings.Add("Text", Entity, loPair.Item2, True, DataSourceUpdateMode.OnPropertyChanged)
            Controls.Add(loPair.Item1)
        Next
        Grid.R_GridType = R_eGridType.Navigator
        Grid.R_ConductorSource = Conductor
        Grid.DataSource = List
        Grid.Columns.Add(New R_GridViewTextBoxColumn With {.Name = "CID", .FieldName = "CID", .HeaderText = "Id"})
        Grid.Columns.Add(New R_GridViewTextBoxColumn With {.Name = "CNAME", .FieldName = "CNAME", .HeaderText = "Name"})
        Grid.Location = New Point(0, 60)
        Controls.Add(Grid)
        For Each loItem In laInit : loItem.EndInit() : Next
        DirectCast(Me, R_IFormAccess)._SetAccess("A,U,D,P,V")
    End Sub

    Private Sub Grid_R_ServiceGetListRecord(poEntity As Object, ByRef poListEntityResult As Object) Handles Grid.R_ServiceGetListRecord
        poListEntityResult = Store.Select(Function(x) x.Copy()).ToList()
    End Sub

    Private Sub Conductor_R_ServiceGetRecord(poEntity As Object, ByRef poEntityResult As Object) Handles Conductor.R_ServiceGetRecord
        Gets.Add(CType(poEntity, GridItem).CID)
        poEntityResult = Store.First(Function(x) x.CID = CType(poEntity, GridItem).CID).Copy()
    End Sub

    Private Sub Conductor_R_ServiceSave(poEntity As Object, peMode As R_Conductor.e_Mode, ByRef poEntityResult As Object) Handles Conductor.R_ServiceSave
        Dim loItem = CType(poEntity, GridItem).Copy()
        Store.RemoveAll(Function(x) x.CID = loItem.CID)
        Store.Add(loItem)
        poEntityResult = loItem.Copy()
    End Sub

    Private Sub Conductor_R_ServiceDelete(poEntity As Object) Handles Conductor.R_ServiceDelete
        Store.RemoveAll(Function(x) x.CID = CType(poEntity, GridItem).CID)
    End Sub

    Private Sub Form_R_LockUnlock(peLockUnlock As R_eLockUnlock, poEntity As Object, ByRef plSuccessLockUnlock As Boolean) Handles Me.R_LockUnlock
        plSuccessLockUnlock = True
    End Sub
End Class

''' <summary>A lookup form: its grid lists the records to pick from.</summary>
Public Class LookupTestForm
    Inherits R_FormBase

    Public WithEvents Grid As KeyGrid
    Public ReadOnly Source As New BindingSource With {.DataSource = GetType(GridItem)}
    Public Parameter As Object

    Public Sub New()
        Grid = New KeyGrid()
        CType(Grid, System.ComponentModel.ISupportInitialize).BeginInit()
        Grid.AllowAddNewRow = False
        Grid.DataSource = Source
        Grid.Columns.Add(New R_GridViewTextBoxColumn With {.Name = "CID", .FieldName = "CID", .HeaderText = "Id"})
        Grid.Columns.Add(New R_GridViewTextBoxColumn With {.Name = "CNAME", .FieldName = "CNAME", .HeaderText = "Name"})
        Grid.Dock = DockStyle.Fill
        Controls.Add(Grid)
        CType(Grid, System.ComponentModel.ISupportInitialize).EndInit()
    End Sub

    Private Sub Form_R_Init_From_Master(poParameter As Object) Handles Me.R_Init_From_Master
        Parameter = poParameter
        Source.DataSource = New List(Of GridItem) From {New GridItem With {.CID = "Z09", .CNAME = "Zed"}, New GridItem With {.CID = "Y08", .CNAME = "Yan"}}
    End Sub
End Class

''' <summary>G1-G7: grids on a form derived from R_FormBase with an R_ConductorGrid.</summary>
Public Class GridJobTests

    Public Sub New()
        TestSession.InitGlobals()
    End Sub

    <Fact>
    Public Sub G1_PerRowCrudGrid()
        Dim laErrors As New List(Of String)
        Using f As New GridTestForm(R_eGridType.Original), m = Modal.Errors(laErrors, Function(x) x.ErrDescp)
            f.Show()
            f.Grid.R_RefreshGrid("")
            Assert.Equal(2, f.Grid.Rows.Count)
            Assert.True(f.Grid.AllowAddNewRow AndAlso f.Grid.AllowEditRow AndAlso f.Grid.AllowDeleteRow)

            ' add: the server's key (NSEQ) comes back into the new row
            f.Grid.Rows.AddNew()
            f.Type("CID", "C03")
            f.Type("CNAME", "Cid")
            f.Grid.CurrentRow = f.Row("A01")
            Assert.Equal({"list", "validation", "saving", "save Add"}, f.Log)
            Assert.Equal(3, f.Grid.Rows.Count)
            Assert.Equal(100, CType(f.Row("C03").DataBoundItem, GridItem).NSEQ)
            Assert.Contains(f.Store, Function(x) x.CID = "C03" AndAlso x.CNAME = "Cid")

            ' edit: the record is read again and saved, locked through the form
            f.Log.Clear()
            f.Store(0).NSEQ = 7
            f.Type("CNAME", "Anna")
            Assert.Equal(7, CType(f.Row("A01").DataBoundItem, GridItem).NSEQ)
            f.Grid.CurrentRow = f.Row("B02")
            Assert.Equal({"get", "validation", "saving", "save Edit"}, f.Log)
            Assert.Equal("Anna", f.Store(0).CNAME)
            ' selecting a header row releases its lock; the edit locks it and the save unlocks it
            Assert.Equal({"Lock A01", "Unlock A01"}, f.Locks.Where(Function(x) x.EndsWith("A01")).Skip(2))

            ' delete after the confirmation
            f.Log.Clear()
            Using b = Modal.MessageBoxes(DialogResult.Yes)
                f.Grid.Rows.Remove(f.Row("B02"))
                Assert.Single(b.Texts)
            End Using
            Assert.Equal({"delete"}, f.Log)
            Assert.DoesNotContain(f.Store, Function(x) x.CID = "B02")
            Assert.Equal(2, f.Grid.Rows.Count)
        End Using
        Assert.Empty(laErrors)
    End Sub

    <Fact>
    Public Sub G1_Rules_UnchangedRowEscCancelAndConfirmations()
        Dim laErrors As New List(Of String)
        Using f As New GridTestForm(R_eGridType.Original), m = Modal.Errors(laErrors, Function(x) x.ErrDescp)
            f.Show()
            f.Grid.R_RefreshGrid("")
            ' an edit that changes nothing saves nothing
            f.Grid.CurrentRow = f.Row("A01")
            f.Type("CNAME", "Ann")
            f.Grid.CurrentRow = f.Row("B02")
            Assert.DoesNotContain("save Edit", f.Log)
            Assert.Equal("Ann", f.Store(0).CNAME)
            ' a change of case only is a change, and is saved
            f.Grid.CurrentRow = f.Row("A01")
            f.Type("CNAME", "ANN")
            f.Grid.CurrentRow = f.Row("B02")
            Assert.Contains("save Edit", f.Log)
            Assert.Equal("ANN", f.Store(0).CNAME)

            ' Esc answered No keeps the edit and its lock; Esc on an edited row restores the
            ' record read at the start of the edit
            f.Type("CNAME", "Bobby")
            f.Grid.R_DisableCancelConfirmation = False
            Using b = Modal.MessageBoxes(DialogResult.No)
                f.Grid.Press(Keys.Escape)
                Assert.NotEmpty(b.Texts)
            End Using
            Assert.Equal(R_eGridMode.Edit, f.Grid.R_GridMode)
            Assert.Equal("Lock B02", f.Locks.Last())
            f.Grid.R_DisableCancelConfirmation = True
            f.Grid.Press(Keys.Escape)
            Assert.Equal("Bob", CType(f.Row("B02").DataBoundItem, GridItem).CNAME)
            Assert.Equal(R_eGridMode.Normal, f.Grid.R_GridMode)

            ' Esc on the new row drops it
            f.Log.Clear()
            f.Grid.Rows.AddNew()
            f.Type("CID", "X1")
            f.Grid.Press(Keys.Escape)
            f.Grid.CurrentRow = f.Row("A01")
            Assert.Empty(f.Log.Where(Function(x) x.StartsWith("save")))
            Assert.Equal(2, f.Grid.Rows.Count)

            ' the validation handler refuses: the row stays current with its error text
            f.RejectName = "Bad"
            f.Grid.CurrentRow = f.Row("B02")
            f.Type("CNAME", "Bad")
            f.Grid.CurrentRow = f.Row("A01")
            Assert.Same(f.Row("B02"), f.Grid.CurrentRow)
            Assert.Equal("name refused", f.Grid.CurrentRow.ErrorText)
            Assert.DoesNotContain("save Edit", f.Log)
            f.Grid.Press(Keys.Escape)
            f.RejectName = Nothing

            ' delete answered No keeps the row; with R_DisableDeleteConfirmation nothing is asked
            f.Log.Clear()
            Using b = Modal.MessageBoxes(DialogResult.No)
                f.Grid.Rows.Remove(f.Row("A01"))
            End Using
            Assert.Empty(f.Log)
            Assert.Equal(2, f.Grid.Rows.Count)
            f.Grid.R_DisableDeleteConfirmation = True
            f.Grid.Rows.Remove(f.Row("A01"))
            Assert.Equal({"delete"}, f.Log)
        End Using
        Assert.Empty(laErrors)
    End Sub

    <Fact>
    Public Sub G1_Rules_AccessLettersLocksAndNothingResults()
        Dim laErrors As New List(Of String)
        Using m = Modal.Errors(laErrors, Function(x) x.ErrDescp)
            Using f As New GridTestForm(R_eGridType.Original, "U,V")
                f.Show()
                f.Grid.R_RefreshGrid("")
                Assert.False(f.Grid.AllowAddNewRow, "add")
                Assert.True(f.Grid.AllowEditRow)
                Assert.False(f.Grid.AllowDeleteRow, "delete")
                DirectCast(f, R_IFormAccess)._SetAccess("V")
                Assert.False(f.Grid.AllowEditRow, "edit V")
                Assert.False(f.Grid.BeginEdit(), "begin V")
            End Using
            Assert.Empty(laErrors)

            Using f As New GridTestForm(R_eGridType.Original)
                f.Show()
                f.Grid.R_RefreshGrid("")
                ' a refused lock stops the edit (EFC020)
                f.LockRefused = True
                f.Grid.CurrentRow = f.Row("B02")
                f.Grid.CurrentColumn = f.Grid.Columns("CNAME")
                Assert.False(f.Grid.BeginEdit(), "begin refused")
                f.LockRefused = False
                Assert.Contains("could not be locked", Assert.Single(laErrors))
                ' a record gone from the server (Nothing from R_ServiceGetRecord) stops it too (EFC017)
                f.Store.RemoveAll(Function(x) x.CID = "B02")
                Assert.False(f.Grid.BeginEdit(), "begin gone")
                Assert.Contains("Data not found", laErrors(1))
                Assert.Equal(R_eGridMode.Normal, f.Grid.R_GridMode)
                ' a save answered with Nothing (EFC046) keeps the row in its edit
                f.SaveNothing = True
                f.Grid.CurrentRow = f.Row("A01")
                f.Type("CNAME", "Anna")
                f.Grid.CurrentRow = f.Row("B02")
                Assert.Contains("no record after saving", laErrors(2))
                Assert.Same(f.Row("A01"), f.Grid.CurrentRow)
                Assert.Equal(R_eGridMode.Edit, f.Grid.R_GridMode)
                f.Grid.Press(Keys.Escape)
                Assert.Equal("Ann", CType(f.Row("A01").DataBoundItem, GridItem).CNAME)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub G1_Rules_HeaderWithoutAGridFindsItsFormThroughItsButtons()
        For Each llOther In {False, True}
            Using loForm As New R_FormBase()
                Dim loConductor As New R_ConductorGrid()
                Dim loButton As New R_RadButton()
                CType(loConductor, ComponentModel.ISupportInitialize).BeginInit()
                loConductor.R_IsHeader = True
                loButton.R_ConductorGridSource = loConductor
                If llOther Then loButton.R_EnableOTHER = True Else loButton.R_EnableADD = True
                loForm.Controls.Add(loButton)
                CType(loConductor, ComponentModel.ISupportInitialize).EndInit()
                Assert.Same(loConductor, loForm.R_ConductorHeader)
            End Using
        Next
    End Sub

    <Fact>
    Public Sub G2_BatchGridSavesTheWholeList()
        Dim laErrors As New List(Of String)
        Using f As New GridTestForm(R_eGridType.BatchUpdating), m = Modal.Errors(laErrors, Function(x) x.ErrDescp)
            f.Show()
            f.Grid.R_RefreshGrid("")
            Assert.True(f.SaveBatch.Enabled)
            f.Grid.Rows.AddNew()
            f.Type("CID", "C03")
            Assert.False(f.SaveBatch.Enabled)
            f.Type("CNAME", "Cid")
            f.Grid.CurrentRow = f.Row("A01")
            f.Type("CNAME", "Anna")
            f.Grid.CurrentRow = f.Row("B02")
            Assert.Empty(f.Log.Where(Function(x) x.StartsWith("save ")))
            Assert.True(f.SaveBatch.Enabled)
            f.SaveBatch.PerformClick()
            Assert.Equal({"savebatch", "aftersavebatch"}, f.Log.Where(Function(x) x.Contains("batch")))
            Assert.Equal({"A01 Anna", "B02 Bob", "C03 Cid"}, f.BatchSaved.Select(Function(x) x.CID & " " & x.CNAME))
        End Using
        Assert.Empty(laErrors)
    End Sub

    <Fact>
    Public Sub G2_SaveBatchButtonFollowsStatusAndAccess()
        Using f As New GridTestForm(R_eGridType.BatchUpdating, "V")
            f.SaveBatch.NotifyStatus(R_eGridStatus.Add)
            f.SaveBatch.NotifyStatus(R_eGridStatus.Save)
            Assert.False(f.SaveBatch.Enabled)
            Assert.False(f.Grid.AllowAddNewRow OrElse f.Grid.AllowEditRow OrElse f.Grid.AllowDeleteRow)
            DirectCast(f, R_IFormAccess)._SetAccess("U")
            f.SaveBatch.NotifyStatus(R_eGridStatus.Edit)
            Assert.False(f.SaveBatch.Enabled)
            f.SaveBatch.NotifyStatus(R_eGridStatus.Save)
            Assert.True(f.SaveBatch.Enabled)
            Assert.True(f.Grid.AllowAddNewRow AndAlso f.Grid.AllowEditRow AndAlso f.Grid.AllowDeleteRow)
        End Using
    End Sub

    <Fact>
    Public Sub G3_NavigatorGridFollowsTheConductor()
        Dim laErrors As New List(Of String)
        Using f As New NavigatorTestForm(), m = Modal.Errors(laErrors, Function(x) x.ErrDescp)
            f.Show()
            f.Grid.R_RefreshGrid("")
            Assert.Equal(2, f.Grid.Rows.Count)
            ' row change -> the conductor reads the record
            f.Grid.CurrentRow = f.Grid.Rows(1)
            Assert.Equal("B02", f.Gets.Last())
            Assert.Equal("Bob", CType(f.Entity.Current, GridItem).CNAME)
            ' conductor edit and save -> written back into the grid row
            f.Conductor._EDIT()
            f.TxtName.Text = "Bobby"
            f.Conductor._SAVE()
            Assert.Equal("Bobby", CType(f.Grid.Rows(1).DataBoundItem, GridItem).CNAME)
            ' conductor add -> a new grid row
            f.Conductor._ADD()
            f.TxtId.Text = "C03"
            f.TxtName.Text = "Cid"
            f.Conductor._SAVE()
            Assert.Equal(3, f.Grid.Rows.Count)
            Assert.Contains(f.Grid.Rows, Function(r) CType(r.DataBoundItem, GridItem).CID = "C03")
            ' conductor delete -> the grid row goes
            f.Grid.CurrentRow = f.Grid.Rows.First(Function(r) CType(r.DataBoundItem, GridItem).CID = "A01")
            Assert.Equal("A01", CType(f.Entity.Current, GridItem).CID)
            Using b = Modal.MessageBoxes(DialogResult.Yes)
                f.Conductor._DELETE()
            End Using
            Assert.Equal(2, f.Grid.Rows.Count)
            Assert.DoesNotContain(f.Grid.Rows, Function(r) CType(r.DataBoundItem, GridItem).CID = "A01")
        End Using
        Assert.Empty(laErrors)
    End Sub

    <Fact>
    Public Sub G4_LookupColumnWritesTheChosenRow()
        Dim laErrors As New List(Of String)
        Using f As New GridTestForm(R_eGridType.Original), m = Modal.Errors(laErrors, Function(x) x.ErrDescp)
            f.Grid.Columns.Add(New R_GridViewLookUpColumn With {.Name = "CLOOK", .FieldName = "CNAME", .HeaderText = "Pick", .R_EnableADD = True, .R_EnableEDIT = True, .R_Title = "Pick one"})
            Dim loLookup As LookupTestForm = Nothing
            AddHandler f.Grid.R_Before_Open_LookUpForm, Sub(s As Object, e As EditorRequiredEventArgs, ByRef poForm As R_FormBase, ByRef poParam As Object)
                                                            loLookup = New LookupTestForm()
                                                            poForm = loLookup
                                                            poParam = "P1"
                                                        End Sub
            AddHandler f.Grid.R_Return_LookUp, Sub(s As Object, e As EditorRequiredEventArgs, poReturn As Object)
                                                   f.Grid.CurrentRow.Cells("CNAME").Value = CType(poReturn, GridItem).CNAME
                                               End Sub
            f.Show()
            f.Grid.R_RefreshGrid("")
            f.Grid.CurrentRow = f.Row("A01")
            f.Grid.CurrentColumn = f.Grid.Columns("CLOOK")
            Assert.True(f.Grid.BeginEdit())
            CType(CType(f.Grid.ActiveEditor, R_GridViewLookUpEditor).EditorElement, GridBrowseEditorElement).BrowseButton.PerformClick()
            Assert.NotNull(loLookup)
            Assert.Equal("P1", loLookup.Parameter)
            Assert.Equal("Pick one", loLookup.Text)
            Assert.False(f.Enabled)
            ' the user double-clicks the second row of the lookup grid
            loLookup.Grid.CurrentRow = loLookup.Grid.Rows(1)
            loLookup.Grid.DoubleClickCurrent()
            Assert.True(f.Enabled)
            Assert.False(loLookup.Visible)
            Assert.Equal("Yan", CType(f.Row("A01").DataBoundItem, GridItem).CNAME)
            f.Grid.CurrentRow = f.Row("B02")
            Assert.Equal("Yan", f.Store(0).CNAME)
            loLookup.Dispose()
        End Using
        Assert.Empty(laErrors)
    End Sub

    <Fact>
    Public Sub G5_ColumnTypes()
        Dim laErrors As New List(Of String)
        Dim loOldCulture = Threading.Thread.CurrentThread.CurrentCulture
        Dim loCulture = CType(loOldCulture.Clone(), Globalization.CultureInfo)
        loCulture.DateTimeFormat.ShortDatePattern = "dd.MM.yyyy"
        loCulture.NumberFormat.NumberDecimalDigits = 3
        Threading.Thread.CurrentThread.CurrentCulture = loCulture
        Try
            Using f As New GridTestForm(R_eGridType.Original), m = Modal.Errors(laErrors, Function(x) x.ErrDescp), b = Modal.MessageBoxes(DialogResult.OK)
                Dim loUdt As New R_GridViewTextBoxColumn With {.Name = "CUDT", .FieldName = "CID", .R_EnableADD = True, .R_UDT = "Id"}
                Dim loMemo As New R_GridViewTextBoxMultilineColumn With {.Name = "CMEMO", .FieldName = "CNAME", .R_UDT = "Id"}
                Dim loDate As New R_GridViewDateTimeColumn With {.Name = "DDATE", .HeaderText = "Date"}
                Dim loAmount As New R_GridViewDecimalColumn With {.Name = "NAMT", .DecimalPlaces = 4}
                Dim loSelect As New R_GridViewCheckBoxSelectColumn With {.Name = "LSEL", .R_EnableEDIT = True}
                Dim loAuto As New R_GridViewAutoCompleteColumn With {.Name = "CCITY", .R_FieldName = "CCITY", .R_EnableEDIT = True}
                Dim loCities As New DataTable()
                loCities.Columns.Add("CCITY")
                loCities.Rows.Add("Jakarta")
                loAuto.DataSource = loCities
                f.Grid.Columns.AddRange(loUdt, loDate, loAmount, loSelect, loAuto)
                Dim laChecks As New List(Of Boolean)
                AddHandler f.Grid.R_CheckBoxValueChanged, Sub(plState As Boolean, poColumn As Object) laChecks.Add(plState)
                AddHandler f.Grid.R_SetAutoCompleteData, Sub(poColumn As GridViewColumn, ByRef poTable As DataTable)
                                                             poTable = loCities.Clone()
                                                             poTable.Rows.Add("Osaka")
                                                             poTable.Rows.Add("Jakarta")
                                                         End Sub
                f.Show()
                f.Grid.R_RefreshGrid("")

                ' R_UDT sets the length of both text columns; formats come from the session culture
                Assert.Equal(10, loUdt.MaxLength)
                Assert.Equal(10, loMemo.MaxLength)
                Assert.Empty(b.Texts)
                Assert.Equal("{0: dd.MM.yyyy }", loDate.FormatString)
                Assert.Equal("{0:N3}", loAmount.FormatString)

                ' enable flags per mode: the id is open on the new row only
                f.Grid.CurrentRow = f.Row("A01")
                Assert.True(f.Grid.Columns("CID").ReadOnly)
                Assert.False(f.Grid.Columns("CNAME").ReadOnly)
                f.Grid.Rows.AddNew()
                Assert.False(f.Grid.Columns("CID").ReadOnly)
                f.Grid.CurrentColumn = loUdt
                Assert.True(f.Grid.BeginEdit())
                f.Grid.Press(Keys.Escape)

                ' checkbox-select column: a click flips the value and raises the event
                f.Grid.CurrentRow = f.Row("B02")
                f.Grid.CurrentColumn = loSelect
                f.Grid.BeginEdit()
                Assert.Equal({True}, laChecks)
                Assert.Equal(True, f.Row("B02").Cells("LSEL").Value)

                ' auto-complete column: the handler's rows are merged into the column's table
                f.Grid.CurrentColumn = loAuto
                f.Grid.BeginEdit()
                Assert.IsType(Of R_GridViewAutoCompleteEditor)(f.Grid.ActiveEditor)
                Assert.Equal({"Jakarta", "Osaka"}, loCities.Rows.Cast(Of DataRow).Select(Function(r) CStr(r(0))))
                f.Grid.CancelEdit()
            End Using
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = loOldCulture
        End Try
        Assert.Empty(laErrors)
    End Sub

    <Fact>
    Public Sub G6_KeyboardAndEditorHooks()
        Dim laErrors As New List(Of String)
        Using f As New GridTestForm(R_eGridType.Original), m = Modal.Errors(laErrors, Function(x) x.ErrDescp)
            Dim loDate As New R_GridViewDateTimeColumn With {.Name = "DDATE", .R_EnableEDIT = True}
            Dim loCheck As New R_GridViewCheckBoxColumn With {.Name = "LOK", .R_EnableEDIT = True}
            f.Grid.Columns.AddRange(loDate, loCheck)
            Dim laChecks As New List(Of Boolean)
            AddHandler f.Grid.R_CheckBoxValueChanged, Sub(plState As Boolean, poColumn As Object) laChecks.Add(plState)
            f.Show()
            f.Grid.R_RefreshGrid("")

            ' a typed single quote is swallowed in a text column
            f.Grid.CurrentRow = f.Row("A01")
            f.Grid.CurrentColumn = f.Grid.Columns("CNAME")
            For Each c In "O'Neil" : f.Grid.TypeChar(c) : Next
            Assert.Equal("ONeil", f.Grid.ActiveEditor.Value)
            ' Down commits the edit and moves on; Up on the first row commits it in place
            f.Grid.Press(Keys.Down)
            Assert.Same(f.Row("B02"), f.Grid.CurrentRow)
            Assert.Equal("ONeil", f.Store(0).CNAME)
            f.Grid.CurrentRow = f.Row("A01")
            f.Grid.CurrentColumn = f.Grid.Columns("CNAME")
            f.Grid.TypeChar("X"c)
            f.Grid.Press(Keys.Up)
            Assert.Equal("X", f.Store(0).CNAME)
            Assert.Equal(R_eGridMode.Normal, f.Grid.R_GridMode)

            ' an emptied date editor leaves the cell empty
            f.Grid.CurrentRow = f.Row("B02")
            f.Row("B02").Cells("DDATE").Value = New Date(2024, 1, 2)
            f.Grid.CurrentColumn = loDate
            Assert.True(f.Grid.BeginEdit())
            Dim loDateEditor = CType(f.Grid.ActiveEditor, RadDateTimeEditor)
            CType(loDateEditor.EditorElement, RadDateTimeEditorElement).TextBoxElement.TextBoxItem.TextBoxControl.Text = ""
            f.Grid.EndEdit()
            Assert.Null(f.Row("B02").Cells("DDATE").Value)

            ' the checkbox editor reports its value
            f.Grid.CurrentColumn = loCheck
            Assert.True(f.Grid.BeginEdit())
            f.Grid.ActiveEditor.Value = True
            Assert.Equal({True}, laChecks)
            f.Grid.Press(Keys.Escape)
        End Using
        Assert.Empty(laErrors)
    End Sub

    <Fact>
    Public Sub G7_GridTextsAndHeaders()
        Using f As New GridTestForm(R_eGridType.Original)
            Dim loProvider = Telerik.WinControls.UI.Localization.RadGridLocalizationProvider.CurrentProvider
            Assert.IsType(Of R_RadGridViewLocalization)(loProvider)
            Assert.Equal("Click here to add a new row", loProvider.GetLocalizedString(Telerik.WinControls.UI.Localization.RadGridStringId.AddNewRowString))
            Assert.Equal("Delete Row", loProvider.GetLocalizedString(Telerik.WinControls.UI.Localization.RadGridStringId.DeleteRowMenuItem))
            ' headers: R_ResourceId read from the caller's "<assembly>Resources" file
            CallerResources.Register()
            f.Grid.Columns.Add(New R_GridViewTextBoxColumn With {.Name = "CCODE", .HeaderText = "Code", .R_ResourceId = "lblCustomerCode"})
            f.Grid.R_SetTextLanguageBaseGrid()
            Assert.Equal(CallerResources.Captions("lblCustomerCode"), f.Grid.Columns("CCODE").HeaderText)
            Assert.Equal("Id", f.Grid.Columns("CID").HeaderText)
        End Using
    End Sub

End Class
