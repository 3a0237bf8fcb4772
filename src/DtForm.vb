''' <summary>
''' Plays media back to back by alternating two Windows Media Player controls, with ShownPlayer
''' holding 0 or 1 to mark which one should be in front. When the current player ends, it starts the
''' other and drops behind, and the other player brings itself to the front only once it reports
''' Playing (state 3).
''' </summary>
Public Class DtForm
    Dim ShownPlayer As Integer
    Private Sub DongTaiPlayer1_PlayStateChange(ByVal sender As Object, ByVal e As AxWMPLib._WMPOCXEvents_PlayStateChangeEvent) Handles DongTaiPlayer1.PlayStateChange
        If e.newState = 3 And ShownPlayer = 0 Then
            DongTaiPlayer1.BringToFront()
        ElseIf ShownPlayer <> 0 Then
            DongTaiPlayer1.Ctlcontrols.pause()
        End If

        ' MediaEnded (8): ShownPlayer is switched first, so the other player's Playing event
        ' brings that player to the front.
        If e.newState = 8 Then
            ShownPlayer = 1
            DongTaiPlayer2.Ctlcontrols.play()
            DongTaiPlayer1.SendToBack()

        End If
        ' Stopped (1) restarts playback; if this player is not current, its next event pauses it.
        If e.newState = 1 Then
            DongTaiPlayer1.Ctlcontrols.play()
        End If
    End Sub

    Private Sub DongTaiPlayer2_PlayStateChange(ByVal sender As Object, ByVal e As AxWMPLib._WMPOCXEvents_PlayStateChangeEvent) Handles DongTaiPlayer2.PlayStateChange
        If e.newState = 3 And ShownPlayer = 1 Then
            DongTaiPlayer2.BringToFront()
        ElseIf ShownPlayer <> 1 Then
            DongTaiPlayer2.Ctlcontrols.pause()
        End If
        If e.newState = 8 Then
            ShownPlayer = 0
            DongTaiPlayer1.Ctlcontrols.play()
            DongTaiPlayer2.SendToBack()

        End If
        If e.newState = 1 Then
            DongTaiPlayer2.Ctlcontrols.play()
        End If
    End Sub

    Private Sub DtForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub
End Class
