<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class RecControl
    Inherits System.Windows.Forms.UserControl

#Region "Vom Komponenten-Designer generierter Code"

    'UserControl overrides dispose to clean up the component list.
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

    Private components As System.ComponentModel.IContainer

    ''' <summary> 
    ''' Bind required methods for Designer support - 
    ''' do not change the contents of this method
    ''' with the Code Editor. 
    ''' </summary> 
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.barTime = New System.Windows.Forms.TrackBar
        Me.lblCurTotalTime = New System.Windows.Forms.Label
        Me.lblStatus = New System.Windows.Forms.Label
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.btnCancel = New System.Windows.Forms.Button
        Me.btnReady = New System.Windows.Forms.Button
        Me.btnLater = New System.Windows.Forms.Button
        Me.btnFirst = New System.Windows.Forms.Button
        Me.btnLast = New System.Windows.Forms.Button
        Me.btnPlay = New System.Windows.Forms.Button
        Me.btnStop = New System.Windows.Forms.Button
        Me.btnRecord = New System.Windows.Forms.Button
        Me.barLevel = New WelroNex.MireVia.Ui.VolumeProgress
        Me.UiFlashFrame1 = New WelroNex.MireVia.Ui.uiFlashFrame
        CType(Me.barTime, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'barTime
        '
        Me.barTime.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.barTime.Location = New System.Drawing.Point(3, 36)
        Me.barTime.Name = "barTime"
        Me.barTime.Size = New System.Drawing.Size(249, 45)
        Me.barTime.TabIndex = 4
        Me.barTime.TickStyle = System.Windows.Forms.TickStyle.None
        '
        'lblCurTotalTime
        '
        Me.lblCurTotalTime.ForeColor = System.Drawing.Color.Gainsboro
        Me.lblCurTotalTime.Location = New System.Drawing.Point(4, 61)
        Me.lblCurTotalTime.Name = "lblCurTotalTime"
        Me.lblCurTotalTime.Size = New System.Drawing.Size(96, 15)
        Me.lblCurTotalTime.TabIndex = 6
        Me.lblCurTotalTime.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblStatus
        '
        Me.lblStatus.AutoSize = True
        Me.lblStatus.ForeColor = System.Drawing.Color.Silver
        Me.lblStatus.Location = New System.Drawing.Point(163, 14)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Size = New System.Drawing.Size(0, 13)
        Me.lblStatus.TabIndex = 12
        '
        'btnCancel
        '
        Me.btnCancel.BackColor = System.Drawing.Color.Black
        Me.btnCancel.BackgroundImage = My.Resources.Resources.close_purple_48
        Me.btnCancel.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnCancel.Location = New System.Drawing.Point(69, 88)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(25, 25)
        Me.btnCancel.TabIndex = 13
        Me.ToolTip1.SetToolTip(Me.btnCancel, "Abbruch: alle bisherigen Änderungen am Diktat werden verworfen")
        Me.btnCancel.UseVisualStyleBackColor = False
        '
        'btnReady
        '
        Me.btnReady.BackColor = System.Drawing.Color.Black
        Me.btnReady.BackgroundImage = My.Resources.Resources.ok_purple_48
        Me.btnReady.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.btnReady.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnReady.Location = New System.Drawing.Point(7, 88)
        Me.btnReady.Name = "btnReady"
        Me.btnReady.Size = New System.Drawing.Size(25, 25)
        Me.btnReady.TabIndex = 10
        Me.ToolTip1.SetToolTip(Me.btnReady, "Fertig: Diktat wird als Fertig an den Server geschickt.")
        Me.btnReady.UseVisualStyleBackColor = False
        '
        'btnLater
        '
        Me.btnLater.BackColor = System.Drawing.Color.Black
        Me.btnLater.BackgroundImage = My.Resources.Resources._3points_purple_48
        Me.btnLater.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.btnLater.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnLater.Location = New System.Drawing.Point(38, 88)
        Me.btnLater.Name = "btnLater"
        Me.btnLater.Size = New System.Drawing.Size(25, 25)
        Me.btnLater.TabIndex = 7
        Me.ToolTip1.SetToolTip(Me.btnLater, "Später weiter. Das Diktat wird gespeichert, muß aber noch abgeschlossen werden.")
        Me.btnLater.UseVisualStyleBackColor = False
        '
        'btnFirst
        '
        Me.btnFirst.BackColor = System.Drawing.Color.Black
        Me.btnFirst.BackgroundImage = My.Resources.Resources.back_purple_48
        Me.btnFirst.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.btnFirst.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnFirst.Location = New System.Drawing.Point(7, 3)
        Me.btnFirst.Name = "btnFirst"
        Me.btnFirst.Size = New System.Drawing.Size(25, 25)
        Me.btnFirst.TabIndex = 9
        Me.btnFirst.UseVisualStyleBackColor = False
        '
        'btnLast
        '
        Me.btnLast.BackColor = System.Drawing.Color.Black
        Me.btnLast.BackgroundImage = My.Resources.Resources.next_purple_48
        Me.btnLast.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.btnLast.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnLast.Location = New System.Drawing.Point(131, 3)
        Me.btnLast.Name = "btnLast"
        Me.btnLast.Size = New System.Drawing.Size(25, 25)
        Me.btnLast.TabIndex = 8
        Me.btnLast.UseVisualStyleBackColor = False
        '
        'btnPlay
        '
        Me.btnPlay.BackColor = System.Drawing.Color.Black
        Me.btnPlay.BackgroundImage = My.Resources.Resources.play_purple_48
        Me.btnPlay.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.btnPlay.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnPlay.Location = New System.Drawing.Point(100, 3)
        Me.btnPlay.Name = "btnPlay"
        Me.btnPlay.Size = New System.Drawing.Size(25, 25)
        Me.btnPlay.TabIndex = 2
        Me.btnPlay.UseVisualStyleBackColor = False
        '
        'btnStop
        '
        Me.btnStop.BackColor = System.Drawing.Color.Black
        Me.btnStop.BackgroundImage = My.Resources.Resources.stop_purple_48
        Me.btnStop.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.btnStop.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Red
        Me.btnStop.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnStop.Location = New System.Drawing.Point(69, 3)
        Me.btnStop.Name = "btnStop"
        Me.btnStop.Size = New System.Drawing.Size(25, 25)
        Me.btnStop.TabIndex = 1
        Me.btnStop.UseVisualStyleBackColor = False
        '
        'btnRecord
        '
        Me.btnRecord.BackColor = System.Drawing.Color.Black
        Me.btnRecord.BackgroundImage = My.Resources.Resources.record_purple_48
        Me.btnRecord.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.btnRecord.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnRecord.Location = New System.Drawing.Point(38, 3)
        Me.btnRecord.Name = "btnRecord"
        Me.btnRecord.Size = New System.Drawing.Size(25, 25)
        Me.btnRecord.TabIndex = 0
        Me.btnRecord.UseVisualStyleBackColor = False
        '
        'barLevel
        '
        Me.barLevel.AllowDrop = True
        Me.barLevel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.barLevel.BorderColor = System.Drawing.Color.Black
        Me.barLevel.BorderShow = False
        Me.barLevel.ColorLowActive = System.Drawing.Color.Empty
        Me.barLevel.ColorLowInactive = System.Drawing.Color.Empty
        Me.barLevel.ColorMiddleActive = System.Drawing.Color.Empty
        Me.barLevel.ColorMiddleInactive = System.Drawing.Color.Empty
        Me.barLevel.LevelHigh = 80
        Me.barLevel.LevelLow = 70
        Me.barLevel.Location = New System.Drawing.Point(100, 61)
        Me.barLevel.Margin = New System.Windows.Forms.Padding(4)
        Me.barLevel.MaxValue = 100
        Me.barLevel.MinValue = 0
        Me.barLevel.Name = "barLevel"
        Me.barLevel.Size = New System.Drawing.Size(152, 15)
        Me.barLevel.TabIndex = 11
        Me.barLevel.Value = 0
        '
        'UiFlashFrame1
        '
        Me.UiFlashFrame1.Color = System.Drawing.Color.Red
        Me.UiFlashFrame1.Control = Me
        Me.UiFlashFrame1.FlashEnabled = False
        Me.UiFlashFrame1.FlashIntervall = 1000
        Me.UiFlashFrame1.FlashLong = 500
        Me.UiFlashFrame1.InsideConotrol = True
        Me.UiFlashFrame1.Width = 2
        '
        'RecControl
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackColor = System.Drawing.Color.Black
        Me.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.lblStatus)
        Me.Controls.Add(Me.barLevel)
        Me.Controls.Add(Me.btnReady)
        Me.Controls.Add(Me.btnFirst)
        Me.Controls.Add(Me.btnLast)
        Me.Controls.Add(Me.btnLater)
        Me.Controls.Add(Me.lblCurTotalTime)
        Me.Controls.Add(Me.barTime)
        Me.Controls.Add(Me.btnPlay)
        Me.Controls.Add(Me.btnStop)
        Me.Controls.Add(Me.btnRecord)
        Me.MinimumSize = New System.Drawing.Size(174, 123)
        Me.Name = "RecControl"
        Me.Size = New System.Drawing.Size(260, 121)
        CType(Me.barTime, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnRecord As System.Windows.Forms.Button
    Friend WithEvents btnStop As System.Windows.Forms.Button
    Friend WithEvents btnPlay As System.Windows.Forms.Button
    Friend WithEvents barTime As System.Windows.Forms.TrackBar
    Friend WithEvents lblCurTotalTime As System.Windows.Forms.Label
    Friend WithEvents btnLater As System.Windows.Forms.Button
    Friend WithEvents btnLast As System.Windows.Forms.Button
    Friend WithEvents btnFirst As System.Windows.Forms.Button
    Friend WithEvents btnReady As System.Windows.Forms.Button
    Friend WithEvents UiFlashFrame1 As uiFlashFrame
    Friend WithEvents barLevel As WelroNex.MireVia.Ui.VolumeProgress
    Friend WithEvents lblStatus As System.Windows.Forms.Label
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip

#End Region


End Class
