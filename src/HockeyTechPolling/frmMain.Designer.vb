<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.gbxSettings = New System.Windows.Forms.GroupBox()
        Me.btnSave = New System.Windows.Forms.Button()
        Me.lblTeamID = New System.Windows.Forms.Label()
        Me.txtTeamID = New System.Windows.Forms.TextBox()
        Me.lblLeague = New System.Windows.Forms.Label()
        Me.txtLeague = New System.Windows.Forms.TextBox()
        Me.lblAPIKey = New System.Windows.Forms.Label()
        Me.txtAPIKey = New System.Windows.Forms.TextBox()
        Me.gbxLog = New System.Windows.Forms.GroupBox()
        Me.btnStopStart = New System.Windows.Forms.Button()
        Me.btnOpenDirectory = New System.Windows.Forms.Button()
        Me.btnClearLog = New System.Windows.Forms.Button()
        Me.lstLog = New System.Windows.Forms.ListBox()
        Me.tmrPoll = New System.Windows.Forms.Timer(Me.components)
        Me.niHockeyTech = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.gbxSettings.SuspendLayout
        Me.gbxLog.SuspendLayout
        Me.SuspendLayout
        '
        'gbxSettings
        '
        Me.gbxSettings.Controls.Add(Me.btnSave)
        Me.gbxSettings.Controls.Add(Me.lblTeamID)
        Me.gbxSettings.Controls.Add(Me.txtTeamID)
        Me.gbxSettings.Controls.Add(Me.lblLeague)
        Me.gbxSettings.Controls.Add(Me.txtLeague)
        Me.gbxSettings.Controls.Add(Me.lblAPIKey)
        Me.gbxSettings.Controls.Add(Me.txtAPIKey)
        Me.gbxSettings.Location = New System.Drawing.Point(2, 1)
        Me.gbxSettings.Name = "gbxSettings"
        Me.gbxSettings.Size = New System.Drawing.Size(193, 164)
        Me.gbxSettings.TabIndex = 0
        Me.gbxSettings.TabStop = false
        Me.gbxSettings.Text = "Settings"
        '
        'btnSave
        '
        Me.btnSave.Location = New System.Drawing.Point(59, 135)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(75, 23)
        Me.btnSave.TabIndex = 6
        Me.btnSave.Text = "Save"
        Me.btnSave.UseVisualStyleBackColor = true
        '
        'lblTeamID
        '
        Me.lblTeamID.AutoSize = true
        Me.lblTeamID.Location = New System.Drawing.Point(91, 94)
        Me.lblTeamID.Name = "lblTeamID"
        Me.lblTeamID.Size = New System.Drawing.Size(94, 13)
        Me.lblTeamID.TabIndex = 5
        Me.lblTeamID.Text = "Team ID (Number)"
        '
        'txtTeamID
        '
        Me.txtTeamID.Location = New System.Drawing.Point(88, 71)
        Me.txtTeamID.Name = "txtTeamID"
        Me.txtTeamID.Size = New System.Drawing.Size(80, 20)
        Me.txtTeamID.TabIndex = 4
        '
        'lblLeague
        '
        Me.lblLeague.AutoSize = true
        Me.lblLeague.Location = New System.Drawing.Point(9, 94)
        Me.lblLeague.Name = "lblLeague"
        Me.lblLeague.Size = New System.Drawing.Size(43, 13)
        Me.lblLeague.TabIndex = 3
        Me.lblLeague.Text = "League"
        '
        'txtLeague
        '
        Me.txtLeague.Location = New System.Drawing.Point(6, 71)
        Me.txtLeague.Name = "txtLeague"
        Me.txtLeague.Size = New System.Drawing.Size(80, 20)
        Me.txtLeague.TabIndex = 2
        '
        'lblAPIKey
        '
        Me.lblAPIKey.AutoSize = true
        Me.lblAPIKey.Location = New System.Drawing.Point(9, 42)
        Me.lblAPIKey.Name = "lblAPIKey"
        Me.lblAPIKey.Size = New System.Drawing.Size(45, 13)
        Me.lblAPIKey.TabIndex = 1
        Me.lblAPIKey.Text = "API Key"
        '
        'txtAPIKey
        '
        Me.txtAPIKey.Location = New System.Drawing.Point(6, 19)
        Me.txtAPIKey.Name = "txtAPIKey"
        Me.txtAPIKey.Size = New System.Drawing.Size(162, 20)
        Me.txtAPIKey.TabIndex = 0
        '
        'gbxLog
        '
        Me.gbxLog.Controls.Add(Me.btnStopStart)
        Me.gbxLog.Controls.Add(Me.btnOpenDirectory)
        Me.gbxLog.Controls.Add(Me.btnClearLog)
        Me.gbxLog.Controls.Add(Me.lstLog)
        Me.gbxLog.Location = New System.Drawing.Point(201, 1)
        Me.gbxLog.Name = "gbxLog"
        Me.gbxLog.Size = New System.Drawing.Size(533, 164)
        Me.gbxLog.TabIndex = 1
        Me.gbxLog.TabStop = false
        '
        'btnStopStart
        '
        Me.btnStopStart.Location = New System.Drawing.Point(6, 135)
        Me.btnStopStart.Name = "btnStopStart"
        Me.btnStopStart.Size = New System.Drawing.Size(109, 23)
        Me.btnStopStart.TabIndex = 4
        Me.btnStopStart.Text = "Stop - Start"
        Me.btnStopStart.UseVisualStyleBackColor = true
        '
        'btnOpenDirectory
        '
        Me.btnOpenDirectory.Location = New System.Drawing.Point(418, 135)
        Me.btnOpenDirectory.Name = "btnOpenDirectory"
        Me.btnOpenDirectory.Size = New System.Drawing.Size(109, 23)
        Me.btnOpenDirectory.TabIndex = 3
        Me.btnOpenDirectory.Text = "Open Output Dir"
        Me.btnOpenDirectory.UseVisualStyleBackColor = true
        '
        'btnClearLog
        '
        Me.btnClearLog.Location = New System.Drawing.Point(212, 135)
        Me.btnClearLog.Name = "btnClearLog"
        Me.btnClearLog.Size = New System.Drawing.Size(109, 23)
        Me.btnClearLog.TabIndex = 2
        Me.btnClearLog.Text = "Clear Log"
        Me.btnClearLog.UseVisualStyleBackColor = true
        '
        'lstLog
        '
        Me.lstLog.FormattingEnabled = true
        Me.lstLog.HorizontalScrollbar = true
        Me.lstLog.Location = New System.Drawing.Point(6, 12)
        Me.lstLog.Name = "lstLog"
        Me.lstLog.Size = New System.Drawing.Size(521, 121)
        Me.lstLog.TabIndex = 0
        '
        'tmrPoll
        '
        Me.tmrPoll.Interval = 10000
        '
        'niHockeyTech
        '
        Me.niHockeyTech.Text = "NotifyIcon1"
        Me.niHockeyTech.Visible = true
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6!, 13!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(746, 173)
        Me.Controls.Add(Me.gbxLog)
        Me.Controls.Add(Me.gbxSettings)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"),System.Drawing.Icon)
        Me.MaximizeBox = false
        Me.Name = "frmMain"
        Me.Text = "HockeyTech Polling"
        Me.gbxSettings.ResumeLayout(false)
        Me.gbxSettings.PerformLayout
        Me.gbxLog.ResumeLayout(false)
        Me.ResumeLayout(false)

End Sub

    Friend WithEvents gbxSettings As System.Windows.Forms.GroupBox
    Friend WithEvents btnSave As System.Windows.Forms.Button
    Friend WithEvents lblTeamID As System.Windows.Forms.Label
    Friend WithEvents txtTeamID As System.Windows.Forms.TextBox
    Friend WithEvents lblLeague As System.Windows.Forms.Label
    Friend WithEvents txtLeague As System.Windows.Forms.TextBox
    Friend WithEvents lblAPIKey As System.Windows.Forms.Label
    Friend WithEvents txtAPIKey As System.Windows.Forms.TextBox
    Friend WithEvents gbxLog As System.Windows.Forms.GroupBox
    Friend WithEvents lstLog As System.Windows.Forms.ListBox
    Friend WithEvents btnClearLog As System.Windows.Forms.Button
    Friend WithEvents btnOpenDirectory As System.Windows.Forms.Button
    Friend WithEvents tmrPoll As System.Windows.Forms.Timer
    Friend WithEvents btnStopStart As System.Windows.Forms.Button
    Friend WithEvents niHockeyTech As System.Windows.Forms.NotifyIcon

End Class
