' Offers the public field names of R_UserDefineTypeEnumeration as the allowed string values for a
' property edited through this converter.
Option Explicit On
Imports System.ComponentModel
Imports System.Reflection
''' <summary>
''' Membuat TypeConverter StringConverter dengan cara override.
''' </summary>
Public Class R_UserDefineTypeConverter
    Inherits StringConverter

    Private Shared loSvc As TypeConverter.StandardValuesCollection
    Public Overrides Function GetStandardValuesSupported(ByVal context As ITypeDescriptorContext) As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Returning True marks the listed names as the complete set of allowed values, not just
    ''' suggestions.
    ''' </summary>
    Public Overrides Function GetStandardValuesExclusive(ByVal context As ITypeDescriptorContext) As Boolean
        Return True
    End Function

    Public Overrides Function GetStandardValues( _
      ByVal context As ITypeDescriptorContext) As TypeConverter.StandardValuesCollection
        ' The collection is cached in a shared field after the first success. If reflection
        ' throws, a message box reports it, Nothing is returned, and the next call rebuilds the
        ' list.
        If (loSvc Is Nothing) Then
            Try
                Dim loTypeList As New List(Of String)
                Dim loResEnumFields As FieldInfo() = GetType(R_UserDefineTypeEnumeration).GetFields()
                For Each loResEnumField As FieldInfo In loResEnumFields
                    loTypeList.Add(loResEnumField.Name.ToString())
                Next
                loSvc = New TypeConverter.StandardValuesCollection(loTypeList)
            Catch ex As Exception
                MsgBox("R_UserDefineTypeConverter - GetStandardValues - " & ex.Message)
            End Try
        End If
        Return loSvc
    End Function
End Class
