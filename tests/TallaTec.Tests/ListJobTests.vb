Imports System.ComponentModel
Imports System.Drawing
Imports TallaTec
Imports Telerik.WinControls.UI

''' <summary>A form with an R_Mover between two R_RadGridViewDragDrop grids, saved in a batch.</summary>
Public Class MoverTestForm
    Inherits R_FormBase

    Public WithEvents Mover As R_Mover
    Public UpDown As R_MoverUpDown
    Public WithEvents Left As R_RadGridViewDragDrop
    Public WithEvents Right As R_RadGridViewDragDrop
    Public ReadOnly Conductor As New R_ConductorGrid()
    Public ReadOnly SaveBatch As New R_SaveBatch()
    Public ReadOnly LeftStore As New List(Of GridItem) From {
        New GridItem With {.CID = "A01"}, New GridItem With {.CID = "B02"}, New GridItem With {.CID = "C03"}}
    Public ReadOnly RightStore As New List(Of GridItem) From {New GridItem With {.CID = "D04"}}
    Public ReadOnly Log As New List(Of String)
    Public RefuseInsert As Boolean
    Public Saved As Object

    ''' <summary>With plUpDown the grids are joined by an R_MoverUpDown instead of an R_Mover.</summary>
    Public Sub New(Optional ByVal plUpDown As Boolean = False)
        Left = New R_RadGridViewDragDrop()
        Right = New R_RadGridViewDragDrop()
        Dim loMover As Control
        If plUpDown Then
            UpDown = New R_MoverUpDown()
            loMover = UpDown
        Else
            Mover = New R_Mover()
            loMover = Mover
        End If
        Dim laInit As System.ComponentModel.ISupportInitialize() = {Conductor, Left, Right, CType(loMover, System.ComponentModel.ISupportInitialize), SaveBatch}
        For Each loItem In laInit : loItem.BeginInit() : Next
        Conductor.R_IsHeader = True
        If plUpDown Then
            UpDown.R_SourceGrid = Left
            UpDown.R_TargetGrid = Right
        Else
            Mover.R_SourceGrid = Left
            Mover.R_TargetGrid = Right
        End If
        For Each loGrid In {Left, Right}
            loGrid.DataSource = New BindingSource With {.DataSource = GetType(GridItem)}
            loGrid.Columns.Add(New R_GridViewTextBoxColumn With {.Name = "CID", .FieldName = "CID", .HeaderText = "Id"})
            loGrid.Size = New Size(200, 200)
        Next
        Right.R_ConductorGridSource = Conductor
        SaveBatch.R_ConductorGrid = Conductor
        loMover.Location = New Point(210, 0)
        Right.Location = New Point(300, 0)
        SaveBatch.Location = New Point(0, 210)
        Controls.AddRange({Left, loMover, Right, SaveBatch})
        ClientSize = New Size(520, 250)
        For Each loItem In laInit : loItem.EndInit() : Next
        DirectCast(Me, R_IFormAccess)._SetAccess("A,U,D,P,V")
    End Sub

    Public Function Button(ByVal pcName As String) As Control
        Return If(Mover, CType(UpDown, Control)).Controls.Find(pcName, True).Single()
    End Function

    Public Shared Function Ids(ByVal poGrid As RadGridView) As String
        Return String.Join(",", poGrid.Rows.Select(Function(r) CType(r.DataBoundItem, GridItem).CID).OrderBy(Function(x) x))
    End Function

    Private Sub Left_R_ServiceGetListRecord(poEntity As Object, ByRef poListEntityResult As Object) Handles Left.R_ServiceGetListRecord
        poListEntityResult = LeftStore.Select(Function(x) x.Copy()).ToList()
    End Sub

    Private Sub Right_R_ServiceGetListRecord(poEntity As Object, ByRef poListEntityResult As Object) Handles Right.R_ServiceGetListRecord
        poListEntityResult = RightStore.Select(Function(x) x.Copy()).ToList()
    End Sub

    Private Sub Grid_R_MoveValidation(pcAction As R_eMoverStatus, poListEntity As List(Of GridViewRowInfo), ByRef plCancel As Boolean) Handles Left.R_MoveValidation, Right.R_MoveValidation
        Log.Add(pcAction.ToString() & " " & poListEntity.Count)
        If RefuseInsert AndAlso pcAction = R_eMoverStatus.Insert Then plCancel = True
    End Sub

    Private Sub Right_R_ServiceSaveBatch(poEntityCollection As Object) Handles Right.R_ServiceSaveBatch
        Saved = poEntityCollection
        Log.Add("savebatch")
    End Sub
