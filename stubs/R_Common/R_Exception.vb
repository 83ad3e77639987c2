' Replacement for the maker's R_Common library (not the original): the error list R_Exception, R_Error, R_ErrorDetail and the WCF fault detail R_ServiceExceptions.
Imports System.Runtime.Serialization
Imports System.ServiceModel

Namespace Global.R_Common

    ''' <summary>One detail line of an error.</summary>
    <DataContract([Namespace]:="http://schemas.datacontract.org/2004/07/R_Common")>
    Public Class R_ErrorDetail
        Public Sub New()
        End Sub

        Public Sub New(ByVal pcErrNo As String, ByVal pcErrDescp As String)
            ErrNo = pcErrNo
            ErrDescp = pcErrDescp
        End Sub

        <DataMember()> Public Property ErrNo As String
        <DataMember()> Public Property ErrDescp As String
    End Class

    ''' <summary>One error: number, text and its detail lines.</summary>
    <DataContract([Namespace]:="http://schemas.datacontract.org/2004/07/R_Common")>
    Public Class R_Error
        Private _ErrorDetails As List(Of R_ErrorDetail)

        Public Sub New()
        End Sub

        Public Sub New(ByVal pcErrNo As String, ByVal pcErrDescp As String)
            ErrNo = pcErrNo
            ErrDescp = pcErrDescp
        End Sub

        <DataMember()> Public Property ErrNo As String
        <DataMember()> Public Property ErrDescp As String

        ' Created on first use, also after deserialisation (which runs no constructor).
        <DataMember()> Public Property ErrorDetails As List(Of R_ErrorDetail)
            Get
                If _ErrorDetails Is Nothing Then _ErrorDetails = New List(Of R_ErrorDetail)
                Return _ErrorDetails
            End Get
            Set(value As List(Of R_ErrorDetail))
                _ErrorDetails = value
            End Set
        End Property
    End Class

    ''' <summary>Detail of a WCF fault: the errors the service collected.</summary>
    <DataContract([Namespace]:="http://schemas.datacontract.org/2004/07/R_Common")>
    Public Class R_ServiceExceptions
        Private _Exceptions As List(Of R_Error)

        <DataMember()> Public Property Exceptions As List(Of R_Error)
            Get
                If _Exceptions Is Nothing Then _Exceptions = New List(Of R_Error)
                Return _Exceptions
            End Get
            Set(value As List(Of R_Error))
                _Exceptions = value
            End Set
        End Property
    End Class

    ''' <summary>An exception that collects errors and is thrown once, when it holds any.</summary>
    Public Class R_Exception
        Inherits Exception

        Private ReadOnly _ErrorList As New List(Of R_Error)

        Public Sub New()
        End Sub

        Public ReadOnly Property ErrorList As List(Of R_Error)
            Get
                Return _ErrorList
            End Get
        End Property

        Public Function GetErrorList() As List(Of R_Error)
            Return _ErrorList
        End Function

        Public ReadOnly Property Haserror As Boolean
            Get
                Return _ErrorList.Count > 0
            End Get
        End Property

        ' The texts of all errors, one per line.
        Public Overrides ReadOnly Property Message As String
            Get
                If _ErrorList.Count = 0 Then Return MyBase.Message
                Return String.Join(Environment.NewLine, _ErrorList.Select(Function(x) x.ErrDescp))
            End Get
        End Property

        Public Sub Add(ByVal poError As R_Error)
            _ErrorList.Add(poError)
        End Sub

        Public Sub Add(ByVal pcErrNo As String, ByVal pcErrDescp As String)
            _ErrorList.Add(New R_Error(pcErrNo, pcErrDescp))
        End Sub

        ''' <summary>Another R_Exception (or a service fault) gives its errors; any other exception becomes one error.</summary>
        Public Sub Add(ByVal poException As Exception)
            If poException Is Nothing Then Exit Sub
            If TypeOf poException Is R_Exception Then
                _ErrorList.AddRange(DirectCast(poException, R_Exception).ErrorList)
            ElseIf TypeOf poException Is FaultException(Of R_ServiceExceptions) Then
                _ErrorList.AddRange(DirectCast(poException, FaultException(Of R_ServiceExceptions)).Detail.Exceptions)
            Else
                _ErrorList.Add(New R_Error("", poException.Message))
            End If
        End Sub

        Public Sub ThrowExceptionIfErrors()
            If Haserror Then Throw Me
        End Sub
    End Class

End Namespace
