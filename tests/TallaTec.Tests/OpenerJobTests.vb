Imports System.IO
Imports System.Reflection
Imports System.Reflection.Emit
Imports TallaTec
Imports TallaTec.Controls.Dock
Imports TallaTec.Services
Imports Telerik.WinControls.UI.Docking
Imports R_Common

''' <summary>
''' The host's main window: a RadDock whose tabs hold the forms. As a host does, it calls
''' R_FormBase.R_Closing from DockWindowClosing (RadDock closes no hosted form itself).
''' </summary>
Public Class OpnHostForm
    Inherits Form

    Public ReadOnly MainDock As New RadDock()

    Public Sub New()
        Size = New Drawing.Size(900, 700)
        MainDock.Dock = DockStyle.Fill
        Controls.Add(MainDock)
        AddHandler MainDock.DockWindowClosing, AddressOf MainDock_DockWindowClosing
    End Sub

    Private Shared Sub Embed(ByVal poForm As Form, ByVal poWindow As R_DocumentWindow)
        poForm.TopLevel = False
        poForm.FormBorderStyle = FormBorderStyle.None
        poForm.Dock = DockStyle.Fill
        poWindow.Controls.Add(poForm)
        poForm.Show()
    End Sub

    ''' <summary>A form in a tab of the main dock.</summary>
    Public Function Host(ByVal poForm As R_FormBase) As R_DocumentWindow
        Dim loWindow As New R_DocumentWindow With {.Name = "DockWindowParent" & poForm.Name, .Text = poForm.Text, .R_Form = poForm}
        Embed(poForm, loWindow)
        MainDock.AddDocument(loWindow)
        CType(poForm, R_IFormBase)._InitFromMaster(Nothing, R_eFormModel.MainForm, Nothing)
        Return loWindow
    End Function

    ''' <summary>A program opened from the menu: a TemplateProgram tab holding the form in its own dock.</summary>
    Public Function HostProgram(ByVal poForm As R_FormBase) As R_DocumentWindow
        Dim loWindow As New R_DocumentWindow With {.Name = "DockWindowParent" & poForm.Name & poForm.Text, .Text = poForm.Text}
        Dim loTemplate As New TemplateProgram()
        Embed(loTemplate, loWindow)
        Dim loChild As New R_DocumentWindow With {.Name = "DockWindow" & poForm.Text, .Text = poForm.Text, .R_Form = poForm}
        Embed(poForm, loChild)
        loTemplate.RadDockTemplate.AddDocument(loChild)
        MainDock.AddDocument(loWindow)
        CType(poForm, R_IFormBase)._InitFromMaster(Nothing, R_eFormModel.MainForm, Nothing)
        Return loWindow
    End Function

    Private Sub MainDock_DockWindowClosing(sender As Object, e As DockWindowCancelEventArgs)
        Dim loWindow As R_DocumentWindow = TryCast(e.DockWindow, R_DocumentWindow)
        If loWindow Is Nothing Then Return
        If loWindow.R_Form IsNot Nothing Then
            loWindow.R_Form.R_Closing(e)
            Return
        End If
        ' A program tab: its forms close with it.
        For Each loTemplate In loWindow.Controls.OfType(Of TemplateProgram)()
            For Each loChild In loTemplate.RadDockTemplate.DockWindows.OfType(Of R_DocumentWindow)()
                If loChild.R_Form IsNot Nothing Then loChild.R_Form.R_Closing(e)
            Next
        Next
    End Sub

End Class

