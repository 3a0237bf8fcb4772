<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DtForm
    Inherits System.Windows.Forms.Form

    'Form 重写 Dispose，以清理组件列表。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Windows 窗体设计器所必需的
    Private components As System.ComponentModel.IContainer

    '注意: 以下过程是 Windows 窗体设计器所必需的
    '可以使用 Windows 窗体设计器修改它。  
    '不要使用代码编辑器修改它。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(DtForm))
        Me.Loads = New System.Windows.Forms.PictureBox()
        Me.DongTaiPlayer1 = New AxWMPLib.AxWindowsMediaPlayer()
        Me.DongTaiPlayer2 = New AxWMPLib.AxWindowsMediaPlayer()
        CType(Me.Loads, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DongTaiPlayer1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DongTaiPlayer2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Loads
        '
        Me.Loads.Image = CType(resources.GetObject("Loads.Image"), System.Drawing.Image)
        Me.Loads.Location = New System.Drawing.Point(12, 12)
        Me.Loads.Name = "Loads"
        Me.Loads.Size = New System.Drawing.Size(60, 45)
        Me.Loads.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.Loads.TabIndex = 1
        Me.Loads.TabStop = False
        '
        'DongTaiPlayer1
        '
        Me.DongTaiPlayer1.Enabled = True
        Me.DongTaiPlayer1.Location = New System.Drawing.Point(21, 63)
        Me.DongTaiPlayer1.Name = "DongTaiPlayer1"
        Me.DongTaiPlayer1.OcxState = CType(resources.GetObject("DongTaiPlayer1.OcxState"), System.Windows.Forms.AxHost.State)
        Me.DongTaiPlayer1.Size = New System.Drawing.Size(428, 254)
        Me.DongTaiPlayer1.TabIndex = 10
        '
        'DongTaiPlayer2
        '
        Me.DongTaiPlayer2.Enabled = True
        Me.DongTaiPlayer2.Location = New System.Drawing.Point(455, 63)
        Me.DongTaiPlayer2.Name = "DongTaiPlayer2"
        Me.DongTaiPlayer2.OcxState = CType(resources.GetObject("DongTaiPlayer2.OcxState"), System.Windows.Forms.AxHost.State)
        Me.DongTaiPlayer2.Size = New System.Drawing.Size(428, 254)
        Me.DongTaiPlayer2.TabIndex = 11
        '
        'DtForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(900, 472)
        Me.Controls.Add(Me.DongTaiPlayer1)
        Me.Controls.Add(Me.DongTaiPlayer2)
        Me.Controls.Add(Me.Loads)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "DtForm"
        Me.Text = "DtForm"
        CType(Me.Loads, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DongTaiPlayer1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DongTaiPlayer2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Jc_Timer As System.Windows.Forms.Timer
    Friend WithEvents Loads As System.Windows.Forms.PictureBox
    Friend WithEvents DongTaiPlayer1 As AxWMPLib.AxWindowsMediaPlayer
    Friend WithEvents DongTaiPlayer2 As AxWMPLib.AxWindowsMediaPlayer
End Class
