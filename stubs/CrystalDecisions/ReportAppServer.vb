' Stand-in for Crystal Reports (not the real product): the CrystalDecisions.ReportAppServer client document, controllers and field formats.
Imports CrystalDecisions.CrystalReports.Engine

Namespace Global.CrystalDecisions.ReportAppServer.ClientDoc

    Public Interface ISCDReportClientDocument
        Property PreferredViewingLocaleID As DataDefModel.CeLocale
        Property LocaleID As DataDefModel.CeLocale
        Property ProductLocaleID As DataDefModel.CeLocale
        ReadOnly Property SubreportController As Controllers.SubreportController
        ReadOnly Property ReportDefController As Controllers.ReportDefController
    End Interface

    ''' <summary>
    ''' The client document of one ReportDocument.
    ''' </summary>
    Public Class ReportClientDocument
        Implements ISCDReportClientDocument

        Friend Sub New(ByVal poReport As ReportDocument)
            _SubreportController = New Controllers.SubreportController(poReport)
        End Sub

        Public Property PreferredViewingLocaleID As DataDefModel.CeLocale Implements ISCDReportClientDocument.PreferredViewingLocaleID
        Public Property LocaleID As DataDefModel.CeLocale Implements ISCDReportClientDocument.LocaleID
        Public Property ProductLocaleID As DataDefModel.CeLocale Implements ISCDReportClientDocument.ProductLocaleID
        Public ReadOnly Property SubreportController As Controllers.SubreportController Implements ISCDReportClientDocument.SubreportController
        Public ReadOnly Property ReportDefController As New Controllers.ReportDefController Implements ISCDReportClientDocument.ReportDefController
    End Class

End Namespace

Namespace Global.CrystalDecisions.ReportAppServer.Controllers

    Public Class SubreportController
        Private ReadOnly _oReport As ReportDocument

        Friend Sub New(ByVal poReport As ReportDocument)
            _oReport = poReport
        End Sub

        ''' <summary>
        ''' The named subreport of the report; an unknown name throws.
        ''' </summary>
        Public Function GetSubreport(ByVal pcName As String) As SubreportClientDocument
            For Each loSubreport As ReportDocument In _oReport.Subreports
                If String.Equals(loSubreport.Name, pcName, StringComparison.OrdinalIgnoreCase) Then
                    Return New SubreportClientDocument(loSubreport.ReportClientDocument.ReportDefController)
                End If
            Next
            Throw New ArgumentException("Subreport not found: " & pcName)
        End Function
    End Class

    Public Class SubreportClientDocument
        Friend Sub New(ByVal poReportDefController As ReportDefController)
            ReportDefController = poReportDefController
        End Sub

        Public ReadOnly Property ReportDefController As ReportDefController
    End Class

    Public Class ReportDefController
        Public ReadOnly Property ReportObjectController As New ReportObjectController
    End Class

    ''' <summary>
    ''' Holds the report's RAS objects.
    ''' </summary>
    Public Class ReportObjectController
        Private ReadOnly _oObjects As New List(Of ReportDefModel.ReportObject)

        Public Sub Add(ByVal poObject As ReportDefModel.ReportObject)
            _oObjects.Add(poObject)
        End Sub

        Public Function GetReportObjectsByKind(ByVal peKind As ReportDefModel.CrReportObjectKindEnum) As ReportDefModel.ReportObjects
            Dim loResult As New ReportDefModel.ReportObjects
            loResult.AddRange(_oObjects.Where(Function(o) o.Kind = peKind))
            Return loResult
        End Function

        ''' <summary>
        ''' Puts poNew in the place of poOld.
        ''' </summary>
        Public Sub Modify(ByVal poOld As ReportDefModel.ReportObject, ByVal poNew As ReportDefModel.ReportObject)
            Dim lnIndex As Integer = _oObjects.IndexOf(poOld)
            If lnIndex < 0 Then Throw New ArgumentException("Report object not found.")
            _oObjects(lnIndex) = poNew
        End Sub
    End Class

End Namespace