''' <summary>A child form opened by the openers; it notes what R_InitFromMaster hands it.</summary>
Public Class OpnChildForm
    Inherits R_FormBase

    Public ReadOnly Received As New List(Of Object)
    Public ReadOnly InitPredefine As New List(Of String)
    Private ReadOnly components As New System.ComponentModel.Container()

    Public Sub New(ByVal pcName As String, ByVal pcText As String)
        Name = pcName
        Text = pcText
    End Sub

    ''' <summary>Adds a predefined dock that gives a plain panel form.</summary>
    Public Sub AddPredefined(ByVal pnIndex As Integer, ByVal pcTitle As String)
        Dim loDock As New R_PredefinedDock(components) With {.R_DockIndex = pnIndex, .R_HeaderTitle = pcTitle}
        AddHandler loDock.R_InstantiateDock, Sub(ByRef poForm As R_FormBase) poForm = New OpnChildForm("Panel" & pnIndex, pcTitle)
        R_Components = components
    End Sub

    Private Sub OpnChildForm_R_Init_From_Master(poParameter As Object) Handles Me.R_Init_From_Master
        Received.Add(poParameter)
    End Sub

    Private Sub OpnChildForm_R_InitPredefine() Handles Me.R_InitPredefine
        InitPredefine.Add(Name)
    End Sub

    Protected Overrides Sub Dispose(disposing As Boolean)
        If disposing Then components.Dispose()
        MyBase.Dispose(disposing)
    End Sub
End Class

