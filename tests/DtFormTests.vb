<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class DtFormTests
    ''' <summary>
    ''' Pumps Windows Forms messages so the players' timers tick on this thread, and stops when Done
    ''' is true or after 15 seconds. It never fails by itself, so a timeout shows up in the
    ''' assertion that follows.
    ''' </summary>
    Public Shared Sub PumpUntil(ByVal Done As Func(Of Boolean))
        Dim Deadline As Date = Now.AddSeconds(15)
        Do Until Done() OrElse Now > Deadline
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop
    End Sub

    <Fact>
    Public Sub PlayersTakeTurnsAtEachClipEnd()
        Dim Form As New DtForm
        Dim P1 As AxWMPLib.AxWindowsMediaPlayer = Form.Controls("DongTaiPlayer1")
        Dim P2 As AxWMPLib.AxWindowsMediaPlayer = Form.Controls("DongTaiPlayer2")
        Dim Events As New List(Of String)
        ' Recorded after DtForm's own handler has run, so a state it sets in answer comes first.
        AddHandler P1.PlayStateChange, Sub(s, e) Events.Add("1:" & e.newState)
        AddHandler P2.PlayStateChange, Sub(s, e) Events.Add("2:" & e.newState)
        P1.URL = "clip.mp4"
        P2.URL = "clip.mp4"
        Form.Show()
        Assert.Equal({"1:9", "1:3", "2:2", "2:9"}, Events)
        ' In Windows Forms, child index 0 is the front of the z-order, so the playing player is
        ' expected on top and the paused one at the back.
        Assert.Equal(0, Form.Controls.GetChildIndex(P1))

        PumpUntil(Function() Events.Contains("1:1"))
        Assert.Equal({3, 2}, {P2.playState, P1.playState})
        Assert.Equal(0, Form.Controls.GetChildIndex(P2))
        Assert.Equal(Form.Controls.Count - 1, Form.Controls.GetChildIndex(P1))

        PumpUntil(Function() Events.Contains("2:1"))
        Assert.Equal({3, 2}, {P1.playState, P2.playState})
        Assert.Equal(0, Form.Controls.GetChildIndex(P1))
        Assert.Equal(Form.Controls.Count - 1, Form.Controls.GetChildIndex(P2))
        ' Each clip end swaps the players: the waiting one plays, and the finished one is paused
        ' and sent to the back.
        Assert.Equal({"1:9", "1:3", "2:2", "2:9", "2:9", "2:3", "1:8", "1:2", "1:9", "1:1", "1:9", "1:3", "2:8", "2:2", "2:9", "2:1"}, Events)
        Form.Close()
    End Sub
End Class
