Imports R_Common
Imports TallaTec

''' <summary>Issue 4: R_Utility.Clone, R_GetMessage and R_Exception doing their work through their callers in src/.</summary>
Public Class MakerLibTests

    Public Class CustomerDTO
        Public Property Code As String
        Public Property Tags As List(Of String)
    End Class

    Public Class VipCustomerDTO
        Inherits CustomerDTO
        Public Property Level As Integer
    End Class

    <Fact>
    Public Sub ConductorClonesTheCurrentEntityDeeplyKeepingItsType()
        Dim loLive As New VipCustomerDTO With {.Code = "C1", .Level = 3, .Tags = New List(Of String) From {"gold"}}
        Using loConductor As New R_Conductor()
            loConductor.R_BindingSource = New BindingSource With {.DataSource = New List(Of CustomerDTO) From {loLive}}
            Dim loClone = DirectCast(DirectCast(loConductor, R_IConductor).R_CloneCurrentData(), VipCustomerDTO)
            Assert.NotSame(loLive, loClone)
            Assert.NotSame(loLive.Tags, loClone.Tags)
            Assert.Equal({"C1", "3", "gold"}, {loClone.Code, loClone.Level.ToString(), loClone.Tags.Single()})

            ' An empty source gives Nothing.
            loConductor.R_BindingSource = New BindingSource With {.DataSource = New List(Of CustomerDTO)}
            Assert.Null(DirectCast(loConductor, R_IConductor).R_CloneCurrentData())
        End Using
    End Sub

    <Fact>
    Public Sub ClassErrorsTakeTheirTextFromTheMessageResourcesOfTheCurrentCulture()
        ' R_ExternalException.R_GetClassError reads "LanreNix" through R_GetMessage; a culture without its own
        ' resources falls back to the neutral texts; a missing key gives "N/A".
        Dim loUI = Threading.Thread.CurrentThread.CurrentUICulture
        Try
            Threading.Thread.CurrentThread.CurrentUICulture = New Globalization.CultureInfo("ja-JP")
            Dim loError = R_ExternalException.R_GetClassError("EFC017", "", "<", ">")
            Assert.Equal("efc017", loError.ErrNo)
            Assert.Equal("< Data not found. >", loError.ErrDescp)
        Finally
            Threading.Thread.CurrentThread.CurrentUICulture = loUI
        End Try
        Assert.Equal("N/A", R_ExternalException.R_GetClassError("EFC999").ErrDescp.Trim)
    End Sub

End Class
