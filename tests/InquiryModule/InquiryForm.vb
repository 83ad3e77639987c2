Imports TallaTec

Namespace InquiryModule

    ''' <summary>
    ''' An inquiry form as a module dll holds it: two predefined docks declared out of tab order
    ''' (R_DockIndex 2 first, then 1), each giving its own panel form.
    ''' </summary>
    Public Class InquiryForm
        Inherits R_FormBase

        Private ReadOnly components As New System.ComponentModel.Container()
        Public ReadOnly Property Received As New List(Of Object)

        Public Sub New()
            Name = "InquiryForm"
            Text = "Customer inquiry"
            Dim loNotes As New R_PredefinedDock(components) With {.R_DockIndex = 2, .R_HeaderTitle = "Notes"}
            Dim loHistory As New R_PredefinedDock(components) With {.R_DockIndex = 1, .R_HeaderTitle = "History"}
            AddHandler loNotes.R_InstantiateDock, Sub(ByRef poForm As R_FormBase) poForm = New PanelForm("Notes panel")
            AddHandler loHistory.R_InstantiateDock, Sub(ByRef poForm As R_FormBase) poForm = New PanelForm("History panel")
            R_Components = components
        End Sub

        Private Sub InquiryForm_R_Init_From_Master(poParameter As Object) Handles Me.R_Init_From_Master
            Received.Add(poParameter)
        End Sub

        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing Then components.Dispose()
            MyBase.Dispose(disposing)
        End Sub

    End Class

    ''' <summary>The form shown in a predefined dock's tab.</summary>
    Public Class PanelForm
        Inherits R_FormBase

        Public Sub New(ByVal pcText As String)
            Text = pcText
        End Sub

    End Class

End Namespace
