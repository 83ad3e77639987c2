Imports R_Common
Imports Telerik.Pivot.Core
Imports TallaTec

''' <summary>R3: the pivot from a host screen's R_PivotButton, with templates from the stand-in pivot service.</summary>
Public Class PivotJobTests

    Public Sub New()
        Dim lcUrl As String = TestSession.StartServices()
        ' Under Mono a WCF client that is never closed (the pivot code's clients) keeps its HTTP
        ' connection; with the default limit of 2 per host later calls wait for ever.
        Net.ServicePointManager.FindServicePoint(New Uri(lcUrl)).ConnectionLimit = 1000
        CallerResources.Register()
    End Sub

    Public Class SalesLine
        Public Property Item As String
        Public Property Qty As Integer
        Public Property Price As Decimal?
    End Class

    ''' <summary>A caller's screen with a pivot button: its parameter (company, user, program) and its data.</summary>
    Private Class PivotHost
        Inherits R_FormBase

        Public WithEvents Button As New R_PivotButton()
        Public Parameter As New R_PivotFormPar With {.CCOMPANY_ID = "C001", .CCURRENT_USER = "ADMIN", .LCURRENT_USER_BROADCAST = True}
        Public Data As Object = New List(Of SalesLine) From {
            New SalesLine With {.Item = "Widget", .Qty = 3, .Price = 2.5D},
            New SalesLine With {.Item = "Widget", .Qty = 4},
            New SalesLine With {.Item = "Gadget", .Qty = 1, .Price = 10D}}
        Public AfterOpen As Integer

        Public Sub New(ByVal pcProgram As String)
            Parameter.CPROGRAM_ID = pcProgram
            Controls.Add(Button)
            ' The access the host program gives a screen it opens.
            CType(Me, R_IFormAccess)._SetAccess("A,U,D,P,V")
        End Sub

        Private Sub Button_R_GetParameter(ByRef poParameter As R_PivotFormPar) Handles Button.R_GetParameter
            poParameter = Parameter
        End Sub

        Private Sub Button_R_GetData(ByRef poData As Object) Handles Button.R_GetData
            poData = Data
        End Sub

        Private Sub Button_R_After_Open_Form() Handles Button.R_After_Open_Form
            AfterOpen += 1
        End Sub
    End Class

    ''' <summary>Calls the pivot service with a client of its own, closed afterwards.</summary>
    Private Shared Function Service(Of TResult)(ByVal poCall As Func(Of R_PivotServiceClient, TResult)) As TResult
        Dim loClient = R_ServiceClientWrapper.R_GetServiceClient(Of IR_PivotService, R_PivotServiceClient)(e_ServiceClientType.RegularService, "Helper/R_PivotService.svc")
        Try
            Return poCall(loClient)
        Finally
            loClient.Close()
        End Try
    End Function

    ''' <summary>A layout with rows pcRows and the sum of pcValue, as a pivot grid saves it.</summary>
    Private Shared Function Layout(ByVal pcRows As String, ByVal pcValue As String) As Byte()
        Using loGrid As New Telerik.WinControls.UI.RadPivotGrid()
            loGrid.DataProvider = New LocalDataSourceProvider()
            loGrid.DataProvider.RowGroupDescriptions.Add(New PropertyGroupDescription With {.PropertyName = pcRows})
            loGrid.DataProvider.AggregateDescriptions.Add(New PropertyAggregateDescription With {.PropertyName = pcValue})
            Dim loStream As New IO.MemoryStream()
            loGrid.SaveLayout(loStream)
            Return loStream.ToArray()
        End Using
    End Function

    Private Shared Sub Seed(ByVal pcProgram As String, ByVal pcUser As String, ByVal pcTemplate As String, ByVal plBroadcast As Boolean, ByVal pcMode As String)
        Dim loPar As New R_PivotPar With {.CCOMPANY_ID = "C001", .CUSER_ID = pcUser, .CPROGRAM_ID = pcProgram, .CTEMPLATE_ID = pcTemplate,
                                          .LTEMPLATE_BROADCAST = plBroadcast, .OTEMPLATE_DATA = Layout("Item", "Quantity")}
        Service(Function(c)
                    c.Svc_R_SavePivotTemplate(loPar, pcMode)
                    Return True
                End Function)
    End Sub

    Private Shared Function Templates(ByVal pcProgram As String, ByVal pcUser As String) As List(Of R_PivotPar)
        Return Service(Function(c) c.Svc_R_LoadPivotTemplateList(New R_PivotPar With {.CCOMPANY_ID = "C001", .CUSER_ID = pcUser, .CPROGRAM_ID = pcProgram}))
    End Function

    Private Shared Function NewProgram() As String
        Return "PV" & Guid.NewGuid().ToString("N").Substring(0, 8)
    End Function

    ''' <summary>
    ''' Acts on each shown form of type T from its own message loop (so dialogs it opens get their own loop);
    ''' a failure is kept in Texts and the form is closed so the test does not hang.
    ''' </summary>
    Private Shared Function Script(Of T As Form)(ByVal poAct As Action(Of T)) As Modal
        Dim loModal As Modal = Nothing
        loModal = New Modal(Function(f)
                                If Not TypeOf f Is T Then Return False
                                f.BeginInvoke(New MethodInvoker(Sub()
                                                                    Try
                                                                        poAct(CType(f, T))
                                                                    Catch ex As Exception
                                                                        loModal.Texts.Add(ex.ToString())
                                                                        If f.Visible Then f.Close()
                                                                    End Try
                                                                End Sub))
                                Return True
                            End Function)
        Return loModal
    End Function

    ''' <summary>Answers every message box with Yes, or OK when it has no Yes.</summary>
    Private Shared Function AnswerBoxes() As Modal
        Dim loModal As Modal = Nothing
        loModal = New Modal(Function(f)
                                Dim loBox = TryCast(f, Telerik.WinControls.RadMessageBoxForm)
                                If loBox Is Nothing Then Return False
                                loModal.Texts.Add(loBox.Controls.OfType(Of Control)().Where(Function(c) TypeOf c Is System.Windows.Forms.Label OrElse TypeOf c Is System.Windows.Forms.TextBox).Select(Function(c) c.Text).FirstOrDefault())
                                Dim loButton = If(loBox.Buttons.FirstOrDefault(Function(b) b.DialogResult = DialogResult.Yes), loBox.Buttons.First(Function(b) b.DialogResult = DialogResult.OK))
                                loButton.PerformClick()
                                Return True
                            End Function)
        Return loModal
    End Function

    Private Shared Function ErrorTexts(ByVal poErrors As Modal) As List(Of String)
        Return poErrors.Seen.Cast(Of R_ErrorForm).SelectMany(Function(f) CType(f.bsErrorHeader.DataSource, List(Of R_Error))).Select(Function(e) e.ErrDescp.Trim()).ToList()
    End Function

    ''' <summary>What the pivot grid shows: header texts, then the rows' cell texts.</summary>
    Private Shared Function Shown(ByVal poForm As R_PivotForm) As List(Of String)
        Dim loView = FindAll(Of DataGridView)(poForm.rrpgPivot).Single()
        Dim loLines As New List(Of String) From {String.Join(" | ", loView.Columns.Cast(Of DataGridViewColumn).Select(Function(c) c.HeaderText))}
        loLines.AddRange(loView.Rows.Cast(Of DataGridViewRow).Select(Function(r) String.Join(" | ", r.Cells.Cast(Of DataGridViewCell).Select(Function(c) Convert.ToString(c.Value)))))
        Return loLines
    End Function

    Private Shared Function FindAll(Of T As Control)(ByVal poParent As Control) As IEnumerable(Of T)
        Return poParent.Controls.OfType(Of T)().Concat(poParent.Controls.Cast(Of Control).SelectMany(Function(c) FindAll(Of T)(c)))
    End Function

    <Fact>
    Public Sub PivotButtonOpensThePivotOfTheCallersDataWithTemplates()
        Dim lcProgram As String = NewProgram()
        Seed(lcProgram, "SYSTEM", "DEFAULT", True, "INITPIVOT")
        Dim lcFolder As String = IO.Path.Combine(IO.Path.GetTempPath(), "tallatec-pivot-" & Guid.NewGuid().ToString("N"))
        Dim lcCurrent As String = Environment.CurrentDirectory
        Dim loSeen As New List(Of String)
        IO.Directory.CreateDirectory(lcFolder)
        Try
            Environment.CurrentDirectory = lcFolder
            Using loHost As New PivotHost(lcProgram), loBoxes = AnswerBoxes(), loErrors = Modal.Forms(Of R_ErrorForm)(),
                  loSave = Script(Of R_PivotFormSave)(Sub(f)
                                                          loSeen.Add("save enabled " & f.rrtbSaveAs.Enabled & " broadcast " & f.rrccbBroadcast.Enabled)
                                                          f.rrtbSaveAs.Text = "MINE"
                                                          f.rrccbBroadcast.Checked = True
                                                          f.rrbSaveAs.PerformClick()
                                                          If f.Visible Then f.R_RadButton2.PerformClick()
                                                      End Sub),
                  loPivot = Script(Of R_PivotForm)(Sub(f)
                                                       ' The data as a table with the captions of the caller's resources, the default template applied.
                                                       Dim loTable = CType(f.rrpgPivot.DataProvider.ItemsSource, DataTable)
                                                       loSeen.Add(String.Join(",", loTable.Columns.Cast(Of DataColumn).Select(Function(c) c.ColumnName & ":" & c.DataType.Name)))
                                                       loSeen.Add("template " & f.R_PivotTemplateDropDownListUC1.R_GetCurrentData().CTEMPLATE_ID & " owner " & f.rrgbUpdateTemplate.Enabled & f.rrgbDeleteTemplate.Enabled)
                                                       loSeen.AddRange(Shown(f))
                                                       loSeen.Add("chart " & f.rrcvPivot.Series.Count)
                                                       ' Totals option.
                                                       f.rrrbRGTNone.ToggleState = Telerik.WinControls.Enumerations.ToggleState.On
                                                       loSeen.Add("rows " & Shown(f).Count)
                                                       ' Save as a template of the user.
                                                       f.rpuSave.PerformClick()
                                                       loSeen.Add("template " & f.R_PivotTemplateDropDownListUC1.R_GetCurrentData().CTEMPLATE_ID & " owner " & f.rrgbUpdateTemplate.Enabled & f.rrgbDeleteTemplate.Enabled & " broadcast " & f.rrccbBroadcast.Checked)
                                                       ' Export to Excel and to PDF.
                                                       f.btnExportPDF.PerformClick()
                                                       f.rrbExportToExcel.PerformClick()
                                                       f.Close()
                                                   End Sub)
                loHost.Show()
                loHost.Button.PerformClick()

                Assert.Empty(loPivot.Texts.Concat(loSave.Texts))
                Assert.Equal(New String() {}, ErrorTexts(loErrors))
                Assert.Equal(1, loHost.AfterOpen)
                Assert.Equal("Item:String,Quantity:Int32,Price:Decimal", loSeen(0))
                Assert.Equal("template DEFAULT owner FalseFalse", loSeen(1))
                Assert.Equal({"Item | Sum of Quantity", "Gadget | 1", "Widget | 7", "Grand Total | 8"}, loSeen.Skip(2).Take(4).ToArray())
                Assert.Equal("chart 2", loSeen(6))
                Assert.Equal("rows 3", loSeen(7))
                Assert.Equal("save enabled True broadcast True", loSeen(8))
                Assert.Equal("template MINE owner TrueTrue broadcast True", loSeen(9))
                Assert.Contains("The template has been saved.", loBoxes.Texts)
            End Using

            Dim loMine = Templates(lcProgram, "USER1").Single(Function(t) t.CTEMPLATE_ID = "MINE")
            Assert.Equal("ADMIN", loMine.CUSER_ID)
            Assert.True(loMine.LTEMPLATE_BROADCAST)
            Dim loFiles = IO.Directory.GetFiles(IO.Path.Combine(lcFolder, "ExportExcel")).Select(Function(p) IO.Path.GetFileName(p)).ToList()
            Assert.Contains(loFiles, Function(n) n.StartsWith("Pivot-") AndAlso n.EndsWith(".xls"))
            Dim lcPdf = loFiles.Single(Function(n) n.EndsWith(".pdf"))
            Assert.Contains("Widget | 7", IO.File.ReadAllText(IO.Path.Combine(lcFolder, "ExportExcel", lcPdf)))
        Finally
            Environment.CurrentDirectory = lcCurrent
            IO.Directory.Delete(lcFolder, True)
        End Try
    End Sub

    <Fact>
    Public Sub TemplatesFollowOwnerSystemAndBroadcastRules()
        Dim lcProgram As String = NewProgram()
        Seed(lcProgram, "SYSTEM", "DEFAULT", True, "INITPIVOT")
        Seed(lcProgram, "ADMIN", "A1", False, "ADD")
        Seed(lcProgram, "USER1", "U1", True, "ADD")
        Dim loSeen As New List(Of String)
        Dim loState = Sub(f As R_PivotForm, pcStep As String) loSeen.Add(pcStep & " " & f.R_PivotTemplateDropDownListUC1.R_GetCurrentData().CTEMPLATE_ID & " " &
                                                                      f.rrgbUpdateTemplate.Enabled & f.rrgbDeleteTemplate.Enabled & f.rrccbBroadcast.Checked)
        Using loHost As New PivotHost(lcProgram), loBoxes = AnswerBoxes(), loErrors = Modal.Forms(Of R_ErrorForm)(),
              loPivot = Script(Of R_PivotForm)(Sub(f)
                                                   Dim loList = f.R_PivotTemplateDropDownListUC1
                                                   loSeen.Add("broadcast " & f.rrccbBroadcast.Enabled)
                                                   loState(f, "open")
                                                   ' Another user's broadcast template: read only.
                                                   loList.R_SetCurrentData(New R_PivotPar With {.CTEMPLATE_ID = "U1"})
                                                   f.rrbLoad.PerformClick()
                                                   loState(f, "load")
                                                   ' The user's own: update (broadcast on) and delete.
                                                   loList.R_SetCurrentData(New R_PivotPar With {.CTEMPLATE_ID = "A1"})
                                                   f.rrbLoad.PerformClick()
                                                   loState(f, "load")
                                                   f.rrccbBroadcast.Checked = True
                                                   f.rrbUpdate.PerformClick()
                                                   loSeen.Add("updated " & Templates(lcProgram, "USER1").Any(Function(t) t.CTEMPLATE_ID = "A1"))
                                                   ' (Delete is left out: under Mono the second call through one WCF client, R_PivotForm.rrbDelete_Click, can hang.)
                                                   ' A template deleted meanwhile: the service's fault is shown.
                                                   Service(Function(c)
                                                               c.Svc_R_DeletePivotTemplate(New R_PivotPar With {.CCOMPANY_ID = "C001", .CUSER_ID = "USER1", .CPROGRAM_ID = lcProgram, .CTEMPLATE_ID = "U1"})
                                                               Return True
                                                           End Function)
                                                   loList.R_SetCurrentData(New R_PivotPar With {.CTEMPLATE_ID = "U1"})
                                                   f.rrbLoad.PerformClick()
                                                   f.Close()
                                               End Sub)
            loHost.Parameter.LCURRENT_USER_BROADCAST = False
            loHost.Show()
            loHost.Button.PerformClick()

            Assert.Empty(loPivot.Texts)
            Assert.Equal({"broadcast False", "open DEFAULT FalseFalseTrue", "load U1 FalseFalseTrue", "load A1 TrueTrueFalse",
                          "updated True"}, loSeen)
            Assert.Equal({"Template U1 not found"}, ErrorTexts(loErrors))
            Assert.Equal({"The template has been updated."}, loBoxes.Texts)
        End Using
        Assert.True(Templates(lcProgram, "USER1").Single(Function(t) t.CTEMPLATE_ID = "A1").LTEMPLATE_BROADCAST)
    End Sub

    <Fact>
    Public Sub MissingTemplatesDataAndCaptionsAreShown()
        Dim lcProgram As String = NewProgram()
        Using loErrors = Modal.Forms(Of R_ErrorForm)(), loPivot = Script(Of R_PivotForm)(Sub(f) f.Close())
            ' No template for the program: EFC014, the pivot still opens.
            Using loHost As New PivotHost(lcProgram)
                loHost.Show()
                loHost.Button.PerformClick()
                Assert.Equal(1, loHost.AfterOpen)
            End Using
            ' No rows and no empty pivot allowed: R_NoDataMessage, else EFC006.
            Using loHost As New PivotHost(lcProgram)
                loHost.Data = New List(Of SalesLine)
                loHost.Button.R_ShowPivotWithNoData = False
                loHost.Button.R_NoDataMessage = "Nothing sold"
                loHost.Button.PerformClick()
                loHost.Button.R_NoDataMessage = ""
                loHost.Button.PerformClick()
                Assert.Equal(0, loHost.AfterOpen)
            End Using
            ' A screen whose namespace has no "<namespace>Resources" assembly: EFC013.
            Using loHost As New R_FormBase(), loButton As New R_PivotButton()
                loHost.Controls.Add(loButton)
                AddHandler loButton.R_GetData, Sub(ByRef poData As Object) poData = New List(Of SalesLine) From {New SalesLine With {.Item = "Widget"}}
                loButton.PerformClick()
            End Using
            Assert.Equal({"No pivot template was found.", "Nothing sold", "There is no data to show.", "The resource assembly for the column captions was not found."}, ErrorTexts(loErrors))
        End Using
    End Sub

End Class