''' <summary>F11-F13 and S6: docked child forms, inquiry from a module dll, program windows, the launcher.</summary>
Public Class OpenerJobTests

    Public Sub New()
        TestSession.StartServices()
    End Sub

    Private Shared Function WindowNames(ByVal poDock As RadDock) As String()
        Return poDock.DockWindows.Select(Function(x) x.Name).ToArray()
    End Function

    <Fact>
    Public Sub F11_DetailOpensInADockedTabLocksTheRecordAndReturnsOnClose()
        Using loHost As New OpnHostForm(), loCaller As New DlgEntryForm()
            loHost.Show()
            loHost.Host(loCaller)
            loCaller.ShowRecord("C1")
            Dim loDetail As New R_Detail() With {.Name = "btnOrders", .Top = 60}
            loCaller.Controls.Add(loDetail)
            Dim loChild As OpnChildForm = Nothing
            Dim laReturns As New List(Of String)
            AddHandler loDetail.R_Before_Open_Form, Sub(ByRef poForm As R_FormBase, ByRef poPar As Object)
                                                        loChild = New OpnChildForm("OpnOrders", "Orders")
                                                        poForm = loChild
                                                        poPar = "C1"
                                                    End Sub
            AddHandler loCaller.R_Return_From_Detail, Sub(poForm As R_FormBase, pcButton As String) laReturns.Add(poForm.Name & " " & pcButton)

            Assert.Empty(DialogJobTests.ErrorsShown(Sub() loDetail.PerformClick()))
            Dim loTab As R_DocumentWindow = CType(loHost.MainDock.DockWindows("DockWindowOpnOrdersDetail"), R_DocumentWindow)
            Assert.Same(loChild, loTab.R_Form)
            Assert.Same(loTab, loHost.MainDock.ActiveWindow)
            Assert.Same(loHost.MainDock, loChild.Parent.Parent.Parent.Parent)
            Assert.Same(loCaller, loChild.Owner)
            Assert.Equal(R_eFormModel.Detail, loChild.R_FormModel)
            Assert.Equal({"C1"}, loChild.Received)
            Assert.False(loCaller.Enabled)
            ' The caller's record is locked at the locking service while the detail is open.
            Assert.True(loCaller.R_AlreadyLocked)
            Assert.Equal("A,U,D,P,V", loChild.R_Access)
            Assert.False(DialogJobTests.Lock(loCaller.LockKey("C1"), "USER1"))

            ' Closing the tab hands back to the caller, unlocks and re-enables it.
            Assert.Empty(DialogJobTests.ErrorsShown(Sub() loHost.MainDock.CloseWindow(loTab)))
            Assert.Equal({"OpnOrders btnOrders"}, laReturns)
            Assert.True(loCaller.Enabled)
            Assert.Equal({"Lock C1", "Unlock C1"}, loCaller.LockCalls)
            Assert.Throws(Of KeyNotFoundException)(Function() loHost.MainDock.DockWindows("DockWindowOpnOrdersDetail"))
            Assert.True(DialogJobTests.Lock(loCaller.LockKey("C1"), "USER1"))
            DialogJobTests.Unlock(loCaller.LockKey("C1"), "USER1")
        End Using
    End Sub

    <Fact>
    Public Sub F11_ViewPrintAndMenuDetailItemOpenTheirTabsAndDisableTheCaller()
        Using loHost As New OpnHostForm(), loCaller As New DlgEntryForm()
            loHost.Show()
            loHost.Host(loCaller)
            loCaller.ShowRecord("C1")
            Dim laReturns As New List(Of String)
            AddHandler loCaller.R_Return_From_View, Sub(poForm As R_FormBase, pcButton As String) laReturns.Add("View " & pcButton)

            ' R_View: access "V", closing returns R_Return_From_View.
            Dim loView As New R_View() With {.Name = "btnView", .Top = 60}
            loCaller.Controls.Add(loView)
            Dim loViewForm As New OpnChildForm("OpnView", "Customer view")
            AddHandler loView.R_Before_Open_Form, Sub(ByRef poForm As R_FormBase, ByRef poPar As Object) poForm = loViewForm
            loView.PerformClick()
            Dim loViewTab = loHost.MainDock.DockWindows("DockWindowCustomer view")
            Assert.Same(loViewForm, CType(loViewTab, R_DocumentWindow).R_Form)
            Assert.Equal(R_eFormModel.View, loViewForm.R_FormModel)
            Assert.Equal("V", loViewForm.R_Access)
            Assert.False(loCaller.Enabled)
            loHost.MainDock.CloseWindow(loViewTab)
            Assert.Equal({"View btnView"}, laReturns)
            Assert.True(loCaller.Enabled)

            ' R_Print (a conductor button) opens its tab.
            Dim loPrint As New R_Print() With {.Name = "btnPrint", .Top = 90}
            loPrint.R_ConductorSource = loCaller.Conductor
            loCaller.Controls.Add(loPrint)
            CType(loCaller, R_IFormAccess)._SetAccess("A,U,D,P,V")
            Dim loPrintForm As New OpnChildForm("OpnPrint", "Print customers")
            AddHandler loPrint.R_Before_Open_Form, Sub(ByRef poForm As R_FormBase, ByRef poPar As Object) poForm = loPrintForm
            Assert.True(loPrint.Enabled)
            loPrint.PerformClick()
            Assert.Same(loPrintForm, CType(loHost.MainDock.DockWindows("DockWindowPrint customers"), R_DocumentWindow).R_Form)
            Assert.False(loCaller.Enabled)
            loHost.MainDock.CloseWindow(loHost.MainDock.DockWindows("DockWindowPrint customers"))
            Assert.True(loCaller.Enabled)

            ' R_RadMenuDetailItem gets its parent form through R_RadDropDownButton.
            Dim loDrop As New R_RadDropDownButton() With {.Top = 120}
            Dim loItem As New R_RadMenuDetailItem() With {.Name = "mnuNotes"}
            AddHandler loCaller.R_Return_From_Detail, Sub(poForm As R_FormBase, pcButton As String) laReturns.Add("Detail " & pcButton)
            loDrop.Items.Add(loItem)
            loCaller.Controls.Add(loDrop)
            Dim loItemForm As New OpnChildForm("OpnNotes", "Notes")
            AddHandler loItem.R_Before_Open_Form, Sub(ByRef poForm As R_FormBase, ByRef poPar As Object)
                                                      poForm = loItemForm
                                                      poPar = "from menu"
                                                  End Sub
            loDrop.ShowDropDown()
            Assert.Empty(DialogJobTests.ErrorsShown(Sub() loItem.PerformClick()))
            Assert.Same(loItemForm, CType(loHost.MainDock.DockWindows("DockWindowOpnNotesDetail"), R_DocumentWindow).R_Form)
            Assert.Equal({"from menu"}, loItemForm.Received)
            Assert.Equal(R_eFormModel.Detail, loItemForm.R_FormModel)
            Assert.False(loCaller.Enabled)
            Assert.False(DialogJobTests.Lock(loCaller.LockKey("C1"), "USER1"))
            loHost.MainDock.CloseWindow(loHost.MainDock.DockWindows("DockWindowOpnNotesDetail"))
            Assert.True(loCaller.Enabled)
            ' Closing hands back to the caller and releases the caller's record, as for R_Detail.
            Assert.Equal("Detail mnuNotes", laReturns.Last())
            Assert.True(DialogJobTests.Lock(loCaller.LockKey("C1"), "USER1"))
        End Using
    End Sub

    <Fact>
    Public Sub F12_InquiryLoadsTheModuleFormWithItsPredefinedTabsInIndexOrder()
        Using loHost As New OpnHostForm(), loCaller As New DlgEntryForm()
            loHost.Show()
            loHost.Host(loCaller)
            loCaller.ShowRecord("C1")
            Dim loInquiry As New R_Inquiry() With {.Name = "btnInquiry", .Top = 60}
            loCaller.Controls.Add(loInquiry)
            AddHandler loInquiry.R_Before_Open_Form, Sub(ByRef pcClass As String, ByRef poPar As Object)
                                                         pcClass = "InquiryModule.InquiryForm"
                                                         poPar = "C1"
                                                     End Sub
            Dim laReturns As New List(Of String)
            AddHandler loCaller.R_Return_From_Inquiry, Sub(poForm As R_FormBase, pcButton As String) laReturns.Add(poForm.Name & " " & pcButton)

            Assert.Empty(DialogJobTests.ErrorsShown(Sub() loInquiry.PerformClick()))
            Assert.Equal({"DockWindowParentDlgEntryForm", "DockWindowCustomer inquiry", "DockWindowHistory", "DockWindowNotes"}, WindowNames(loHost.MainDock))
            Dim loTab As R_DocumentWindow = CType(loHost.MainDock.DockWindows("DockWindowCustomer inquiry"), R_DocumentWindow)
            Dim loForm As R_FormBase = loTab.R_Form
            Assert.Equal("InquiryModule.InquiryForm", loForm.GetType().FullName)
            Assert.Equal(R_Deployment.R_Download.GetAppPath() & "InquiryModule.dll", New Uri(loForm.GetType().Assembly.CodeBase).LocalPath)
            Assert.Equal("V", loForm.R_Access)
            Assert.True(loForm.R_IsInquiryForm)
            Assert.Equal(R_eFormModel.Inquiry, loForm.R_FormModel)
            Assert.Equal({"C1"}, CType(CObj(loForm).Received, List(Of Object)))
            Assert.Equal({loForm}, loCaller.R_OwnedForms)
            Assert.Same(loTab, loHost.MainDock.ActiveWindow)
            Assert.False(loCaller.Enabled)
            Assert.Equal("History panel", CType(loHost.MainDock.DockWindows("DockWindowHistory"), R_DocumentWindow).R_Form.Text)

            loHost.MainDock.CloseWindow(loTab)
            Assert.Equal({"InquiryForm btnInquiry"}, laReturns)
            Assert.Empty(loCaller.R_OwnedForms)
            Assert.True(loCaller.Enabled)

            ' A class name that is not "Module.Class": EFC041, nothing opens.
            Dim loBad As New R_Inquiry() With {.Top = 90}
            loCaller.Controls.Add(loBad)
            AddHandler loBad.R_Before_Open_Form, Sub(ByRef pcClass As String, ByRef poPar As Object) pcClass = "InquiryModule.Sub.InquiryForm"
            Assert.Equal({DialogJobTests.ErrorText("EFC041")}, DialogJobTests.ErrorsShown(Sub() loBad.PerformClick()))
            Assert.True(loCaller.Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub F13_RunProgOpensTheProgramInATemplateTabWithItsAccessAndPredefinedDocks()
        Dim loInit As R_IGlobalVarInitiator = New R_GlobalVar()
        Dim loOldList As Object = R_GlobalVar.ProgramAccessDTOList
        loInit.Set_MenuProgramAccessDTOList(New List(Of _MenuProgramAccessDTO) From {
            New _MenuProgramAccessDTO With {.CCOMPANY_ID = "C001", .CMENU_ID = "M01", .CPROGRAM_ID = "PRG02", .CACCESS_ID = "VUA", .CPROGRAM_NAME = "Invoices", .CTOOL_TIP = "Invoice entry"}})
        Try
            Using loHost As New OpnHostForm(), loCaller As New DlgEntryForm()
                loHost.Show()
                loHost.HostProgram(loCaller)
                Dim loRun As New R_RunProg() With {.Name = "btnRun", .Top = 60}
                loCaller.Controls.Add(loRun)
                Dim loTarget As OpnChildForm = Nothing
                AddHandler loRun.R_Before_Open_Form, Sub(ByRef poForm As R_FormBase, ByRef poPar As Object)
                                                         loTarget = New OpnChildForm("PRG02", "Invoice")
                                                         loTarget.AddPredefined(2, "Lines")
                                                         loTarget.AddPredefined(1, "Payments")
                                                         poForm = loTarget
                                                         poPar = "INV-1"
                                                     End Sub
                Dim laReturns As New List(Of String)
                AddHandler loCaller.R_Return_From_RunProg, Sub(poForm As R_FormBase, pcButton As String) laReturns.Add(poForm.Name & " " & pcButton)

                Assert.Empty(DialogJobTests.ErrorsShown(Sub() loRun.PerformClick()))
                Dim loWindow As R_DocumentWindow = CType(loHost.MainDock.DockWindows("DockWindowParentPRG02Invoice"), R_DocumentWindow)
                Assert.Same(loWindow, loHost.MainDock.ActiveWindow)
                Assert.Equal("Invoices", loWindow.Text)
                Assert.Equal("Invoice entry", loWindow.ToolTipText)
                Assert.Equal("PRG02", loWindow.R_ProgramId)
                Dim loTemplate As TemplateProgram = loWindow.Controls.OfType(Of TemplateProgram)().Single()
                Assert.Equal({"DockWindowInvoice", "DockWindowPayments", "DockWindowLines"}, WindowNames(loTemplate.RadDockTemplate))
                Assert.Equal(",A,U,V", loTarget.R_Access)
                Assert.Equal(R_eFormModel.RunProg, loTarget.R_FormModel)
                Assert.Equal({"INV-1"}, loTarget.Received)
                Assert.Equal({"PRG02"}, loTarget.InitPredefine)

                ' Closing the program tab hands back to the program that ran it.
                loHost.MainDock.CloseWindow(loWindow)
                Assert.Equal({"PRG02 btnRun"}, laReturns)

                ' A program that is not in the access list: EFC052, no tab.
                Dim lnCount As Integer = loHost.MainDock.DockWindows.Count
                Dim loOther As New R_RunProg() With {.Top = 90}
                loCaller.Controls.Add(loOther)
                AddHandler loOther.R_Before_Open_Form, Sub(ByRef poForm As R_FormBase, ByRef poPar As Object) poForm = New OpnChildForm("PRG99", "Secret")
                Assert.Equal({DialogJobTests.ErrorText("EFC052")}, DialogJobTests.ErrorsShown(Sub() loOther.PerformClick()))
                Assert.Equal(lnCount, loHost.MainDock.DockWindows.Count)
            End Using
        Finally
            loInit.Set_MenuProgramAccessDTOList(loOldList)
        End Try
    End Sub

    <Fact>
    Public Sub S6_DynamicLoadObjectLoadsTheDllNextToTheProgramReusesLoadedOnesAndReportsWhatIsMissing()
        Dim lcDll As String = R_Deployment.R_Download.GetAppPath() & "InquiryModule.dll"
        Assert.True(File.Exists(lcDll))
        Using loForm As Form = CType(R_DeployUtility.R_DynamicLoadObject("InquiryModule", "InquiryModule", "InquiryForm"), Form)
            Assert.Equal("InquiryModule.InquiryForm", loForm.GetType().FullName)
            Assert.Equal(lcDll, New Uri(loForm.GetType().Assembly.CodeBase).LocalPath)
        End Using

        ' An assembly already loaded is reused by name: this one has no file at all.
        Dim loBuilder = AppDomain.CurrentDomain.DefineDynamicAssembly(New AssemblyName("S6InMemory"), AssemblyBuilderAccess.Run)
        loBuilder.DefineDynamicModule("S6InMemory").DefineType("S6InMemory.Thing", TypeAttributes.Public).CreateType()
        Assert.Equal("S6InMemory.Thing", R_DeployUtility.R_DynamicLoadObject("S6InMemory", Nothing, "Thing").GetType().FullName)

        ' Only the dll name: namespace and class default to it (EFC002 here); a dll that is not there: EFC003.
        Dim loEx = Assert.Throws(Of R_Exception)(Function() R_DeployUtility.R_DynamicLoadObject("InquiryModule"))
        Assert.Equal({"efc002"}, loEx.ErrorList.Select(Function(x) x.ErrNo))
        Assert.Contains("[InquiryModule.InquiryModule]", loEx.ErrorList(0).ErrDescp)
        loEx = Assert.Throws(Of R_Exception)(Function() R_DeployUtility.R_DynamicLoadObject("NoSuchModule", Nothing, "Form1"))
        Assert.Equal({"efc003"}, loEx.ErrorList.Select(Function(x) x.ErrNo))
        Assert.Contains("[NoSuchModule.dll]", loEx.ErrorList(0).ErrDescp)
    End Sub

    <Fact>
    Public Sub S6_LauncherStartFetchesTheInfoFileAndLaterTheModuleDlls()
        Dim lcApp As String = R_Deployment.R_Download.GetAppPath()
        Dim lcRemote As String = Path.Combine(Path.GetTempPath(), "tallatec-j10-remote-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(lcRemote)
        File.WriteAllText(Path.Combine(lcRemote, "S6App.info"), "version=1")
        File.Copy(lcApp & "InquiryModule.dll", Path.Combine(lcRemote, "S6Remote.dll"))
        Dim lcUrl As String = New Uri(lcRemote & Path.DirectorySeparatorChar).AbsoluteUri
        Try
            ' A failed start (no info file there) leaves download on demand off.
            Assert.Throws(Of R_Exception)(Sub() R_DeployUtility.R_InitFromLauncher(lcUrl, "Missing.info"))
            Assert.False(R_GlobalVar.__IsRunFromLauncher)

            R_DeployUtility.R_InitFromLauncher(lcUrl, "S6App.info")
            Assert.True(R_GlobalVar.__IsRunFromLauncher)
            Assert.Equal("version=1", File.ReadAllText(lcApp & "S6App.info"))

            Using loForm As Form = CType(R_DeployUtility.R_DynamicLoadObject("S6Remote", "InquiryModule", "InquiryForm"), Form)
                Assert.Equal("InquiryModule.InquiryForm", loForm.GetType().FullName)
            End Using
            Assert.True(File.Exists(lcApp & "S6Remote.dll"))
        Finally
            R_GlobalVar.__IsRunFromLauncher = False
            For Each lcFile In {lcApp & "S6App.info", lcApp & "S6Remote.dll"}
                Try
                    File.Delete(lcFile)
                Catch ex As Exception
                End Try
            Next
            Directory.Delete(lcRemote, True)
        End Try
    End Sub

End Class
