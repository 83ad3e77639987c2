''' <summary>
''' Shows a player-choice dialog: players are sorted by sequence and shown on up to four checkboxes,
''' each labelled with name, status and rate code. Every tick change recounts the boxes and enables
''' OK only while the count lies between _nMinSelect and _nMaxSelect. OK counts again and shows the
''' matching message if a bound fails. Otherwise it returns DialogResult OK with _oSelectedPlayers
''' filled. The caller sets the players, bounds, caption and messages before showing the form.
''' </summary>
Public Class R_GolfChooseSlotTarget

    Friend _cCaption As String
    Friend _nMinSelect As Int32
    Friend _cMsgMinValidation As String
    Friend _nMaxSelect As Int32
    Friend _cMsgMaxValidation As String

    Friend _oPlayers As List(Of InnerPlayer)
    ''' <summary>
    ''' Rebuilt by every _CountSelected call, so after OK it holds exactly the players ticked at
    ''' that moment.
    ''' </summary>
    Friend _oSelectedPlayers As New List(Of InnerPlayer)
    ''' <summary>
    ''' Sorted copy of _oPlayers whose position i-1 belongs to chkBox i; _CountSelected relies on
    ''' this pairing.
    ''' </summary>
    Private _oSeqPlay As List(Of InnerPlayer)

    Friend Class InnerPlayer
        Friend Property PlayerName As String

        Friend Property PlayerSequence As Int32
        ''' <summary>
        ''' 0 = Normal : 1 = Reserved , 2 = Check In, 3 = Checkout
        ''' </summary>
        Friend Property PlayerStatus As R_GolfSlot.ePlayerStatus
        Friend Property RateCode As String

    End Class
    
    Private Sub R_GolfChooseSlotTarget_Shown(sender As Object, e As System.EventArgs) Handles Me.Shown
        Dim lcPlayerStatus As String = ""
        ' Sorting puts the lowest sequence on chkBox1; for sequences 3 and 1, chkBox1 gets
        ' sequence 1. A fifth or later player has no matching Case below and gets no checkbox.
        _oSeqPlay = _oPlayers.OrderBy(Function(x) x.PlayerSequence).ToList()
        Dim lnIndex As Int32 = 1
       
        For Each loPlayer As InnerPlayer In _oSeqPlay
            Select Case loPlayer.PlayerStatus
                Case R_GolfSlot.ePlayerStatus.None
                    lcPlayerStatus = ""
                Case R_GolfSlot.ePlayerStatus.Checkin
                    lcPlayerStatus = "Check In"
                Case R_GolfSlot.ePlayerStatus.Checkout
                    lcPlayerStatus = "Check Out"
                Case R_GolfSlot.ePlayerStatus.Reserve
                    lcPlayerStatus = "Reserved"

            End Select
            ' The status text is replaced by the full label, for example "Ann (Player Status
            ' :Reserved, Rate Code :A1)".
            lcPlayerStatus = loPlayer.PlayerName + " (Player Status :" + lcPlayerStatus + ", Rate Code :" + loPlayer.RateCode.Trim + ")"
          
            Select Case lnIndex
                Case 1
                    chkBox1.Text = lcPlayerStatus
                    chkBox1.Visible = True
                Case 2
                    chkBox2.Text = lcPlayerStatus
                    chkBox2.Visible = True
                Case 3
                    chkBox3.Text = lcPlayerStatus
                    chkBox3.Visible = True
                Case 4
                    chkBox4.Text = lcPlayerStatus
                    chkBox4.Visible = True
            End Select
            lnIndex += 1
        Next

        lblChooseCaption.Text = _cCaption
        ' At start nothing is ticked, so OK is enabled only when a minimum of zero or less is
        ' already met.
        If _nMinSelect <= 0 Then
            btnOk.Enabled = True
        Else
            btnOk.Enabled = False
        End If


    End Sub

    Private Function _CountSelected() As Int32
        Dim lnCounter As Int32 = 0
        ' Cleared first so players ticked on an earlier count but since unticked do not stay in
        ' the list.
        _oSelectedPlayers.Clear()
        For lnIndex As Int32 = 1 To 4
            Dim lcChoose As CheckBox

            Select Case lnIndex
                Case 1
                    lcChoose = chkBox1
                Case 2
                    lcChoose = chkBox2
                Case 3
                    lcChoose = chkBox3

                Case 4

                    lcChoose = chkBox4
            End Select

            If lcChoose.Checked Then
                ' PlayerSequence is the ticked player's own sequence (its place in the flight),
                ' and PlayerName is the whole checkbox text including status and rate code.
                _oSelectedPlayers.Add(New InnerPlayer() With {
                                      .PlayerSequence = _oSeqPlay(lnIndex - 1).PlayerSequence,
                                      .PlayerName = lcChoose.Text.Trim
                                      })
                lnCounter += 1
            End If

        Next
        Return lnCounter

    End Function

    ''' <summary>
    ''' Shared by all four boxes; for min 1 and max 2, ticking a third box disables OK again.
    ''' </summary>
    Private Sub chkBox1_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles chkBox1.CheckedChanged, chkBox2.CheckedChanged, chkBox3.CheckedChanged, chkBox4.CheckedChanged
        Dim lnChecked As Int32

        lnChecked = _CountSelected()

        If lnChecked >= _nMinSelect AndAlso lnChecked <= _nMaxSelect Then
            btnOk.Enabled = True
        Else
            btnOk.Enabled = False
        End If

    End Sub

    Private Sub btnOk_Click(sender As System.Object, e As System.EventArgs) Handles btnOk.Click
        Dim lnChecked As Int32
        ' Counting again here also rebuilds _oSelectedPlayers from the current ticks before the
        ' dialog closes.
        lnChecked = _CountSelected()

        If lnChecked < _nMinSelect Then
            MsgBox(_cMsgMinValidation)
            Exit Sub
        End If

        If lnChecked > _nMaxSelect Then
            MsgBox(_cMsgMaxValidation)
            Exit Sub
        End If

        ' Setting DialogResult closes a modally shown form and passes OK back to the caller.
        Me.DialogResult = Windows.Forms.DialogResult.OK

    End Sub

    Private Sub btnCancel_Click(sender As System.Object, e As System.EventArgs) Handles btnCancel.Click

        ' Cancel leaves _oSelectedPlayers as the last count left it.
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub
End Class
