''' <summary>
''' Answers the modal dialogs a job opens (message boxes, the error form, dialogs), as a user
''' would: a timer on the test's thread finds the dialog while it is shown and acts on it.
''' </summary>
Public Class Modal
    Implements IDisposable

    Private ReadOnly _oTimer As New Timer With {.Interval = 50}
    Private ReadOnly _oAnswer As Func(Of Form, Boolean)

    ''' <summary>Texts of the message boxes answered so far.</summary>
    Public ReadOnly Property Texts As New List(Of String)
    ''' <summary>The dialogs that were answered, in order.</summary>
    Public ReadOnly Property Seen As New List(Of Form)

    ''' <summary>Each open form for which poAnswer returns True counts as answered.</summary>
    Public Sub New(ByVal poAnswer As Func(Of Form, Boolean))
        _oAnswer = poAnswer
        AddHandler _oTimer.Tick, AddressOf Tick
        _oTimer.Start()
    End Sub

    ''' <summary>Answers every message box (the stand-in's and the system one that MsgBox shows) with the button of peResult.</summary>
    Public Shared Function MessageBoxes(ByVal peResult As DialogResult) As Modal
        Dim loModal As Modal = Nothing
        loModal = New Modal(Function(f)
                                Dim loBox = TryCast(f, Telerik.WinControls.RadMessageBoxForm)
                                If loBox Is Nothing Then
                                    ' Mono's own message box keeps its text in a private field.
                                    Dim loText = f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                                    If loText Is Nothing Then Return False
                                    loModal.Texts.Add(CStr(loText.GetValue(f)))
                                    f.DialogResult = peResult
                                    Return True
                                End If
                                loModal.Texts.Add(loBox.Controls.OfType(Of Control)().Where(Function(c) TypeOf c Is Label OrElse TypeOf c Is TextBox).Select(Function(c) c.Text).FirstOrDefault())
                                loBox.Buttons.First(Function(b) b.DialogResult = peResult).PerformClick()
                                Return True
                            End Function)
        Return loModal
    End Function

    ''' <summary>Closes every shown form of type T after poAct has looked at it.</summary>
    Public Shared Function Forms(Of T As Form)(Optional ByVal poAct As Action(Of T) = Nothing) As Modal
        Return New Modal(Function(f)
                             If Not TypeOf f Is T Then Return False
                             If poAct IsNot Nothing Then poAct(DirectCast(f, T))
                             If f.Visible Then f.Close()
                             Return True
                         End Function)
    End Function

    ''' <summary>Closes every shown R_ErrorForm after adding the errors it lists, as poSelect gives them, to poInto.</summary>
    Public Shared Function Errors(Of T)(ByVal poInto As List(Of T), ByVal poSelect As Func(Of R_Common.R_Error, T)) As Modal
        Return Forms(Of TallaTec.R_ErrorForm)(Sub(f) poInto.AddRange(CType(f.bsErrorHeader.DataSource, IEnumerable(Of R_Common.R_Error)).Select(poSelect)))
    End Function

    Private Sub Tick(ByVal sender As Object, ByVal e As EventArgs)
        For Each loForm In Application.OpenForms.Cast(Of Form)().ToList()
            If loForm.Visible AndAlso Not Seen.Contains(loForm) AndAlso _oAnswer(loForm) Then Seen.Add(loForm)
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _oTimer.Stop()
        _oTimer.Dispose()
    End Sub

End Class
