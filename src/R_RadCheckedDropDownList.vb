' A Telerik checked drop-down list that joins a conductor's transaction modes like the other R_
' controls and can return its checked values as one joined string. It holds either a plain or a
' grid conductor, as set through the two source properties. Each mode flag setter needs one of
' them bound first, prefers the plain one, and registers the control through a late-bound Collect
' call when the flag becomes True. ADD and EDIT exclude OTHER, while HASDATA stands apart.
' R_GetValue reads CheckedItems and reports any failure through the owning form.
Imports System.ComponentModel
Imports TallaTec.R_FrontUtility

<ToolboxBitmap(GetType(Telerik.WinControls.UI.RadCheckedDropDownList))>
Public Class R_RadCheckedDropDownList
    Inherits Telerik.WinControls.UI.RadCheckedDropDownList
    Implements R_IFontType, R_IEnableConductor

    ''' <summary>
    ''' Public field; the R_ConductorSource setter stores into it only while _ConductorGrid is
    ''' Nothing.
    ''' </summary>
    Public _Conductor As R_Conductor
    Public _ConductorGrid As R_ConductorGrid

    ''' <summary>
    ''' Each flag changes only when a conductor is bound; otherwise its setter warns and leaves the
    ''' flag as it was.
    ''' </summary>
    Private _ADD As Boolean = False
    Private _EDIT As Boolean = False
    Private _OTHER As Boolean = False
    Private _HASDATA As Boolean = False
    Private _FontType As R_FontTypeEnumeration.eFontType

#Region "Conductor Source"
    <Category("Sollania Conductor Source")>
    Public Property R_ConductorSource As R_Conductor Implements R_IEnableConductor.R_ConductorSource
        Get
            Return _Conductor
        End Get
        Set(value As R_Conductor)
            ' The plain conductor is stored only while no grid conductor is set. Otherwise the
            ' value is dropped, and the warning appears when a plain conductor was given.
            If _ConductorGrid Is Nothing Then
                _Conductor = value
            Else
                If value IsNot Nothing Then
                    MsgBox("Cannot set Conductor Source if Conductor Grid Source is set", MsgBoxStyle.Exclamation, "Warning")
                    Exit Property
                End If
            End If
        End Set
    End Property
    <Category("Sollania Conductor Source")>
    Public Property R_ConductorGridSource As R_ConductorGrid Implements R_IEnableConductor.R_ConductorGridSource
        Get
            Return _ConductorGrid
        End Get
        Set(value As R_ConductorGrid)
            ' A grid conductor is kept only while no plain conductor is set; a non-null value is
            ' then refused with a warning, and Nothing is dropped without one.
            If _Conductor Is Nothing Then
                _ConductorGrid = value
            Else
                If value IsNot Nothing Then
                    MsgBox("Cannot set Conductor Grid Source if Conductor Source is set", MsgBoxStyle.Exclamation, "Warning")
                    Exit Property
                End If
            End If
        End Set
    End Property