End Class

''' <summary>A form with an R_RadGridUnbound ordered by an R_MoverUnbound, saved in a batch.</summary>
Public Class UnboundTestForm
    Inherits R_FormBase

    Public WithEvents Grid As R_RadGridUnbound
    Public WithEvents Mover As R_MoverUnbound
    Public ReadOnly Conductor As New R_ConductorGrid()
    Public ReadOnly SaveBatch As New R_SaveBatch()
    Public ReadOnly Displayed As New List(Of String)
    Public SavedOrder As String

    Public Sub New()
        Grid = New R_RadGridUnbound()
        Mover = New R_MoverUnbound()
        Dim laInit As System.ComponentModel.ISupportInitialize() = {Conductor, Grid, Mover, SaveBatch}
        For Each loItem In laInit : loItem.BeginInit() : Next
        Conductor.R_IsHeader = True
        Mover.R_GridUnbound = Grid
        Grid.R_ConductorGridSource = Conductor
        SaveBatch.R_ConductorGrid = Conductor
        Grid.Size = New Size(300, 200)
        Mover.Location = New Point(310, 0)
        SaveBatch.Location = New Point(0, 210)
        Controls.AddRange({Grid, Mover, SaveBatch})
        For Each loItem In laInit : loItem.EndInit() : Next
        DirectCast(Me, R_IFormAccess)._SetAccess("A,U,D,P,V")
    End Sub

    Public Function Order() As String
        Return String.Join(",", Grid.Rows.Select(Function(r) CStr(r.Cells("CID").Value)))
    End Function

    Private Sub Grid_R_ServiceGetListRecord(poEntity As Object, ByRef poListEntityResult As Object) Handles Grid.R_ServiceGetListRecord
        poListEntityResult = New List(Of GridItem) From {
            New GridItem With {.CID = "A01", .CNAME = "Ann", .NSEQ = 1}, New GridItem With {.CID = "B02", .CNAME = "Bob", .NSEQ = 2},
            New GridItem With {.CID = "C03", .CNAME = "Cid", .NSEQ = 3}}
    End Sub

    Private Sub Grid_R_Display(poGridCellCollection As GridViewCellInfoCollection, peGridMode As R_eGridMode) Handles Grid.R_Display
        Displayed.Add(CStr(poGridCellCollection("CID").Value))
    End Sub

    Private Sub Grid_R_ServiceSaveBatch(poGridRowCollection As GridViewRowCollection) Handles Grid.R_ServiceSaveBatch
        SavedOrder = String.Join(",", poGridRowCollection.Select(Function(r) CStr(r.Cells("CID").Value)))
    End Sub
End Class

''' <summary>G8-G10: movers, the ordered unbound list, the multi-column pick list and list views.</summary>
Public Class ListJobTests

    Public Sub New()
        TestSession.InitGlobals()
    End Sub

    <Fact>
    Public Sub G8_MoverMovesRowsAndSavesTheBatch()
        Dim laErrors As New List(Of String)
        Using f As New MoverTestForm(), m = Modal.Errors(laErrors, Function(x) x.ErrDescp)
            f.Show()
            f.Left.R_RefreshGrid("")
            f.Right.R_RefreshGrid("")
            Assert.Equal("A01,B02,C03", MoverTestForm.Ids(f.Left))

            ' the button moves the current row; both grids validate (remove, then insert)
            f.Left.CurrentRow = f.Left.Rows(1)
            CType(f.Button("rrbAdd"), R_RadButton).PerformClick()
            Assert.Equal({"Remove 1", "Insert 1"}, f.Log)
            Assert.Equal("A01,C03", MoverTestForm.Ids(f.Left))
            Assert.Equal("B02,D04", MoverTestForm.Ids(f.Right))
            Assert.Equal({"B02"}, f.Mover._oCollectionAdd.Cast(Of GridItem).Select(Function(x) x.CID))

            ' drag and drop the right grid's D04 onto the left grid
            f.Right.CurrentRow = f.Right.Rows.First(Function(r) CType(r.DataBoundItem, GridItem).CID = "D04")
            Dim loService = f.Right.GridViewElement.GetService(Of Telerik.WinControls.RadDragDropService)()
            loService.Start(f.Right.TableElement.GetRowElement(f.Right.CurrentRow))
            Assert.True(loService.DropAt(f.Left.TableElement, Point.Empty))
            Assert.Equal("A01,C03,D04", MoverTestForm.Ids(f.Left))
            Assert.Equal({"D04"}, f.Mover._oCollectionRemove.Cast(Of GridItem).Select(Function(x) x.CID))

            ' moving B02 back cancels its add; add all empties the left grid and its buttons
            CType(f.Button("rrbRemoveAll"), R_RadButton).PerformClick()
            Assert.Empty(f.Mover._oCollectionAdd)
            Assert.False(f.Button("rrbRemove").Enabled)
            CType(f.Button("rrbAddAll"), R_RadButton).PerformClick()
            Assert.Equal(0, f.Left.Rows.Count)
            Assert.False(f.Button("rrbAdd").Enabled)
            Assert.True(f.Button("rrbRemove").Enabled)
            Assert.Equal({"A01", "B02", "C03"}, f.Mover._oCollectionAdd.Cast(Of GridItem).Select(Function(x) x.CID).OrderBy(Function(x) x))
            Assert.Empty(f.Mover._oCollectionRemove)

            ' the save button (enabled once the grid was loaded) hands the right grid's rows to R_ServiceSaveBatch
            Assert.True(f.SaveBatch.Enabled)
            f.SaveBatch.PerformClick()
            Assert.Contains("savebatch", f.Log)
            Assert.Equal(4, CType(f.Saved, GridViewRowCollection).Count)
        End Using
        Assert.Empty(laErrors)
    End Sub

    <Fact>
    Public Sub G8_MoveValidationRefusesButtonAndDrop()
        Dim laErrors As New List(Of String)
        Using f As New MoverTestForm(), m = Modal.Errors(laErrors, Function(x) x.ErrDescp)
            f.Show()
            f.Left.R_RefreshGrid("")
            f.Right.R_RefreshGrid("")
            f.RefuseInsert = True
            f.Left.CurrentRow = f.Left.Rows(0)
            CType(f.Button("rrbAdd"), R_RadButton).PerformClick()
            Dim loService = f.Left.GridViewElement.GetService(Of Telerik.WinControls.RadDragDropService)()
            loService.Start(f.Left.TableElement.GetRowElement(f.Left.CurrentRow))
            loService.DropAt(f.Right.TableElement, Point.Empty)
            Assert.Equal(3, f.Left.Rows.Count)
            Assert.Equal(1, f.Right.Rows.Count)
            Assert.Empty(f.Mover._oCollectionAdd)
        End Using
        Assert.Empty(laErrors)
    End Sub

    <Fact>
    Public Sub G8_MoverUpDownMovesRowsByButtons()
        Dim laErrors As New List(Of String)
        Using f As New MoverTestForm(True), m = Modal.Errors(laErrors, Function(x) x.ErrDescp)
            f.Show()
            f.Left.R_RefreshGrid("")
            f.Right.R_RefreshGrid("")
            CType(f.Button("rrbAddAll"), R_RadButton).PerformClick()
            Assert.Equal(0, f.Left.Rows.Count)
            Assert.False(f.Button("rrbAdd").Enabled)
            f.Right.CurrentRow = f.Right.Rows.First(Function(r) CType(r.DataBoundItem, GridItem).CID = "D04")
            CType(f.Button("rrbRemove"), R_RadButton).PerformClick()
            Assert.Equal("D04", MoverTestForm.Ids(f.Left))
            Assert.Equal({"A01", "B02", "C03"}, f.UpDown._oCollectionAdd.Cast(Of GridItem).Select(Function(x) x.CID).OrderBy(Function(x) x))
            Assert.Equal({"D04"}, f.UpDown._oCollectionRemove.Cast(Of GridItem).Select(Function(x) x.CID))
            Assert.True(f.Button("rrbAdd").Enabled)
        End Using
        Assert.Empty(laErrors)
    End Sub

    <Fact>
    Public Sub G9_UnboundListIsOrderedAndSaved()
        Dim laErrors As New List(Of String)
        Using f As New UnboundTestForm(), m = Modal.Errors(laErrors, Function(x) x.ErrDescp)
            f.Show()
            f.Grid.R_RefreshGrid("")
            ' columns come from the item type
            Assert.Equal({"CID", "CNAME", "NSEQ"}, f.Grid.Columns.Select(Function(c) c.Name))
            Assert.IsType(Of R_GridViewDecimalColumn)(f.Grid.Columns("NSEQ"))
            Assert.Equal("A01,B02,C03", f.Order())

            ' First/Up/Down/Last move the selected row
            f.Grid.CurrentRow = f.Grid.Rows(2)
            Assert.Equal("C03", f.Displayed.Last())
            Dim loButton = Function(pcName As String) CType(f.Mover.Controls.Find(pcName, True).Single(), R_RadButton)
            loButton("btnTop").PerformClick()
            Assert.Equal("C03,A01,B02", f.Order())
            loButton("btnDown").PerformClick()
            Assert.Equal("A01,C03,B02", f.Order())
            loButton("btnBottom").PerformClick()
            Assert.Equal("A01,B02,C03", f.Order())
            loButton("btnUp").PerformClick()
            Assert.Equal("A01,C03,B02", f.Order())

            ' drag C03 (now second) onto the first row
            Dim laDrag As New List(Of String)
            AddHandler f.Grid.R_PreviewDragDrop, Sub(ByRef plCancel As Boolean, poCurrent As GridViewDataRowInfo, poAbove As GridViewDataRowInfo, poBelow As GridViewDataRowInfo) laDrag.Add(CStr(poCurrent.Cells("CID").Value) & ">" & CStr(poAbove.Cells("CID").Value))
            Dim loService = f.Grid.GridViewElement.GetService(Of Telerik.WinControls.RadDragDropService)()
            loService.Start(New SnapshotDragItem(f.Grid.TableElement.GetRowElement(f.Grid.Rows(1))))
            loService.DropAt(f.Grid.TableElement.GetRowElement(f.Grid.Rows(0)), New Point(5, 2))
            Assert.Equal({"C03>A01"}, laDrag)
            Assert.Equal("C03,A01,B02", f.Order())

            ' columns reordered by name and position; save batch hands over the rows in order
            f.Grid.R_ReorderingColumns(New Dictionary(Of String, Integer) From {{"NSEQ", 0}})
            Assert.Equal({"NSEQ", "CID", "CNAME"}, f.Grid.Columns.Select(Function(c) c.Name))
            f.SaveBatch.PerformClick()
            Assert.Equal("C03,A01,B02", f.SavedOrder)
        End Using
        Assert.Empty(laErrors)
    End Sub

    <Fact>
    Public Sub G10_PickListFollowsTheConductor()
        Dim laErrors As New List(Of String)
        Using f As New NavigatorTestForm(), m = Modal.Errors(laErrors, Function(x) x.ErrDescp)
            Dim loCombo As New R_RadMultiColumnComboBox()
            CType(loCombo, System.ComponentModel.ISupportInitialize).BeginInit()
            loCombo.R_ConductorSource = f.Conductor
            loCombo.R_EnableADD = True
            loCombo.R_EnableEDIT = True
            loCombo.EditorControl.Columns.Add(New R_GridViewTextBoxColumn With {.Name = "CNAME", .FieldName = "CNAME", .HeaderText = "Name"})
            loCombo.DisplayMember = "CNAME"
            loCombo.ValueMember = "CNAME"
            loCombo.DataSource = New List(Of GridItem) From {New GridItem With {.CNAME = "Bob"}, New GridItem With {.CNAME = "Robert"}}
            loCombo.DataBindings.Add("SelectedValue", f.Entity, "CNAME", True, DataSourceUpdateMode.OnPropertyChanged)
            loCombo.Location = New Point(0, 30)
            f.Controls.Add(loCombo)
            CType(loCombo, System.ComponentModel.ISupportInitialize).EndInit()
            f.Show()
            f.Grid.R_RefreshGrid("")
            f.Grid.CurrentRow = f.Grid.Rows(1)
            Assert.False(loCombo.Enabled)
            Assert.Equal("Bob", loCombo.SelectedValue)
            f.Conductor._EDIT()
            Assert.True(loCombo.Enabled)
            loCombo.SelectedIndex = 1
            f.Conductor._SAVE()
            Assert.False(loCombo.Enabled)
            Assert.Equal("Robert", f.Store.Single(Function(x) x.CID = "B02").CNAME)
        End Using
        Assert.Empty(laErrors)
    End Sub

    <Fact>
    Public Sub G10_ListViewDragDropBetweenListsAndGrid()
        Dim laErrors As New List(Of String)
        Using f As New GridTestForm(R_eGridType.BatchUpdating), m = Modal.Errors(laErrors, Function(x) x.ErrDescp)
            Dim loA As New R_RadListView(), loB As New R_RadListView()
            Dim loListA As New BindingList(Of GridItem) From {New GridItem With {.CID = "L1"}, New GridItem With {.CID = "L2"}}
            Dim loListB As New BindingList(Of GridItem)
            For Each lo In {(loA, loListA, "lvA"), (loB, loListB, "lvB")}
                CType(lo.Item1, System.ComponentModel.ISupportInitialize).BeginInit()
                lo.Item1.Name = lo.Item3
                lo.Item1.AllowDragDrop = True
                lo.Item1.DisplayMember = "CID"
                lo.Item1.DataSource = lo.Item2
                lo.Item1.R_RadGridView = f.Grid
                f.Controls.Add(lo.Item1)
                CType(lo.Item1, System.ComponentModel.ISupportInitialize).EndInit()
            Next
            Dim laLog As New List(Of String)
            AddHandler loA.R_CanDrop, Sub(poItems As Object, poTarget As Object, poSource As Object, ByRef plCanDrop As Boolean) laLog.Add("candrop " & If(poTarget Is Nothing, "grid", CType(poTarget, Control).Name))
            AddHandler loA.R_MoveItem, Sub(ByRef poItems As Object, poTarget As Object, poSource As Object, ByRef plCancel As Boolean) laLog.Add("move " & CType(poItems, IList).Count)
            AddHandler loA.R_AfterMoveItem, Sub(poTarget As Object, poSource As Object) laLog.Add("after")
            f.Show()
            f.Grid.R_RefreshGrid("")

            ' the user selects L1 and drags it onto the other list
            Dim loBox = loA.Controls.OfType(Of ListBox).Single()
            loBox.SetSelected(0, True)
            Dim loService = loA.ListViewElement.DragDropService
            loService.Start(loA.Items(0))
            Assert.True(loService.DropAt(loB.ListViewElement.ViewElement, Point.Empty))
            Assert.Equal({"candrop lvB", "move 1", "after"}, laLog)
            Assert.Equal({"L2"}, loListA.Select(Function(x) x.CID))
            Assert.Equal({"L1"}, loListB.Select(Function(x) x.CID))

            ' L2 dropped on the attached grid joins its list
            loBox.SetSelected(0, True)
            loService.Start(loA.Items(0))
            loService.DropAt(f.Grid.TableElement, Point.Empty)
            Assert.Empty(loListA)
            Assert.Equal(3, f.Grid.Rows.Count)
            Assert.Equal("L2", CType(f.Grid.Rows(2).DataBoundItem, GridItem).CID)
        End Using
        Assert.Empty(laErrors)
    End Sub

End Class
