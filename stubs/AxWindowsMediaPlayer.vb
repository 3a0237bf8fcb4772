' Stand-in for the Windows Media Player ActiveX control (AxWMPLib), a renderer that is not rebuilt here.
' It decodes no video: it plays a clip of fixed length, numbers its states as the real control does
' (1 Stopped, 2 Paused, 3 Playing, 8 MediaEnded, 9 Transitioning, which play passes through first),
' raises PlayStateChange when the state changes, and paints the file's name and its state.
Imports System.ComponentModel

Namespace AxWMPLib

    Public Class _WMPOCXEvents_PlayStateChangeEvent
        Public newState As Integer
        Public Sub New(ByVal newState As Integer)
            Me.newState = newState
        End Sub
    End Class

    Public Class AxWindowsMediaPlayer
        Inherits Control
        Implements ISupportInitialize

        Public Const ClipLength As Integer = 3000
        Public Event PlayStateChange(ByVal sender As Object, ByVal e As _WMPOCXEvents_PlayStateChangeEvent)
        Public ReadOnly Ctlcontrols As New WMPControls(Me)
        Public OcxState As AxHost.State
        Public playState As Integer
        Private _URL As String = ""
        Private Position As Integer
        Private StartedAt As Integer
        Private WithEvents ClipTimer As New Timer

        Public Property URL() As String
            Get
                Return _URL
            End Get
            Set(ByVal value As String)
                ' A new file starts from its beginning, as the real control's autoStart does.
                _URL = value
                ClipTimer.Stop()
                playState = 0
                Play()
            End Set
        End Property

        Friend Sub Play()
            If playState = 3 OrElse playState = 9 Then Return
            If playState <> 2 Then Position = 0
            SetState(9)
            ' A pause while it is transitioning holds it there.
            If playState <> 9 Then Return
            StartedAt = Environment.TickCount
            ClipTimer.Interval = Math.Max(1, ClipLength - Position)
            ClipTimer.Start()
            SetState(3)
        End Sub

        Friend Sub Pause()
            If playState = 3 Then
                ClipTimer.Stop()
                Position += Environment.TickCount - StartedAt
            End If
            If playState = 3 OrElse playState = 9 Then SetState(2)
        End Sub

        Private Sub ClipTimer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles ClipTimer.Tick
            ClipTimer.Stop()
            SetState(8)
            SetState(1)
        End Sub

        Private Sub SetState(ByVal State As Integer)
            If State = playState Then Return
            playState = State
            Invalidate()
            RaiseEvent PlayStateChange(Me, New _WMPOCXEvents_PlayStateChangeEvent(State))
        End Sub

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            e.Graphics.Clear(Color.Black)
            Dim States() As String = {"Undefined", "Stopped", "Paused", "Playing", "", "", "", "", "MediaEnded", "Transitioning"}
            e.Graphics.DrawString(Name & vbCrLf & IO.Path.GetFileName(_URL) & vbCrLf & States(playState), Font, Brushes.White, 4, 4)
        End Sub

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then ClipTimer.Dispose()
            MyBase.Dispose(disposing)
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    Public Class WMPControls
        Private ReadOnly Player As AxWindowsMediaPlayer
        Friend Sub New(ByVal Player As AxWindowsMediaPlayer)
            Me.Player = Player
        End Sub
        Public Sub play()
            Player.Play()
        End Sub
        Public Sub pause()
            Player.Pause()
        End Sub
    End Class
End Namespace
