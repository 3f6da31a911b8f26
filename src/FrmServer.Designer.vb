<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmServer
    Inherits System.Windows.Forms.Form

    'Form remplace la méthode Dispose pour nettoyer la liste des composants.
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

    'Requise par le Concepteur Windows Form
    Private components As System.ComponentModel.IContainer

    'REMARQUE : la procédure suivante est requise par le Concepteur Windows Form
    'Elle peut être modifiée à l'aide du Concepteur Windows Form.  
    'Ne la modifiez pas à l'aide de l'éditeur de code.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmServer))
        Me.chkBypassPolling = New System.Windows.Forms.CheckBox()
        Me.lblPort = New System.Windows.Forms.Label()
        Me.listConnections = New System.Windows.Forms.ListBox()
        Me.BackgroundWorker_Listen = New System.ComponentModel.BackgroundWorker()
        Me.TimerLogbook = New System.Windows.Forms.Timer(Me.components)
        Me.TimerConnectionsOUT = New System.Windows.Forms.Timer(Me.components)
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.RbUI = New System.Windows.Forms.RadioButton()
        Me.RbLog = New System.Windows.Forms.RadioButton()
        Me.RbConnections = New System.Windows.Forms.RadioButton()
        Me.lblCountClients = New System.Windows.Forms.Label()
        Me.lblReportTo = New System.Windows.Forms.Label()
        Me.btClose = New System.Windows.Forms.PictureBox()
        Me.chkLog = New System.Windows.Forms.CheckBox()
        Me.TimerConnectionsIN = New System.Windows.Forms.Timer(Me.components)
        Me.lblNewPolling = New System.Windows.Forms.Label()
        Me.listLog = New System.Windows.Forms.ListBox()
        Me.btClear = New System.Windows.Forms.Button()
        Me.GroupBox3.SuspendLayout()
        CType(Me.btClose, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'chkBypassPolling
        '
        Me.chkBypassPolling.AutoSize = True
        Me.chkBypassPolling.Location = New System.Drawing.Point(386, 112)
        Me.chkBypassPolling.Name = "chkBypassPolling"
        Me.chkBypassPolling.Size = New System.Drawing.Size(93, 17)
        Me.chkBypassPolling.TabIndex = 111
        Me.chkBypassPolling.Text = "Bypass polling"
        Me.chkBypassPolling.UseVisualStyleBackColor = True
        '
        'lblPort
        '
        Me.lblPort.AutoSize = True
        Me.lblPort.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.lblPort.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblPort.Location = New System.Drawing.Point(342, 17)
        Me.lblPort.MinimumSize = New System.Drawing.Size(34, 2)
        Me.lblPort.Name = "lblPort"
        Me.lblPort.Size = New System.Drawing.Size(34, 15)
        Me.lblPort.TabIndex = 105
        Me.lblPort.Text = "1234"
        '
        'listConnections
        '
        Me.listConnections.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.listConnections.ForeColor = System.Drawing.Color.Black
        Me.listConnections.FormattingEnabled = True
        Me.listConnections.Location = New System.Drawing.Point(14, 31)
        Me.listConnections.Name = "listConnections"
        Me.listConnections.Size = New System.Drawing.Size(362, 238)
        Me.listConnections.TabIndex = 89
        '
        'BackgroundWorker_Listen
        '
        Me.BackgroundWorker_Listen.WorkerSupportsCancellation = True
        '
        'TimerLogbook
        '
        '
        'TimerConnectionsOUT
        '
        Me.TimerConnectionsOUT.Interval = 200
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.RbUI)
        Me.GroupBox3.Controls.Add(Me.RbLog)
        Me.GroupBox3.Controls.Add(Me.RbConnections)
        Me.GroupBox3.Enabled = False
        Me.GroupBox3.Location = New System.Drawing.Point(386, 157)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(100, 112)
        Me.GroupBox3.TabIndex = 100
        Me.GroupBox3.TabStop = False
        '
        'RbUI
        '
        Me.RbUI.AutoSize = True
        Me.RbUI.Location = New System.Drawing.Point(6, 65)
        Me.RbUI.Name = "RbUI"
        Me.RbUI.Size = New System.Drawing.Size(36, 17)
        Me.RbUI.TabIndex = 63
        Me.RbUI.TabStop = True
        Me.RbUI.Text = "UI"
        Me.RbUI.UseVisualStyleBackColor = True
        '
        'RbLog
        '
        Me.RbLog.AutoSize = True
        Me.RbLog.Location = New System.Drawing.Point(6, 42)
        Me.RbLog.Name = "RbLog"
        Me.RbLog.Size = New System.Drawing.Size(43, 17)
        Me.RbLog.TabIndex = 62
        Me.RbLog.TabStop = True
        Me.RbLog.Text = "Log"
        Me.RbLog.UseVisualStyleBackColor = True
        '
        'RbConnections
        '
        Me.RbConnections.AutoSize = True
        Me.RbConnections.Location = New System.Drawing.Point(6, 19)
        Me.RbConnections.Name = "RbConnections"
        Me.RbConnections.Size = New System.Drawing.Size(84, 17)
        Me.RbConnections.TabIndex = 61
        Me.RbConnections.TabStop = True
        Me.RbConnections.Text = "Connections"
        Me.RbConnections.UseVisualStyleBackColor = True
        '
        'lblCountClients
        '
        Me.lblCountClients.AutoSize = True
        Me.lblCountClients.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblCountClients.Location = New System.Drawing.Point(14, 17)
        Me.lblCountClients.MinimumSize = New System.Drawing.Size(96, 2)
        Me.lblCountClients.Name = "lblCountClients"
        Me.lblCountClients.Size = New System.Drawing.Size(96, 15)
        Me.lblCountClients.TabIndex = 99
        Me.lblCountClients.Text = "0"
        '
        'lblReportTo
        '
        Me.lblReportTo.AutoSize = True
        Me.lblReportTo.Location = New System.Drawing.Point(382, 31)
        Me.lblReportTo.Name = "lblReportTo"
        Me.lblReportTo.Size = New System.Drawing.Size(57, 13)
        Me.lblReportTo.TabIndex = 118
        Me.lblReportTo.Text = "Report to :"
        '
        'btClose
        '
        Me.btClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btClose.BackColor = System.Drawing.Color.Red
        Me.btClose.BackgroundImage = CType(resources.GetObject("btClose.BackgroundImage"), System.Drawing.Image)
        Me.btClose.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.btClose.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.btClose.Location = New System.Drawing.Point(512, 12)
        Me.btClose.Name = "btClose"
        Me.btClose.Size = New System.Drawing.Size(30, 30)
        Me.btClose.TabIndex = 119
        Me.btClose.TabStop = False
        '
        'chkLog
        '
        Me.chkLog.AutoSize = True
        Me.chkLog.Location = New System.Drawing.Point(386, 57)
        Me.chkLog.Name = "chkLog"
        Me.chkLog.Size = New System.Drawing.Size(44, 17)
        Me.chkLog.TabIndex = 120
        Me.chkLog.Text = "Log"
        Me.chkLog.UseVisualStyleBackColor = True
        '
        'TimerConnectionsIN
        '
        Me.TimerConnectionsIN.Interval = 200
        '
        'lblNewPolling
        '
        Me.lblNewPolling.AutoSize = True
        Me.lblNewPolling.Location = New System.Drawing.Point(492, 256)
        Me.lblNewPolling.Name = "lblNewPolling"
        Me.lblNewPolling.Size = New System.Drawing.Size(33, 13)
        Me.lblNewPolling.TabIndex = 121
        Me.lblNewPolling.Text = "NEW"
        Me.lblNewPolling.Visible = False
        '
        'listLog
        '
        Me.listLog.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.listLog.BackColor = System.Drawing.Color.Black
        Me.listLog.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.listLog.ForeColor = System.Drawing.Color.White
        Me.listLog.FormattingEnabled = True
        Me.listLog.ItemHeight = 9
        Me.listLog.Location = New System.Drawing.Point(14, 301)
        Me.listLog.Name = "listLog"
        Me.listLog.Size = New System.Drawing.Size(528, 202)
        Me.listLog.TabIndex = 122
        '
        'btClear
        '
        Me.btClear.Location = New System.Drawing.Point(14, 275)
        Me.btClear.Name = "btClear"
        Me.btClear.Size = New System.Drawing.Size(75, 23)
        Me.btClear.TabIndex = 123
        Me.btClear.Text = "Clear log"
        Me.btClear.UseVisualStyleBackColor = True
        '
        'FrmServer
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(554, 519)
        Me.ControlBox = False
        Me.Controls.Add(Me.btClear)
        Me.Controls.Add(Me.listLog)
        Me.Controls.Add(Me.lblNewPolling)
        Me.Controls.Add(Me.chkLog)
        Me.Controls.Add(Me.btClose)
        Me.Controls.Add(Me.lblReportTo)
        Me.Controls.Add(Me.chkBypassPolling)
        Me.Controls.Add(Me.lblPort)
        Me.Controls.Add(Me.listConnections)
        Me.Controls.Add(Me.GroupBox3)
        Me.Controls.Add(Me.lblCountClients)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmServer"
        Me.Text = "ARCON SERVER"
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        CType(Me.btClose, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents chkBypassPolling As CheckBox
    Friend WithEvents lblPort As Label
    Friend WithEvents listConnections As ListBox
    Friend WithEvents BackgroundWorker_Listen As System.ComponentModel.BackgroundWorker
    Friend WithEvents TimerLogbook As Timer
    Friend WithEvents TimerConnectionsOUT As Timer
    Friend WithEvents GroupBox3 As GroupBox
    Friend WithEvents RbUI As RadioButton
    Friend WithEvents RbLog As RadioButton
    Friend WithEvents RbConnections As RadioButton
    Friend WithEvents lblCountClients As Label
    Friend WithEvents lblReportTo As Label
    Friend WithEvents btClose As PictureBox
    Friend WithEvents chkLog As CheckBox
    Friend WithEvents TimerConnectionsIN As Timer
    Friend WithEvents lblNewPolling As Label
    Friend WithEvents listLog As ListBox
    Friend WithEvents btClear As Button
End Class
