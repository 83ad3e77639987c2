''' <summary>The example's entity, and the records the form's service handlers keep in memory.</summary>
<Serializable, Runtime.Serialization.DataContract>
Public Class Customer
    <Runtime.Serialization.DataMember> Public Property CCUSTOMER_ID As String
    <Runtime.Serialization.DataMember> Public Property CNAME As String
    <Runtime.Serialization.DataMember> Public Property CCITY As String

    Public Shared ReadOnly Store As New List(Of Customer) From {
        New Customer With {.CCUSTOMER_ID = "C01", .CNAME = "Ann Lee", .CCITY = "Jakarta"},
        New Customer With {.CCUSTOMER_ID = "C02", .CNAME = "Bob Tan", .CCITY = "Osaka"},
        New Customer With {.CCUSTOMER_ID = "C03", .CNAME = "Cita Putri", .CCITY = "Bandung"}}

    Public Function Copy() As Customer
        Return DirectCast(MemberwiseClone(), Customer)
    End Function

    Public Shared Function Find(ByVal pcId As String) As Customer
        Dim loFound = Store.FirstOrDefault(Function(x) x.CCUSTOMER_ID = pcId)
        Return If(loFound Is Nothing, Nothing, loFound.Copy())
    End Function
End Class
