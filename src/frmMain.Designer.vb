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
        Me.listConnections = New System.Windows.Forms.ListBox()
        Me.lblList = New System.Windows.Forms.Label()
        Me.btUploadData = New System.Windows.Forms.Button()
        Me.listResults = New System.Windows.Forms.ListBox()
        Me.TimerNext = New System.Windows.Forms.Timer(Me.components)
        Me.listFile = New System.Windows.Forms.ListBox()
        Me.lblDone = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'listConnections
        '
        Me.listConnections.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.listConnections.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.listConnections.ForeColor = System.Drawing.Color.Black
        Me.listConnections.FormattingEnabled = True
        Me.listConnections.ItemHeight = 24
        Me.listConnections.Location = New System.Drawing.Point(12, 62)
        Me.listConnections.Name = "listConnections"
        Me.listConnections.Size = New System.Drawing.Size(259, 220)
        Me.listConnections.TabIndex = 90
        '
        'lblList
        '
        Me.lblList.AutoSize = True
        Me.lblList.BackColor = System.Drawing.Color.Transparent
        Me.lblList.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblList.Location = New System.Drawing.Point(12, 20)
        Me.lblList.Name = "lblList"
        Me.lblList.Size = New System.Drawing.Size(208, 25)
        Me.lblList.TabIndex = 119
        Me.lblList.Text = "Connected Arwells"
        '
        'btUploadData
        '
        Me.btUploadData.Location = New System.Drawing.Point(12, 290)
        Me.btUploadData.Name = "btUploadData"
        Me.btUploadData.Size = New System.Drawing.Size(259, 32)
        Me.btUploadData.TabIndex = 120
        Me.btUploadData.Text = "UPLOAD DATA"
        Me.btUploadData.UseVisualStyleBackColor = True
        Me.btUploadData.Visible = False
        '
        'listResults
        '
        Me.listResults.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.listResults.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.listResults.ForeColor = System.Drawing.Color.Black
        Me.listResults.FormattingEnabled = True
        Me.listResults.ItemHeight = 16
        Me.listResults.Location = New System.Drawing.Point(287, 62)
        Me.listResults.Name = "listResults"
        Me.listResults.Size = New System.Drawing.Size(458, 260)
        Me.listResults.TabIndex = 121
        Me.listResults.Visible = False
        '
        'TimerNext
        '
        Me.TimerNext.Enabled = True
        '
        'listFile
        '
        Me.listFile.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.listFile.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.listFile.ForeColor = System.Drawing.Color.Black
        Me.listFile.FormattingEnabled = True
        Me.listFile.ItemHeight = 16
        Me.listFile.Location = New System.Drawing.Point(287, 336)
        Me.listFile.Name = "listFile"
        Me.listFile.Size = New System.Drawing.Size(458, 164)
        Me.listFile.TabIndex = 122
        Me.listFile.Visible = False
        '
        'lblDone
        '
        Me.lblDone.AutoSize = True
        Me.lblDone.BackColor = System.Drawing.Color.Transparent
        Me.lblDone.Font = New System.Drawing.Font("Microsoft Sans Serif", 72.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDone.Location = New System.Drawing.Point(4, 391)
        Me.lblDone.Name = "lblDone"
        Me.lblDone.Size = New System.Drawing.Size(277, 108)
        Me.lblDone.TabIndex = 123
        Me.lblDone.Text = "Done"
        Me.lblDone.Visible = False
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackgroundImage = CType(resources.GetObject("$this.BackgroundImage"), System.Drawing.Image)
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.ClientSize = New System.Drawing.Size(824, 508)
        Me.Controls.Add(Me.lblDone)
        Me.Controls.Add(Me.listFile)
        Me.Controls.Add(Me.listResults)
        Me.Controls.Add(Me.btUploadData)
        Me.Controls.Add(Me.lblList)
        Me.Controls.Add(Me.listConnections)
        Me.DoubleBuffered = True
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmMain"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents listConnections As ListBox
    Friend WithEvents lblList As Label
    Friend WithEvents btUploadData As Button
    Friend WithEvents listResults As ListBox
    Friend WithEvents TimerNext As Timer
    Friend WithEvents listFile As ListBox
    Friend WithEvents lblDone As Label
End Class