#End Region
#Region "Transaction Related Property"

    <Category("Sollania_Enable"), DefaultValue(False)>
    Public Property R_EnableADD As Boolean Implements R_IEnableConductor.R_EnableADD
        Get
            Return _ADD
        End Get
        Set(value As Boolean)
            ' Object lets the Collect calls below bind late to either conductor type.
            Dim lrConductor As Object = Nothing
            ' Order matters: setting a flag before any conductor source shows this warning and
            ' stores nothing.
            If _Conductor Is Nothing And _ConductorGrid Is Nothing Then
                MsgBox("Conductor Cannot Empty", MsgBoxStyle.Exclamation, "Warning")
            Else
                If _Conductor IsNot Nothing Then
                    lrConductor = _Conductor
                Else
                    lrConductor = _ConductorGrid
                End If

                If lrConductor IsNot Nothing Then
                    ' While OTHER is on, both True and False are refused and _ADD is left
                    ' unchanged.
                    If Not Me.R_EnableOTHER Then
                        _ADD = value
                        ' Only True calls CollectADD; turning the flag off makes no call to the
                        ' conductor.
                        If _ADD = True Then
                            lrConductor.CollectADD(Me)
                        End If
                    Else
                        MsgBox("You cannot set EnableADD Value as [TRUE] if you already set EnableOTHER property", MsgBoxStyle.Exclamation, "Warning")
                    End If
                End If
            End If
        End Set
    End Property

    <Category("Sollania_Enable"), DefaultValue(False)>
    Public Property R_EnableEDIT As Boolean Implements R_IEnableConductor.R_EnableEDIT
        Get
            Return _EDIT
        End Get
        Set(value As Boolean)
            Dim lrConductor As Object = Nothing
            If _Conductor Is Nothing And _ConductorGrid Is Nothing Then
                MsgBox("Conductor Cannot Empty", MsgBoxStyle.Exclamation, "Warning")
            Else
                If _Conductor IsNot Nothing Then
                    lrConductor = _Conductor
                Else
                    lrConductor = _ConductorGrid
                End If

                If lrConductor IsNot Nothing Then
                    ' Same gate as ADD: blocked by OTHER, and only True reaches CollectEDIT.
                    If Not Me.R_EnableOTHER Then
                        _EDIT = value
                        If _EDIT = True Then
                            lrConductor.CollectEDIT(Me)
                        End If
                    Else
                        MsgBox("You cannot set EnableEDIT Value as [TRUE] if you already set EnableOTHER property", MsgBoxStyle.Exclamation, "Warning")
                    End If
                End If
            End If
        End Set
    End Property

    <Category("Sollania_Enable"), DefaultValue(False)>
    Public Property R_EnableOTHER As Boolean Implements R_IEnableConductor.R_EnableOTHER
        Get
            Return _OTHER
        End Get
        Set(value As Boolean)
            Dim lrConductor As Object = Nothing
            If _Conductor Is Nothing And _ConductorGrid Is Nothing Then
                MsgBox("Conductor Cannot Empty", MsgBoxStyle.Exclamation, "Warning")
            Else
                If _Conductor IsNot Nothing Then
                    lrConductor = _Conductor
                Else
                    lrConductor = _ConductorGrid
                End If

                If lrConductor IsNot Nothing Then
                    ' Comparing the Boolean R_EnableEDIT with Nothing means comparing with False,
                    ' so OTHER is accepted only when ADD and EDIT are both off; ADD True alone
                    ' already sends it to the warning.
                    If Not Me.R_EnableADD And Me.R_EnableEDIT = Nothing Then
                        _OTHER = value
                        If _OTHER = True Then
                            lrConductor.CollectOTHER(Me)
                        End If
                    Else
                        MsgBox("You cannot set EnableOTHER Value as [TRUE] if you already set EnableADD or EnableEDIT", MsgBoxStyle.Exclamation, "Warning")
                    End If
                End If
            End If
        End Set
    End Property
    <Category("Sollania_Enable"), DefaultValue(False)>
    Public Property R_EnableHASDATA As Boolean Implements R_IEnableConductor.R_EnableHASDATA
        Get
            Return _HASDATA
        End Get
        Set(value As Boolean)
            Dim lrConductor As Object = Nothing
            If _Conductor Is Nothing And _ConductorGrid Is Nothing Then
                MsgBox("Conductor Cannot Empty", MsgBoxStyle.Exclamation, "Warning")
            Else
                If _Conductor IsNot Nothing Then
                    lrConductor = _Conductor
                Else
                    lrConductor = _ConductorGrid
                End If

                If lrConductor IsNot Nothing Then
                    ' HASDATA ignores the other flags and needs only a bound conductor; True
                    ' registers through CollectHASDATA.
                    _HASDATA = value
                    If _HASDATA = True Then
                        lrConductor.CollectHASDATA(Me)
                    End If
                End If
            End If
        End Set
    End Property
#End Region

    ''' <summary>
    ''' DefaultValue(0) marks the enum member with value zero as the default, so the designer does
    ''' not serialize it.
    ''' </summary>
    <Browsable(True)> _
   <DefaultValue(0)> _
   <Category("Sollania Font Type")> _
   Public Property R_FontType() As R_FontTypeEnumeration.eFontType Implements R_IFontType.R_FontType
        Get
            Return _FontType
        End Get
        Set(ByVal value As R_FontTypeEnumeration.eFontType)
            _FontType = value
            ' The field is set before setFont runs, so the helper sees the new font type if it
            ' reads the property.
            R_RadControlExt.setFont(Me, Me)
        End Set
    End Property

    Public Overrides Property ThemeClassName() As String
        Get
            ' Returns the base Telerik type name so the stock RadCheckedDropDownList theme
            ' applies; the setter discards its value.
            Return GetType(Telerik.WinControls.UI.RadCheckedDropDownList).FullName
        End Get
        Set(ByVal value As String)
        End Set
    End Property

    ''' <summary>
    ''' Joins the Value of each checked item in CheckedItems order with pcSeparator between them;
    ''' for example, values 3, 7 and 9 with "," give "3,7,9". With no checked items the result is
    ''' Nothing, not an empty string.
    ''' </summary>
    Public Function R_GetValue(pcSeparator As String) As String
        Dim lcReturnValue As String
        Dim lcValue As String
        ' Gathers any exception from the loop so it can be shown through the form after the Try
        ' block.
        Dim llParam As New R_Common.R_Exception

        lcValue = Nothing

        Try
            If IsNothing(Me.CheckedItems) = False Then
                For i As Integer = 0 To Me.CheckedItems.Count - 1
                    ' IIf evaluates both branches, so Value.ToString() runs on both paths for
                    ' every item, and an item whose Value is Nothing throws into the Catch;
                    ' appending to the initial Nothing yields just the first value.
                    lcValue += IIf(i = 0, Me.CheckedItems(i).Value.ToString(), pcSeparator & Me.CheckedItems(i).Value.ToString())
                Next
            End If

            ' Reached only when the loop finishes, so after an exception the function returns
            ' Nothing.
            lcReturnValue = lcValue
        Catch ex As Exception
            llParam.Add(ex)
        End Try

        If llParam.Haserror = True Then
            ' The owning form must be an R_FormBase for this cast to succeed; the error is
            ' displayed there and the caller still receives Nothing.
            DirectCast(Me.FindForm(), R_FormBase).R_DisplayException(llParam)
        End If

        Return lcReturnValue
    End Function

End Class
