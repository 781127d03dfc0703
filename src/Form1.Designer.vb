<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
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

    'Windows フォーム デザイナで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
    'Windows フォーム デザイナを使用して変更できます。  
    'コード エディタを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.BackgroundWorker1 = New System.ComponentModel.BackgroundWorker()
        Me.Ver_Text = New System.Windows.Forms.Label()
        Me.MSComm1 = New System.IO.Ports.SerialPort(Me.components)
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.CombSound = New System.Windows.Forms.TabPage()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Label54 = New System.Windows.Forms.Label()
        Me.txtWriteMax = New System.Windows.Forms.TextBox()
        Me.Label52 = New System.Windows.Forms.Label()
        Me.txtWritePer = New System.Windows.Forms.TextBox()
        Me.txtWriteNow = New System.Windows.Forms.TextBox()
        Me.Label177 = New System.Windows.Forms.Label()
        Me.ProgWriteBar = New System.Windows.Forms.ProgressBar()
        Me.Label176 = New System.Windows.Forms.Label()
        Me.cmdWriteSound = New System.Windows.Forms.Button()
        Me.txtSound001 = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.txtSound003 = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.txtSound002 = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label53 = New System.Windows.Forms.Label()
        Me.txtMemoryMax = New System.Windows.Forms.TextBox()
        Me.txtMemoryNow = New System.Windows.Forms.TextBox()
        Me.Label51 = New System.Windows.Forms.Label()
        Me.txtMemoryPer = New System.Windows.Forms.TextBox()
        Me.ProgMemoryBar = New System.Windows.Forms.ProgressBar()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.Timer2 = New System.Windows.Forms.Timer(Me.components)
        Me.SOUND_OpenFileDialog = New System.Windows.Forms.OpenFileDialog()
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.COM_Set = New System.Windows.Forms.ComboBox()
        Me.TabControl1.SuspendLayout()
        Me.CombSound.SuspendLayout()
        Me.MenuStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Ver_Text
        '
        Me.Ver_Text.AutoSize = True
        Me.Ver_Text.BackColor = System.Drawing.SystemColors.Window
        Me.Ver_Text.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.Ver_Text.ForeColor = System.Drawing.SystemColors.WindowText
        Me.Ver_Text.Location = New System.Drawing.Point(472, 8)
        Me.Ver_Text.Name = "Ver_Text"
        Me.Ver_Text.Size = New System.Drawing.Size(61, 12)
        Me.Ver_Text.TabIndex = 27
        Me.Ver_Text.Text = "              "
        Me.Ver_Text.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'TabControl1
        '
        Me.TabControl1.AllowDrop = True
        Me.TabControl1.Controls.Add(Me.CombSound)
        Me.TabControl1.Location = New System.Drawing.Point(8, 24)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(528, 328)
        Me.TabControl1.TabIndex = 100
        Me.TabControl1.TabStop = False
        '
        'CombSound
        '
        Me.CombSound.Controls.Add(Me.Button1)
        Me.CombSound.Controls.Add(Me.Label54)
        Me.CombSound.Controls.Add(Me.txtWriteMax)
        Me.CombSound.Controls.Add(Me.Label52)
        Me.CombSound.Controls.Add(Me.txtWritePer)
        Me.CombSound.Controls.Add(Me.txtWriteNow)
        Me.CombSound.Controls.Add(Me.Label177)
        Me.CombSound.Controls.Add(Me.ProgWriteBar)
        Me.CombSound.Controls.Add(Me.Label176)
        Me.CombSound.Controls.Add(Me.cmdWriteSound)
        Me.CombSound.Controls.Add(Me.txtSound001)
        Me.CombSound.Controls.Add(Me.Label4)
        Me.CombSound.Controls.Add(Me.txtSound003)
        Me.CombSound.Controls.Add(Me.Label5)
        Me.CombSound.Controls.Add(Me.txtSound002)
        Me.CombSound.Controls.Add(Me.Label6)
        Me.CombSound.Controls.Add(Me.Label53)
        Me.CombSound.Controls.Add(Me.txtMemoryMax)
        Me.CombSound.Controls.Add(Me.txtMemoryNow)
        Me.CombSound.Controls.Add(Me.Label51)
        Me.CombSound.Controls.Add(Me.txtMemoryPer)
        Me.CombSound.Controls.Add(Me.ProgMemoryBar)
        Me.CombSound.Location = New System.Drawing.Point(4, 22)
        Me.CombSound.Name = "CombSound"
        Me.CombSound.Size = New System.Drawing.Size(520, 302)
        Me.CombSound.TabIndex = 1
        Me.CombSound.Text = "組み合せ音声"
        Me.CombSound.UseVisualStyleBackColor = True
        '
        'Button1
        '
        Me.Button1.Font = New System.Drawing.Font("MS UI Gothic", 18.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Button1.Location = New System.Drawing.Point(412, 128)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(100, 48)
        Me.Button1.TabIndex = 10000
        Me.Button1.Text = "Reset"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'Label54
        '
        Me.Label54.AutoSize = True
        Me.Label54.Location = New System.Drawing.Point(438, 271)
        Me.Label54.Name = "Label54"
        Me.Label54.Size = New System.Drawing.Size(17, 12)
        Me.Label54.TabIndex = 1015
        Me.Label54.Text = "／"
        '
        'txtWriteMax
        '
        Me.txtWriteMax.Location = New System.Drawing.Point(456, 268)
        Me.txtWriteMax.Name = "txtWriteMax"
        Me.txtWriteMax.Size = New System.Drawing.Size(55, 19)
        Me.txtWriteMax.TabIndex = 1014
        '
        'Label52
        '
        Me.Label52.AutoSize = True
        Me.Label52.Location = New System.Drawing.Point(359, 271)
        Me.Label52.Name = "Label52"
        Me.Label52.Size = New System.Drawing.Size(11, 12)
        Me.Label52.TabIndex = 1013
        Me.Label52.Text = "%"
        '
        'txtWritePer
        '
        Me.txtWritePer.Location = New System.Drawing.Point(328, 268)
        Me.txtWritePer.Name = "txtWritePer"
        Me.txtWritePer.Size = New System.Drawing.Size(25, 19)
        Me.txtWritePer.TabIndex = 1011
        '
        'txtWriteNow
        '
        Me.txtWriteNow.Location = New System.Drawing.Point(377, 268)
        Me.txtWriteNow.Name = "txtWriteNow"
        Me.txtWriteNow.Size = New System.Drawing.Size(55, 19)
        Me.txtWriteNow.TabIndex = 1012
        '
        'Label177
        '
        Me.Label177.AutoSize = True
        Me.Label177.Font = New System.Drawing.Font("MS UI Gothic", 18.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label177.Location = New System.Drawing.Point(16, 232)
        Me.Label177.Name = "Label177"
        Me.Label177.Size = New System.Drawing.Size(139, 24)
        Me.Label177.TabIndex = 1010
        Me.Label177.Text = "Progress Bar"
        '
        'ProgWriteBar
        '
        Me.ProgWriteBar.Location = New System.Drawing.Point(40, 264)
        Me.ProgWriteBar.Name = "ProgWriteBar"
        Me.ProgWriteBar.Size = New System.Drawing.Size(280, 31)
        Me.ProgWriteBar.TabIndex = 1009
        '
        'Label176
        '
        Me.Label176.AutoSize = True
        Me.Label176.Font = New System.Drawing.Font("MS UI Gothic", 18.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label176.Location = New System.Drawing.Point(16, 160)
        Me.Label176.Name = "Label176"
        Me.Label176.Size = New System.Drawing.Size(130, 24)
        Me.Label176.TabIndex = 1008
        Me.Label176.Text = "Memory Bar"
        '
        'cmdWriteSound
        '
        Me.cmdWriteSound.Font = New System.Drawing.Font("MS UI Gothic", 18.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.cmdWriteSound.Location = New System.Drawing.Point(412, 16)
        Me.cmdWriteSound.Name = "cmdWriteSound"
        Me.cmdWriteSound.Size = New System.Drawing.Size(100, 96)
        Me.cmdWriteSound.TabIndex = 1007
        Me.cmdWriteSound.Text = "Write"
        Me.cmdWriteSound.UseVisualStyleBackColor = True
        '
        'txtSound001
        '
        Me.txtSound001.AllowDrop = True
        Me.txtSound001.Font = New System.Drawing.Font("MS UI Gothic", 18.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.txtSound001.Location = New System.Drawing.Point(40, 16)
        Me.txtSound001.Name = "txtSound001"
        Me.txtSound001.Size = New System.Drawing.Size(360, 31)
        Me.txtSound001.TabIndex = 1001
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("MS UI Gothic", 18.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label4.Location = New System.Drawing.Point(8, 20)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(22, 24)
        Me.Label4.TabIndex = 1002
        Me.Label4.Text = "1"
        '
        'txtSound003
        '
        Me.txtSound003.Font = New System.Drawing.Font("MS UI Gothic", 18.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.txtSound003.Location = New System.Drawing.Point(40, 112)
        Me.txtSound003.Name = "txtSound003"
        Me.txtSound003.Size = New System.Drawing.Size(360, 31)
        Me.txtSound003.TabIndex = 1006
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("MS UI Gothic", 18.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label5.Location = New System.Drawing.Point(8, 68)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(22, 24)
        Me.Label5.TabIndex = 1003
        Me.Label5.Text = "2"
        '
        'txtSound002
        '
        Me.txtSound002.Font = New System.Drawing.Font("MS UI Gothic", 18.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.txtSound002.Location = New System.Drawing.Point(40, 64)
        Me.txtSound002.Name = "txtSound002"
        Me.txtSound002.Size = New System.Drawing.Size(360, 31)
        Me.txtSound002.TabIndex = 1005
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("MS UI Gothic", 18.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label6.Location = New System.Drawing.Point(8, 116)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(22, 24)
        Me.Label6.TabIndex = 1004
        Me.Label6.Text = "3"
        '
        'Label53
        '
        Me.Label53.AutoSize = True
        Me.Label53.Location = New System.Drawing.Point(437, 199)
        Me.Label53.Name = "Label53"
        Me.Label53.Size = New System.Drawing.Size(17, 12)
        Me.Label53.TabIndex = 143
        Me.Label53.Text = "／"
        '
        'txtMemoryMax
        '
        Me.txtMemoryMax.Location = New System.Drawing.Point(455, 196)
        Me.txtMemoryMax.Name = "txtMemoryMax"
        Me.txtMemoryMax.Size = New System.Drawing.Size(55, 19)
        Me.txtMemoryMax.TabIndex = 9999
        '
        'txtMemoryNow
        '
        Me.txtMemoryNow.Location = New System.Drawing.Point(376, 196)
        Me.txtMemoryNow.Name = "txtMemoryNow"
        Me.txtMemoryNow.Size = New System.Drawing.Size(55, 19)
        Me.txtMemoryNow.TabIndex = 8888
        '
        'Label51
        '
        Me.Label51.AutoSize = True
        Me.Label51.Location = New System.Drawing.Point(358, 199)
        Me.Label51.Name = "Label51"
        Me.Label51.Size = New System.Drawing.Size(11, 12)
        Me.Label51.TabIndex = 138
        Me.Label51.Text = "%"
        '
        'txtMemoryPer
        '
        Me.txtMemoryPer.Location = New System.Drawing.Point(328, 196)
        Me.txtMemoryPer.Name = "txtMemoryPer"
        Me.txtMemoryPer.Size = New System.Drawing.Size(25, 19)
        Me.txtMemoryPer.TabIndex = 7777
        '
        'ProgMemoryBar
        '
        Me.ProgMemoryBar.Location = New System.Drawing.Point(39, 192)
        Me.ProgMemoryBar.Name = "ProgMemoryBar"
        Me.ProgMemoryBar.Size = New System.Drawing.Size(281, 31)
        Me.ProgMemoryBar.TabIndex = 132
        '
        'SOUND_OpenFileDialog
        '
        Me.SOUND_OpenFileDialog.FileName = "SOUND_OpenFileDialog"
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem1})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(545, 26)
        Me.MenuStrip1.TabIndex = 201
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        Me.ToolStripMenuItem1.Size = New System.Drawing.Size(68, 22)
        Me.ToolStripMenuItem1.Text = "ファイル"
        '
        'COM_Set
        '
        Me.COM_Set.FormattingEnabled = True
        Me.COM_Set.Location = New System.Drawing.Point(472, 22)
        Me.COM_Set.Name = "COM_Set"
        Me.COM_Set.Size = New System.Drawing.Size(64, 20)
        Me.COM_Set.TabIndex = 200
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Window
        Me.ClientSize = New System.Drawing.Size(545, 361)
        Me.Controls.Add(Me.COM_Set)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.Ver_Text)
        Me.Controls.Add(Me.MenuStrip1)
        Me.Name = "Form1"
        Me.Text = "APT-Writer(DK-PN01)"
        Me.TabControl1.ResumeLayout(False)
        Me.CombSound.ResumeLayout(False)
        Me.CombSound.PerformLayout()
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents BackgroundWorker1 As System.ComponentModel.BackgroundWorker
    Friend WithEvents Ver_Text As System.Windows.Forms.Label
    Friend WithEvents MSComm1 As System.IO.Ports.SerialPort
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents Timer2 As System.Windows.Forms.Timer
    Friend WithEvents CombSound As System.Windows.Forms.TabPage
    Friend WithEvents SOUND_OpenFileDialog As System.Windows.Forms.OpenFileDialog
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents ToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents COM_Set As System.Windows.Forms.ComboBox
    Friend WithEvents ProgMemoryBar As System.Windows.Forms.ProgressBar
    Friend WithEvents Label51 As System.Windows.Forms.Label
    Friend WithEvents txtMemoryPer As System.Windows.Forms.TextBox
    Friend WithEvents Label53 As System.Windows.Forms.Label
    Friend WithEvents txtMemoryMax As System.Windows.Forms.TextBox
    Friend WithEvents txtMemoryNow As System.Windows.Forms.TextBox
    Friend WithEvents txtSound001 As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtSound003 As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents txtSound002 As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents cmdWriteSound As System.Windows.Forms.Button
    Friend WithEvents Label177 As System.Windows.Forms.Label
    Friend WithEvents ProgWriteBar As System.Windows.Forms.ProgressBar
    Friend WithEvents Label176 As System.Windows.Forms.Label
    Friend WithEvents Label54 As System.Windows.Forms.Label
    Friend WithEvents txtWriteMax As System.Windows.Forms.TextBox
    Friend WithEvents Label52 As System.Windows.Forms.Label
    Friend WithEvents txtWritePer As System.Windows.Forms.TextBox
    Friend WithEvents txtWriteNow As System.Windows.Forms.TextBox
    Friend WithEvents Button1 As System.Windows.Forms.Button

End Class
