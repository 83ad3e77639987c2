Namespace Services
''' <summary>
''' One program of the menu and the access the user has on it, as R_RunProg reads it.
''' </summary>
Public Class _MenuProgramAccessDTO
    Public Property CCOMPANY_ID As String
    Public Property CMENU_ID As String
    Public Property CPROGRAM_ID As String
    Public Property CACCESS_ID As String
    Public Property CPROGRAM_NAME As String
    Public Property CTOOL_TIP As String
End Class
End Namespace