Namespace Global.CrystalDecisions.ReportAppServer.ReportDefModel

    Public Enum CrReportObjectKindEnum
        crReportObjectKindField
    End Enum

    Public Enum CrDateTimeOrderEnum
        crDateTimeOrderDateThenTime
        crDateTimeOrderDateOnly
        crDateTimeOrderTimeOnly
    End Enum

    Public Enum CrHourFormatEnum
        crHourFormatNumericHour
        crHourFormatNoLeadingZeroNumericHour
    End Enum

    Public Enum CrMinuteFormatEnum
        crMinuteFormatNumericMinute
        crMinuteFormatNoLeadingZeroNumericMinute
    End Enum

    Public Enum CrSecondFormatEnum
        crSecondFormatNoSecond
    End Enum

    Public Enum CrTimeBaseEnum
        crTimeBase12Hour
        crTimeBase24Hour
    End Enum

    Public Enum CrDateOrderEnum
        crDateOrderYearMonthDay
        crDateOrderDayMonthYear
        crDateOrderMonthDayYear
    End Enum

    Public Class ReportObjects
        Inherits List(Of ReportObject)
    End Class

    Public MustInherit Class ReportObject
        Public MustOverride ReadOnly Property Kind As CrReportObjectKindEnum
    End Class

    Public Interface ISCRFieldObject
        Property FieldValueType As DataDefModel.CrFieldValueTypeEnum
        ReadOnly Property FieldFormat As FieldFormat
    End Interface

    ''' <summary>
    ''' A field on the report with its value type and format.
    ''' </summary>
    Public Class FieldObject
        Inherits ReportObject
        Implements ISCRFieldObject

        Public Overrides ReadOnly Property Kind As CrReportObjectKindEnum
            Get
                Return CrReportObjectKindEnum.crReportObjectKindField
            End Get
        End Property

        Public Property FieldValueType As DataDefModel.CrFieldValueTypeEnum Implements ISCRFieldObject.FieldValueType
        Public ReadOnly Property FieldFormat As New FieldFormat Implements ISCRFieldObject.FieldFormat
    End Class

    Public Interface ISCRFieldFormat
        Sub CopyTo(ByVal poTarget As FieldFormat, ByVal plDeep As Boolean)
    End Interface

    ''' <summary>
    ''' The format parts of a field; each holds what is set.
    ''' </summary>
    Public Class FieldFormat
        Implements ISCRFieldFormat

        Public ReadOnly Property CommonFormat As New CommonFieldFormat
        Public ReadOnly Property DateTimeFormat As New DateTimeFieldFormat
        Public ReadOnly Property DateFormat As New DateFieldFormat
        Public ReadOnly Property TimeFormat As New TimeFieldFormat
        Public ReadOnly Property NumericFormat As New NumericFieldFormat

        ''' <summary>
        ''' The target gets copies of every part.
        ''' </summary>
        Public Sub CopyTo(ByVal poTarget As FieldFormat, ByVal plDeep As Boolean) Implements ISCRFieldFormat.CopyTo
            poTarget._CommonFormat = CType(_CommonFormat.Copy(), CommonFieldFormat)
            poTarget._DateTimeFormat = CType(_DateTimeFormat.Copy(), DateTimeFieldFormat)
            poTarget._DateFormat = CType(_DateFormat.Copy(), DateFieldFormat)
            poTarget._TimeFormat = CType(_TimeFormat.Copy(), TimeFieldFormat)
            poTarget._NumericFormat = CType(_NumericFormat.Copy(), NumericFieldFormat)
        End Sub
    End Class

    Public MustInherit Class FormatPart
        Friend Function Copy() As Object
            Return MemberwiseClone()
        End Function
    End Class

    Public Class CommonFieldFormat
        Inherits FormatPart
        Public Property EnableSystemDefault As Boolean = True
    End Class

    Public Class DateTimeFieldFormat
        Inherits FormatPart
        Public Property DateTimeOrder As CrDateTimeOrderEnum
    End Class

    Public Class DateFieldFormat
        Inherits FormatPart
        Public Property DayFormat As CrystalDecisions.Shared.DayFormat
        Public Property MonthFormat As CrystalDecisions.Shared.MonthFormat
        Public Property YearFormat As CrystalDecisions.Shared.YearFormat
        Public Property DateFirstSeparator As String
        Public Property DateSecondSeparator As String
        Public Property DateOrder As CrDateOrderEnum
    End Class

    Public Class TimeFieldFormat
        Inherits FormatPart
        Public Property HourMinuteSeparator As String
        Public Property MinuteSecondSeparator As String
        Public Property AMString As String
        Public Property PMString As String
        Public Property HourFormat As CrHourFormatEnum
        Public Property MinuteFormat As CrMinuteFormatEnum
        Public Property SecondFormat As CrSecondFormatEnum
        Public Property TimeBase As CrTimeBaseEnum
    End Class

    Public Class NumericFieldFormat
        Inherits FormatPart
        Public Property DecimalSymbol As String
        Public Property NDecimalPlaces As Integer
        Public Property ThousandsSeparator As Boolean
        Public Property ThousandSymbol As String
        Public Property ZeroValueString As String
    End Class

End Namespace

Namespace Global.CrystalDecisions.ReportAppServer.DataDefModel

    Public Enum CrFieldValueTypeEnum
        crFieldValueTypeStringField
        crFieldValueTypeNumberField
        crFieldValueTypeDateField
        crFieldValueTypeTimeField
        crFieldValueTypeDateTimeField
    End Enum

    ''' <summary>
    ''' Locales by their Windows locale ids.
    ''' </summary>
    Public Enum CeLocale
        ceLocaleEnglish = 1033
        ceLocaleJapanese = 1041
        ceLocaleIndonesian = 1057
    End Enum

End Namespace
