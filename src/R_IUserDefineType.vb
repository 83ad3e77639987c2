#Region "<Interface>"

''' <summary>
''' For checkin that object ini userdefine and or not 
''' </summary>
Friend Interface R_IUserDefineType
    ''' <summary>
    ''' Something to Put userdefineType
    ''' </summary>
    Property R_UDT() As String
End Interface
#End Region
