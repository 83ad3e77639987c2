#Region "<Interface>"

#End Region
