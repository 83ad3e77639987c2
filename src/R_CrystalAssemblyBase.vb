Imports R_Common

''' <summary>
''' base class to implement R_Crystal Assembly (attribute) feature
''' </summary>
''' <remarks></remarks>
Public MustInherit Class R_CrystalAssemblyBase
    ''' <summary>
    ''' May return Nothing; every logging call below checks it, so a subclass can run without a
    ''' logger.
    ''' </summary>
    Protected MustOverride ReadOnly Property GetLog() As R_LoggerBase

    ''' <summary>
    ''' implement this method if you want to use parameters 
    ''' </summary>
    ''' <param name="pcParameters"></param>
    ''' <remarks></remarks>
    Public MustOverride Sub SetParameters(ParamArray pcParameters() As String)
    ''' <summary>
    ''' Wraps OnRunIt in start and finish debug entries. There is no Try/Finally, so if OnRunIt
    ''' throws, the finish entry is never written.
    ''' </summary>
    Public Sub RunIt()
        If Not Me.GetLog Is Nothing Then
            Me.GetLog.Debug("Start RunIt")
        End If

        Me.OnRunIt()

        If Not Me.GetLog Is Nothing Then
            Me.GetLog.Debug("Finish RunIt")
        End If
    End Sub

    ''' <summary>
    ''' Same pattern as RunIt, around OnSaveAsFile; the path is passed through unchecked.
    ''' </summary>
    Public Sub SaveAsFile(ByVal pcFullFileName As String)
        If Not Me.GetLog Is Nothing Then
            Me.GetLog.Debug("Start SaveAsCrystal")
        End If

        Me.OnSaveAsFile(pcFullFileName)

        If Not Me.GetLog Is Nothing Then
            Me.GetLog.Debug("Finish SaveAsCrystal")
        End If
    End Sub

    ''' <summary>
    ''' Both hooks do nothing by default, so a subclass overrides only what it needs.
    ''' </summary>
    Protected Friend Overridable Sub OnRunIt()
    End Sub

    Protected Friend Overridable Sub OnSaveAsFile(ByVal pcFullFileName As String)
    End Sub
End Class
