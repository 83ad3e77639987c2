' Supplies Telerik pivot grid text from the application's message resources. The constructor
' collects each public constant of PivotStringId as a name and value pair. GetLocalizedString
' matches the requested id against the values and looks up "Pivot" plus the constant's name for
' the current UI culture, falling back to the "PivotNotFound" message. Option Compare Text makes
' the match case-insensitive.
Option Compare Text
Imports Telerik.WinControls.UI
Imports System.Reflection
Imports R_Common
Imports System.Threading

Public Class R_RadPivotLocalization
    Inherits PivotGridLocalizationProvider

    Private goListPivotList As New List(Of PivotStringCollection)
    Sub New()
        goListPivotList = GetStringsFromClassConstants(GetType(Telerik.WinControls.UI.PivotStringId))
    End Sub
    Public Overrides Function GetLocalizedString(id As String) As String
        Dim lculture As System.Globalization.CultureInfo
        lculture = Thread.CurrentThread.CurrentUICulture
        Dim lcPivotName As String

        If (goListPivotList IsNot Nothing) Then
            ' For example, if a constant named Abc holds "Xyz", an id of "xyz" matches and the key
            ' is "PivotAbc".
            Dim loPivot As PivotStringCollection = goListPivotList.Where(Function(x) x.Description = id).FirstOrDefault
            lcPivotName = If(loPivot Is Nothing, Nothing, loPivot.Code)
            If Not (String.IsNullOrWhiteSpace(lcPivotName)) Then
                Return R_Common.R_Utility.R_GetMessage(GetType(LanreNixResources.Resources_Dummy_Class), "Pivot" & lcPivotName, lculture, "TallaTec_msgrsc")
            End If
        End If
        Return R_Common.R_Utility.R_GetMessage(GetType(LanreNixResources.Resources_Dummy_Class), "PivotNotFound", lculture, "TallaTec_msgrsc")

    End Function

    Friend Function GetStringsFromClassConstants(ByVal type As Type) As List(Of PivotStringCollection)
        Dim fieldslist As New ArrayList
        Dim fields As FieldInfo
        Dim lcListFieldInfo As New List(Of PivotStringCollection)
        ' IsLiteral and not IsInitOnly selects only Const fields; FlattenHierarchy adds constants
        ' inherited from base types.
        For Each fields In type.GetFields(BindingFlags.Public Or BindingFlags.Static Or BindingFlags.FlattenHierarchy)
            If fields.IsLiteral AndAlso (Not fields.IsInitOnly) Then
                fieldslist.Add(fields)
            End If
        Next

        For Each fields In DirectCast(fieldslist.ToArray(GetType(FieldInfo)), FieldInfo())
            ' GetValue(Nothing) reads the constant's value, which becomes Description.
            lcListFieldInfo.Add(New PivotStringCollection() With {.Code = fields.Name, .Description = fields.GetValue(Nothing)})
        Next

        Return lcListFieldInfo

    End Function

End Class
''' <summary>
''' One constant: its field name in Code and its value in Description.
''' </summary>
Friend Class PivotStringCollection
    Public Property Code As String
    Public Property Description As String
End Class
