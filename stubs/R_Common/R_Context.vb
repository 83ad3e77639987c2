' Replacement for the maker's R_Common library (not the original): process-wide context values, the logger base, the cultures.
Imports System.Globalization

Namespace Global.R_Common

    ''' <summary>Values kept for the whole process (culture, company, user...), set by the library.</summary>
    Public Class R_Context
        Private Shared ReadOnly _Values As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)

        Public Shared Sub _SetInternalContext(ByVal pcKey As String, ByVal poValue As Object)
            SyncLock _Values
                _Values(pcKey) = poValue
            End SyncLock
        End Sub

        ' Nothing for a key never set.
        Public Shared Function _GetInternalContext(ByVal pcKey As String) As Object
            SyncLock _Values
                Dim loValue As Object = Nothing
                _Values.TryGetValue(pcKey, loValue)
                Return loValue
            End SyncLock
        End Function
    End Class

    ''' <summary>Logger used by report assemblies; writes debug lines to the trace listeners.</summary>
    Public Class R_LoggerBase
        Public Overridable Sub Debug(ByVal pcMessage As String)
            Trace.WriteLine(Date.Now.ToString("yyyy-MM-dd HH:mm:ss") & " DEBUG " & pcMessage)
        End Sub
    End Class

    Public Enum eCulture
        English
        Indonesian
        Japanese
    End Enum

    ''' <summary>Maps eCulture to its culture and its id.</summary>
    Public Class R_Culture
        Public Shared Function R_GetCulture(ByVal peCulture As eCulture) As CultureInfo
            Select Case peCulture
                Case eCulture.Indonesian
                    Return New CultureInfo("id-ID")
                Case eCulture.Japanese
                    Return New CultureInfo("ja-JP")
                Case Else
                    Return New CultureInfo("en-US")
            End Select
        End Function

        ' The language code: "en", "id" or "ja".
        Public Shared Function R_GetCultureId(ByVal peCulture As eCulture) As String
            Return R_GetCulture(peCulture).TwoLetterISOLanguageName
        End Function
    End Class

End Namespace
