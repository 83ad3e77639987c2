' Stand-in for the WCF services the library's clients call (not the real servers): pivot templates per company, user and program, in memory.
Imports System.ServiceModel
Imports R_Common

Namespace Global.TallaTec.StubServices

    ''' <summary>
    ''' Templates are owned by a user or by "SYSTEM" (saved in INITPIVOT mode, broadcast, read-only otherwise).
    ''' A user sees the SYSTEM templates first, then his own, then the broadcast templates of the others.
    ''' </summary>
    <ServiceBehavior(InstanceContextMode:=InstanceContextMode.Single, ConcurrencyMode:=ConcurrencyMode.Multiple, IncludeExceptionDetailInFaults:=True)>
    Public Class PivotService
        Implements IR_PivotService

        Private Const C_System As String = "SYSTEM"
        Private ReadOnly _Templates As New List(Of R_PivotPar)

        Public Function Svc_R_LoadPivotTemplateList(ByVal poPivotPar As R_PivotPar) As List(Of R_PivotPar) Implements IR_PivotService.Svc_R_LoadPivotTemplateList
            CheckKey(poPivotPar, False)
            Dim lcUser As String = Text(poPivotPar.CUSER_ID)
            SyncLock _Templates
                Return _Templates.Where(Function(x) SameProgram(x, poPivotPar) AndAlso (Same(x.CUSER_ID, C_System) OrElse Same(x.CUSER_ID, lcUser) OrElse x.LTEMPLATE_BROADCAST)) _
                    .OrderBy(Function(x) If(Same(x.CUSER_ID, C_System), 0, If(Same(x.CUSER_ID, lcUser), 1, 2))) _
                    .ThenBy(Function(x) x.CTEMPLATE_ID, StringComparer.OrdinalIgnoreCase) _
                    .Select(Function(x) Copy(x, False)).ToList()
            End SyncLock
        End Function

        ' The template of that owner, else a SYSTEM or broadcast one with that id; a fault when there is none.
        Public Function Svc_R_LoadPivotTemplate(ByVal poPivotPar As R_PivotPar) As R_PivotPar Implements IR_PivotService.Svc_R_LoadPivotTemplate
            CheckKey(poPivotPar, True)
            SyncLock _Templates
                Dim loFound As R_PivotPar = Find(poPivotPar)
                If loFound Is Nothing Then
                    loFound = _Templates.Where(Function(x) SameProgram(x, poPivotPar) AndAlso Same(x.CTEMPLATE_ID, poPivotPar.CTEMPLATE_ID) AndAlso (Same(x.CUSER_ID, C_System) OrElse x.LTEMPLATE_BROADCAST)) _
                        .OrderBy(Function(x) If(Same(x.CUSER_ID, C_System), 0, 1)).FirstOrDefault()
                End If
                If loFound Is Nothing Then Throw Fault("PVT02", "Template " & poPivotPar.CTEMPLATE_ID & " not found")
                Return Copy(loFound, True)
            End SyncLock
        End Function

        ''' <summary>ADD a new template of the user, EDIT the user's own template, INITPIVOT add or replace a SYSTEM template (broadcast).</summary>
        Public Sub Svc_R_SavePivotTemplate(ByVal poPivotPar As R_PivotPar, ByVal pcMode As String) Implements IR_PivotService.Svc_R_SavePivotTemplate
            Dim lcMode As String = Text(pcMode).ToUpperInvariant()
            CheckKey(poPivotPar, lcMode <> "INITPIVOT")
            Dim loPar As R_PivotPar = Copy(poPivotPar, True)
            If lcMode = "INITPIVOT" Then
                loPar.CUSER_ID = C_System
                loPar.LTEMPLATE_BROADCAST = True
                If loPar.CTEMPLATE_ID = "" Then loPar.CTEMPLATE_ID = "DEFAULT"
            ElseIf Same(loPar.CUSER_ID, C_System) Then
                Throw Fault("PVT03", "SYSTEM templates are saved only in INITPIVOT mode")
            End If
            If loPar.OTEMPLATE_DATA Is Nothing Then Throw Fault("PVT01", "The template layout is required")
            If String.IsNullOrEmpty(loPar.CBY) Then loPar.CBY = loPar.CUSER_ID

            SyncLock _Templates
                Dim loOld As R_PivotPar = Find(loPar)
                Select Case lcMode
                    Case "ADD"
                        If loOld IsNot Nothing Then Throw Fault("PVT04", "Template " & loPar.CTEMPLATE_ID & " already exists")
                    Case "EDIT"
                        If loOld Is Nothing Then Throw Fault("PVT02", "Template " & loPar.CTEMPLATE_ID & " not found")
                    Case "INITPIVOT"
                    Case Else
                        Throw Fault("PVT05", "Unknown save mode " & pcMode)
                End Select
                If loOld IsNot Nothing Then _Templates.Remove(loOld)
                _Templates.Add(loPar)
            End SyncLock
        End Sub

        ' Deletes the template of that owner; SYSTEM templates are not deleted.
        Public Sub Svc_R_DeletePivotTemplate(ByVal poPivotPar As R_PivotPar) Implements IR_PivotService.Svc_R_DeletePivotTemplate
            CheckKey(poPivotPar, True)
            If Same(poPivotPar.CUSER_ID, C_System) Then Throw Fault("PVT03", "SYSTEM templates cannot be deleted")
            SyncLock _Templates
                Dim loOld As R_PivotPar = Find(poPivotPar)
                If loOld Is Nothing Then Throw Fault("PVT02", "Template " & poPivotPar.CTEMPLATE_ID & " not found")
                _Templates.Remove(loOld)
            End SyncLock
        End Sub

        Private Function Find(ByVal poKey As R_PivotPar) As R_PivotPar
            Return _Templates.FirstOrDefault(Function(x) SameProgram(x, poKey) AndAlso Same(x.CUSER_ID, poKey.CUSER_ID) AndAlso Same(x.CTEMPLATE_ID, poKey.CTEMPLATE_ID))
        End Function

        Private Shared Sub CheckKey(ByVal poPar As R_PivotPar, ByVal plTemplate As Boolean)
            If poPar Is Nothing Then Throw Fault("PVT01", "A template parameter is required")
            If Text(poPar.CCOMPANY_ID) = "" OrElse Text(poPar.CUSER_ID) = "" OrElse Text(poPar.CPROGRAM_ID) = "" Then
                Throw Fault("PVT01", "Company, user and program are required")
            End If
            If plTemplate AndAlso Text(poPar.CTEMPLATE_ID) = "" Then Throw Fault("PVT01", "The template id is required")
        End Sub

        ' Trimmed copy; the layout only when asked (the list leaves it out).
        Private Shared Function Copy(ByVal poPar As R_PivotPar, ByVal plData As Boolean) As R_PivotPar
            Return New R_PivotPar With {.CCOMPANY_ID = Text(poPar.CCOMPANY_ID), .CUSER_ID = Text(poPar.CUSER_ID), .CPROGRAM_ID = Text(poPar.CPROGRAM_ID),
                .CTEMPLATE_ID = Text(poPar.CTEMPLATE_ID), .LTEMPLATE_BROADCAST = poPar.LTEMPLATE_BROADCAST, .CBY = Text(poPar.CBY),
                .OTEMPLATE_DATA = If(plData, poPar.OTEMPLATE_DATA, Nothing)}
        End Function

        Private Shared Function SameProgram(ByVal poA As R_PivotPar, ByVal poB As R_PivotPar) As Boolean
            Return Same(poA.CCOMPANY_ID, poB.CCOMPANY_ID) AndAlso Same(poA.CPROGRAM_ID, poB.CPROGRAM_ID)
        End Function

        Private Shared Function Same(ByVal pcA As String, ByVal pcB As String) As Boolean
            Return String.Equals(Text(pcA), Text(pcB), StringComparison.OrdinalIgnoreCase)
        End Function

        Private Shared Function Text(ByVal pcValue As String) As String
            Return If(pcValue, "").Trim
        End Function

    End Class

End Namespace
