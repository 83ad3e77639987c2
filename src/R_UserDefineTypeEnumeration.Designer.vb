Public Class R_UserDefineTypeEnumeration

    Public Const RecordNo1 As Integer = 5
    Public Const RecordNo2 As Integer = 3
    Public Const RecordNo3 As Integer = 2
    Public Const RecordNo4 As Integer = 5
    Public Const Id As Integer = 10
    Public Const Name As Integer = 40

End Class
