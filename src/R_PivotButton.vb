' Provides a button that, when clicked, collects pivot parameters and a typed list of data from
' its host through events, converts the list to a DataTable, and shows it maximized in a modal
' pivot form. The click runs in a set order: the R_Prepare veto, then R_GetParameter, then
' R_GetData, then table building, then the form. Column captions come from a resource assembly
' derived from the host form's namespace, and fall back to property names. Errors from every stage
' are collected and shown on the host form, which must derive from R_FormBase.
Option Compare Text
Imports R_Common
Public Class R_PivotButton
    Inherits R_RadButton
#Region "Public Property"
    ''' <summary>
    ''' When True, the pivot form opens even if the data list has zero items, showing only the
    ''' columns.
    ''' </summary>
    Dim _lShowReportWithNoData As Boolean = True
    <System.ComponentModel.Browsable(True), _
    System.ComponentModel.DefaultValue(True), _
    System.ComponentModel.Bindable(False), _
    System.ComponentModel.Description("Set this to True if you want to see the report even when data count is 0"), _
    System.ComponentModel.Category("Sollania PivotGrid")> _
    Public Property R_ShowPivotWithNoData As Boolean
        Get
            Return _lShowReportWithNoData
        End Get
        Set(value As Boolean)
            _lShowReportWithNoData = value
        End Set
    End Property

    ''' <summary>
    ''' Empty or whitespace means the shared EFC006 error text is shown instead.
    ''' </summary>
    Dim _cNodataMessage As String = ""
    <System.ComponentModel.Browsable(True), _
System.ComponentModel.DefaultValue(""), _
System.ComponentModel.Bindable(False), _
System.ComponentModel.Description("This message will appear if R_ShowReportWithNoData = false and report data count = 0"), _
System.ComponentModel.Category("Sollania PivotGrid")> _
    Public Property R_NoDataMessage As String
        Get
            Return _cNodataMessage
        End Get
        Set(value As String)
            _cNodataMessage = value
        End Set
    End Property
    Dim _ProgramId As String = ""

#End Region

    Sub New()
        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
    End Sub
#Region "Event"
    ''' <summary>
    ''' Handlers may set plCancel or add to poErrorList; either one stops the click before any data
    ''' is requested.
    ''' </summary>
    Public Delegate Sub R_PrepareEventHandler(ByRef plCancel As Boolean, poErrorList As R_Exception)
    Public Event R_Prepare As R_PrepareEventHandler
    ''' <summary>
    ''' ByRef, so a handler must assign the parameter object; it starts as Nothing.
    ''' </summary>
    Public Delegate Sub R_GetParameterEventHandler(ByRef poParameter As R_PivotFormPar)
    Public Event R_GetParameter As R_GetParameterEventHandler
    ''' <summary>
    ''' The data must expose Count, be enumerable and be a generic type whose first type argument is
    ''' the row type, such as a List(Of T).
    ''' </summary>
    Public Delegate Sub R_GetDataEventHandler(ByRef poData As Object)
    Public Event R_GetData As R_GetDataEventHandler
    ''' <summary>
    ''' Raised only after the modal pivot form has closed and been disposed.
    ''' </summary>
    Public Delegate Sub R_After_Open_FormEventHandler()
    Public Event R_After_Open_Form As R_After_Open_FormEventHandler
#End Region

#Region "Main Method"
    ' This display the form in OpenDetail
    Private Sub R_PivotButton_Click(sender As Object, e As EventArgs) Handles Me.Click
        Dim loEx As R_Exception = New R_Exception
        Dim loPivot As R_PivotFormPar = Nothing
        Dim loData As Object = Nothing
        Dim loDt As DataTable = New DataTable
        Dim loPivotForm As R_PivotForm
        Try

            ' _Prepare shows its own errors, so this only leaves the Try, and nothing is shown
            ' twice.
            If Not _Prepare() Then
                Exit Try
            End If

            _GetDataAndParameterForPivot(loPivot, loData)
            ' Count is late-bound on the object returned by the handler.
            If loData.Count > 0 OrElse _lShowReportWithNoData Then
                loDt = R_Createtable(loData)

                loPivotForm = New R_PivotForm

                If Not loPivotForm Is Nothing Then
                    loPivotForm.Owner = Me.FindForm()
                    loPivotForm.StartPosition = FormStartPosition.CenterScreen
                    loPivotForm.fSetDataToPivot(loDt)
                    loPivotForm.R_OwnerForm = Me.FindForm()
                    ' Hands the parameter from R_GetParameter to the form in pivot mode, with this
                    ' button as the calling control.
                    CType(loPivotForm, R_IFormBase)._InitFromMaster(loPivot, R_eFormModel.Pivot, Me, Nothing)
                    loPivotForm.WindowState = FormWindowState.Maximized
                    ' Blocks until the user closes the pivot form, so Dispose and the after-open
                    ' event run only after that.
                    loPivotForm.ShowDialog()
                    loPivotForm.Dispose()

                    RaiseEvent R_After_Open_Form()
                End If

            Else
                ' Both throws are caught below and reach the user through the same display path as
                ' other errors.
                If Not String.IsNullOrWhiteSpace(_cNodataMessage) Then
                    Throw New Exception(_cNodataMessage)
                Else
                    Throw New Exception(R_ExternalException.R_GetClassError("EFC006", "", "", "").ErrDescp)
                End If

            End If

        Catch ex As Exception
            loEx.Add(ex)
        End Try

        If loEx.Haserror Then
            DirectCast(Me.FindForm(), R_FormBase).R_DisplayException(loEx)
        End If

    End Sub

    ''' <summary>
    ''' Parameter is requested before data, so data handlers can rely on the parameter handlers
    ''' having run first.
    ''' </summary>
    Private Sub _GetDataAndParameterForPivot(ByRef poParameter As R_PivotFormPar, ByRef poData As Object)

        RaiseEvent R_GetParameter(poParameter)
        RaiseEvent R_GetData(poData)

    End Sub

#End Region

#Region "Create Table"

    ''' <summary>
    ''' Maps each property name of the list's element type to a localized caption. For example, a
    ''' form in namespace Sales gives assembly SalesResources and base name
    ''' SalesResources.SalesResources_msgrsc.
    ''' </summary>
    Private Function GetMapping(poData As Object) As Dictionary(Of String, String)

        Dim loParam As Dictionary(Of String, String) = New Dictionary(Of String, String)
        Dim loType As Type = poData.GetType()
        ' The first generic argument is taken as the row type, so List(Of Customer) yields
        ' Customer's properties.
        Dim loGenType As Type = loType.GetGenericArguments()(0)
        Dim loProp As ComponentModel.PropertyDescriptorCollection = System.ComponentModel.TypeDescriptor.GetProperties(loGenType)

        Dim loEx As R_Exception = New R_Exception
        Try
            ' The host form's type namespace selects the resource assembly, so this button only
            ' works on a form inside a namespace.
            Dim lcAssemblyName As String = Me.FindForm.GetType().Namespace.Trim + "Resources"
            Dim loAsmType As Type = System.Type.GetType(lcAssemblyName & ".Resources_Dummy_Class, " & lcAssemblyName)
            Dim lcValue As String
            Dim lcResourceName As String
            ' The dummy class only locates the assembly; if it cannot be loaded, the EFC013 error
            ' is raised.
            If loAsmType Is Nothing Then
                Throw New Exception(R_ExternalException.R_GetClassError("EFC013", "", "", "").ErrDescp)
            End If
            lcResourceName = lcAssemblyName + "_msgrsc"
            Dim loCinfo As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentUICulture
            Dim loResManager As New Resources.ResourceManager(lcAssemblyName + "." + lcResourceName, loAsmType.Assembly)
            loResManager.IgnoreCase = True
            ' Option Compare Text makes this name check case-insensitive. Duplicate property names
            ' would make Add throw.
            For Each prop As System.ComponentModel.PropertyDescriptor In loProp
                If Not prop.Name = "ExtensionData" Then
                    lcValue = loResManager.GetString(prop.Name.Trim(), loCinfo)
                    ' A missing or empty resource string falls back to the raw property name.
                    If String.IsNullOrEmpty(lcValue) Then
                        lcValue = prop.Name
                    End If

                    loParam.Add(prop.Name.Trim(), lcValue)
                End If

            Next
        Catch ex As Exception
            loEx.Add(ex)
        End Try
        loEx.ThrowExceptionIfErrors()
        Return loParam

    End Function

    ''' <summary>
    ''' Builds a DataTable with one column per property, named by its caption, and one row per item.
    ''' </summary>
    Private Function R_Createtable(poData As Object) As DataTable

        Dim loType As Type = poData.GetType()
        Dim loGenType As Type = loType.GetGenericArguments()(0)

        Dim dt As DataTable = New DataTable(loGenType.Name)
        Dim loProp As ComponentModel.PropertyDescriptorCollection = System.ComponentModel.TypeDescriptor.GetProperties(loGenType)

        Dim loParam As Dictionary(Of String, String) = GetMapping(poData)

        Dim lcText As String

        ' With zero items, only the columns are created, so the table has no rows.
        If poData.Count = 0 Then

            Dim loDr As DataRow = dt.NewRow()

            For Each prop As System.ComponentModel.PropertyDescriptor In loProp
                lcText = ""
                If Not prop.Name = "ExtensionData" Then

                    If Not loParam Is Nothing Then
                        ' Matching ignores case and surrounding spaces; the first match wins.
                        lcText = loParam.Where(Function(x) x.Key.Trim().Equals(prop.Name.Trim, StringComparison.InvariantCultureIgnoreCase)).Select(Function(x) x.Value).FirstOrDefault
                    End If

                    If String.IsNullOrEmpty(lcText) Then
                        lcText = prop.Name
                    End If

                    ' If two properties map to the same caption, they share one column, and the
                    ' later property's value overwrites the earlier one in each row.
                    If dt.Columns(lcText) Is Nothing Then
                        ' DataColumn cannot hold Nullable(Of T), so the underlying type is used,
                        ' such as Integer for Integer?.
                        dt.Columns.Add(lcText, If(IsNullableType(prop.PropertyType), Nullable.GetUnderlyingType(prop.PropertyType), prop.PropertyType))
                    End If

                    loDr(lcText) = DBNull.Value
                End If
            Next

        Else

            For Each obj In poData

                Dim dr As DataRow
                dr = dt.NewRow()

                For Each prop As System.ComponentModel.PropertyDescriptor In loProp
                    lcText = ""

                    If Not prop.Name = "ExtensionData" Then
                        If Not loParam Is Nothing Then
                            lcText = loParam.Where(Function(x) x.Key.Trim().Equals(prop.Name.Trim, StringComparison.InvariantCultureIgnoreCase)).Select(Function(x) x.Value).FirstOrDefault
                        End If

                        If String.IsNullOrEmpty(lcText) Then
                            lcText = prop.Name
                        End If

                        If dt.Columns(lcText) Is Nothing Then
                            dt.Columns.Add(lcText, If(IsNullableType(prop.PropertyType), Nullable.GetUnderlyingType(prop.PropertyType), prop.PropertyType))
                        End If

                        ' A Nothing value is stored as DBNull, which a DataRow needs for a missing
                        ' value.
                        If prop.GetValue(obj) Is Nothing Then
                            dr(lcText) = DBNull.Value
                        Else
                            ' The boxed nullable value is converted to the column's underlying
                            ' type before it is assigned.
                            If IsNullableType(prop.PropertyType) Then
                                dr(lcText) = Convert.ChangeType(prop.GetValue(obj), Nullable.GetUnderlyingType(prop.PropertyType))
                            Else
                                dr(lcText) = prop.GetValue(obj)
                            End If
                        End If

                    End If

                Next

                dt.Rows.Add(dr)
            Next

        End If

        ' Marks the rows as unchanged so the table holds no pending additions.
        If dt.Rows.Count > 0 Then
            dt.AcceptChanges()
        End If

        Return dt
    End Function


    ''' <summary>
    ''' True only for closed Nullable(Of T) types, such as Date?, and not for reference types.
    ''' </summary>
    Private Function IsNullableType(ByVal myType As Type) As Boolean
        Return (myType.IsGenericType AndAlso myType.GetGenericTypeDefinition() Is GetType(Nullable(Of )))
    End Function


    ''' <summary>
    ''' Returns False when a handler cancels, reports an error or throws, and shows those errors
    ''' itself before returning.
    ''' </summary>
    Private Function _Prepare() As Boolean
        Dim llRtn As Boolean = True
        Dim loEx As R_Exception = New R_Exception
        Dim llCancel As Boolean

        llCancel = False
        Try

            RaiseEvent R_Prepare(llCancel, loEx)

            ' The error list is checked too, so adding an error without setting cancel still stops
            ' the click.
            If llCancel OrElse loEx.ErrorList.Count > 0 Then
                llRtn = False
            End If

        Catch ex As Exception
            llRtn = False
            loEx.Add(ex)
        End Try

        ' The cast requires the containing form to be an R_FormBase.
        If loEx.Haserror Then
            DirectCast(Me.FindForm(), R_FormBase).R_DisplayException(loEx)
        End If

        Return llRtn
    End Function

#End Region

End Class
