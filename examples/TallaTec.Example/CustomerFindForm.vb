Imports TallaTec

''' <summary>The find form: a grid of the customers; a double-click hands the chosen row back.</summary>
Public Class CustomerFindForm
    Inherits R_FormBase

    Private WithEvents gvFind As R_RadGridView

    Public Sub New()
        gvFind = New R_RadGridView()
        CType(gvFind, System.ComponentModel.ISupportInitialize).BeginInit()
        gvFind.Dock = DockStyle.Fill
        gvFind.DataSource = New BindingSource With {.DataSource = GetType(Customer)}
        gvFind.AllowAddNewRow = False
        For Each loPair In {("Customer Id", "CCUSTOMER_ID"), ("Name", "CNAME"), ("City", "CCITY")}
            gvFind.Columns.Add(New R_GridViewTextBoxColumn With {.Name = loPair.Item2, .FieldName = loPair.Item2, .HeaderText = loPair.Item1, .Width = 150})
        Next
        Controls.Add(gvFind)
        Text = "Find customer"
        ClientSize = New Size(480, 300)
        CType(gvFind, System.ComponentModel.ISupportInitialize).EndInit()
    End Sub

    Private Sub CustomerFindForm_R_Init_From_Master(poParameter As Object) Handles Me.R_Init_From_Master
        gvFind.R_RefreshGrid(poParameter)
    End Sub

    Private Sub gvFind_R_ServiceGetListRecord(poEntity As Object, ByRef poListEntityResult As Object) Handles gvFind.R_ServiceGetListRecord
        poListEntityResult = Customer.Store.Select(Function(x) x.Copy()).ToList()
    End Sub

End Class
