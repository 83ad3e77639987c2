' Supplies the OK and Cancel buttons that end a lookup form. OK takes the current row of
' R_BindingSource and hands it to one of two receivers. The first choice is the form's action
' button, when that button implements R_ILookUpAndFindButton. Otherwise, when the form model is
' LookUpGrid, the row goes to the grid lookup. Cancel closes the form and, for a grid lookup,
' resumes editing in the grid.
Imports System.ComponentModel
Imports Telerik.WinControls.UI

Partial Public Class R_ReturnLookUpAndFind
    Inherits System.Windows.Forms.UserControl

#Region "property and variable"
    ''' <summary>
    ''' Its Current item is the object returned by OK.
    ''' </summary>
    Private _BindingSource As BindingSource

    <Category("Sollania_Data_Binding")> _
    Public Property R_BindingSource() As BindingSource
        Get
            Return _BindingSource
        End Get
        Set(ByVal value As BindingSource)
            _BindingSource = value
        End Set
    End Property

    <Category("Sollania Library")> _
    <Browsable(False)> _
    <Description("Button OK on lookup")> _
    Public ReadOnly Property R_OKButton As R_RadButton
        Get

            Return Me.btnOk
        End Get
    End Property


    <Category("Sollania Library")> _
    <Description("Button Cancel on lookup")> _
    <Browsable(False)> _
    Public ReadOnly Property R_CancelButton As R_RadButton
        Get
            Return Me.btnCancel
        End Get
    End Property
#End Region
    Private Sub btnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOk.Click
        'Get FormMaster,
        'Get Field Return Value and Description from FormLookup,

        If _BindingSource IsNot Nothing AndAlso _BindingSource.Count > 0 Then
            If _BindingSource.Current IsNot Nothing Then
                Dim loForm As R_IFormBase = Nothing
                Try
                    loForm = DirectCast(Me.FindForm(), R_IFormBase)
                    ' The action button takes priority; a grid lookup is used only when the action
                    ' button is not a lookup receiver.
                    If TypeOf loForm._getActionButton Is R_ILookUpAndFindButton Then
                        DirectCast(loForm._getActionButton(), R_ILookUpAndFindButton)._ReturnLookUpAndFind(_BindingSource.Current)
                    ElseIf loForm._getFormModel() = R_eFormModel.LookUpGrid Then
                        loForm._getGridLookUp().R_OnReturn_LookUp(_BindingSource.Current)
                    End If
                Catch ex As InvalidCastException When loForm Is Nothing
                    MsgBox("Form must inherit from R_FormBase")
                Catch ex As Exception
                    MsgBox(ex.Message)
                Finally
                    ' The form closes even when the return step failed.
                    Me.FindForm.Close()
                End Try
            End If
        End If

    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Dim loForm As R_IFormBase = Nothing

        ' The form reference is taken before Close so that its model and grid can still be queried
        ' afterwards.
        loForm = DirectCast(Me.FindForm(), R_IFormBase)
        Me.FindForm.Close()

        'grid modify
        If loForm._getFormModel() = R_eFormModel.LookUpGrid Then
            loForm._getGridLookUp()._BeginEdit()
        End If

    End Sub

    Private Sub R_ReturnLookUpAndFind_Load(sender As Object, e As EventArgs) Handles Me.Load

        ' The captions are localized only at runtime, so the designer keeps its own text.
        If Not Me.DesignMode Then
            btnCancel.Text = R_Common.R_Utility.R_GetMessage(GetType(LanreNixResources.Resources_Dummy_Class), _
                                                            "Cancel", _
                                                            Nothing, _
                                                            "TallaTec_msgrsc")

            btnOk.Text = R_Common.R_Utility.R_GetMessage(GetType(LanreNixResources.Resources_Dummy_Class), _
                                                        "MsgOK", _
                                                        Nothing, _
                                                        "TallaTec_msgrsc")
        End If
    End Sub
End Class
