' Offers the public field names of R_ResourceLanguangeEnumeration as the allowed string values for
' a property edited through this converter. The list is built on first request and kept in a
' shared field, so all instances of the converter return the same collection.
Option Explicit On
Imports System.ComponentModel
Friend Class R_ResourceLanguangeTypeConverter
    Inherits StringConverter
    Private Shared loSvc As TypeConverter.StandardValuesCollection
    Public Overrides Function GetStandardValuesSupported(ByVal context As ITypeDescriptorContext) As Boolean
        Return True
    End Function

    Public Overrides Function GetStandardValuesExclusive(ByVal context As ITypeDescriptorContext) As Boolean
        Return True
    End Function

    Public Overrides Function GetStandardValues(ByVal context As ITypeDescriptorContext) As TypeConverter.StandardValuesCollection
        ' If reflection throws, the error is shown in a message box, loSvc stays Nothing and
        ' Nothing is returned, so the next call tries to build the list again.
        If (loSvc Is Nothing) Then
            Dim loLanguageList As New List(Of String)
            Try
                Dim loResEnumFields As System.Reflection.FieldInfo() = GetType(R_ResourceLanguangeEnumeration).GetFields()
                For Each loResEnumField As System.Reflection.FieldInfo In loResEnumFields
                    loLanguageList.Add(loResEnumField.Name.ToString())
                Next
                loSvc = New TypeConverter.StandardValuesCollection(loLanguageList)
            Catch ex As Exception
                MsgBox("R_ResourceLanguangeTypeConverter - GetStandardValues - " & ex.Message)
            End Try
        End If
        Return loSvc
    End Function
End Class
