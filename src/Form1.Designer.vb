Partial Class Form1
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form1))
        Me.txtPath = New System.Windows.Forms.TextBox()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.DataGridView1 = New System.Windows.Forms.DataGridView()
        Me.txtmapinterval = New System.Windows.Forms.TextBox()
        Me.gap1 = New System.Windows.Forms.Label()
        Me.gap2 = New System.Windows.Forms.Label()
        Me.txtOutput = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.chkDead = New System.Windows.Forms.CheckBox()
        Me.lblDead = New System.Windows.Forms.Label()
        Me.btnHelp = New System.Windows.Forms.Button()
        Me.lbllegacy = New System.Windows.Forms.Label()
        Me.chkLegacy = New System.Windows.Forms.CheckBox()
        Me.cmbFunction = New System.Windows.Forms.ComboBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.txtLog = New System.Windows.Forms.TextBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.chkControlCode = New System.Windows.Forms.CheckBox()
        Me.txtMaxLen = New System.Windows.Forms.TextBox()
        Me.lblFonts = New System.Windows.Forms.Label()
        Me.cmbfonts = New System.Windows.Forms.ComboBox()
        Me.lblTruncate = New System.Windows.Forms.Label()
        Me.cmbTruncate = New System.Windows.Forms.ComboBox()
        Me.chklog = New System.Windows.Forms.CheckBox()
        Me.chkTopPercent = New System.Windows.Forms.CheckBox()
        Me.myTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.chkSmartJustify = New System.Windows.Forms.CheckBox()
        Me.cmbPatchMap = New System.Windows.Forms.ComboBox()
        Me.chkVerbose = New System.Windows.Forms.CheckBox()
        Me.chkNewLine = New System.Windows.Forms.CheckBox()
        Me.chksingleline = New System.Windows.Forms.CheckBox()
        Me.lblPatchMap = New System.Windows.Forms.Label()
        Me.btnSettings = New System.Windows.Forms.Button()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'txtPath
        '
        Me.txtPath.Location = New System.Drawing.Point(52, 27)
        Me.txtPath.Name = "txtPath"
        Me.txtPath.Size = New System.Drawing.Size(509, 20)
        Me.txtPath.TabIndex = 0
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(578, 27)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(174, 23)
        Me.Button1.TabIndex = 1
        Me.Button1.Text = "Get UnQuill / UnPaws Output"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'DataGridView1
        '
        Me.DataGridView1.AllowUserToAddRows = False
        Me.DataGridView1.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.DataGridView1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataGridView1.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnKeystroke
        Me.DataGridView1.Location = New System.Drawing.Point(52, 251)
        Me.DataGridView1.Name = "DataGridView1"
        Me.DataGridView1.ReadOnly = True
        Me.DataGridView1.RowHeadersVisible = False
        Me.DataGridView1.Size = New System.Drawing.Size(700, 127)
        Me.DataGridView1.TabIndex = 23
        '
        'txtmapinterval
        '
        Me.txtmapinterval.Location = New System.Drawing.Point(256, 156)
        Me.txtmapinterval.Name = "txtmapinterval"
        Me.txtmapinterval.Size = New System.Drawing.Size(100, 20)
        Me.txtmapinterval.TabIndex = 24
        '
        'gap1
        '
        Me.gap1.AutoSize = True
        Me.gap1.Location = New System.Drawing.Point(428, 156)
        Me.gap1.Name = "gap1"
        Me.gap1.Size = New System.Drawing.Size(102, 13)
        Me.gap1.TabIndex = 25
        Me.gap1.Text = "Gap between rooms"
        '
        'gap2
        '
        Me.gap2.AutoSize = True
        Me.gap2.Location = New System.Drawing.Point(429, 172)
        Me.gap2.Name = "gap2"
        Me.gap2.Size = New System.Drawing.Size(101, 13)
        Me.gap2.TabIndex = 27
        Me.gap2.Text = "(150 recommended)"
        '
        'txtOutput
        '
        Me.txtOutput.Location = New System.Drawing.Point(52, 68)
        Me.txtOutput.Name = "txtOutput"
        Me.txtOutput.Size = New System.Drawing.Size(354, 20)
        Me.txtOutput.TabIndex = 28
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(413, 71)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(308, 13)
        Me.Label3.TabIndex = 29
        Me.Label3.Text = "Output path (if left blank will save to same directory as input file,)"
        '
        'chkDead
        '
        Me.chkDead.AutoSize = True
        Me.chkDead.Location = New System.Drawing.Point(502, 158)
        Me.chkDead.Name = "chkDead"
        Me.chkDead.Size = New System.Drawing.Size(153, 17)
        Me.chkDead.TabIndex = 30
        Me.chkDead.Text = "Do not map dead locations"
        Me.chkDead.UseVisualStyleBackColor = True
        '
        'lblDead
        '
        Me.lblDead.AutoSize = True
        Me.lblDead.Location = New System.Drawing.Point(521, 174)
        Me.lblDead.Name = "lblDead"
        Me.lblDead.Size = New System.Drawing.Size(237, 13)
        Me.lblDead.TabIndex = 31
        Me.lblDead.Text = "(rooms with no description AND no connections.)"
        '
        'btnHelp
        '
        Me.btnHelp.Location = New System.Drawing.Point(52, 487)
        Me.btnHelp.Name = "btnHelp"
        Me.btnHelp.Size = New System.Drawing.Size(27, 30)
        Me.btnHelp.TabIndex = 32
        Me.btnHelp.Text = "?"
        Me.btnHelp.UseVisualStyleBackColor = True
        '
        'lbllegacy
        '
        Me.lbllegacy.AutoSize = True
        Me.lbllegacy.Location = New System.Drawing.Point(70, 166)
        Me.lbllegacy.Name = "lbllegacy"
        Me.lbllegacy.Size = New System.Drawing.Size(146, 13)
        Me.lbllegacy.TabIndex = 35
        Me.lbllegacy.Text = "(if final map isn't to your liking)"
        '
        'chkLegacy
        '
        Me.chkLegacy.AutoSize = True
        Me.chkLegacy.Location = New System.Drawing.Point(52, 153)
        Me.chkLegacy.Name = "chkLegacy"
        Me.chkLegacy.Size = New System.Drawing.Size(122, 17)
        Me.chkLegacy.TabIndex = 34
        Me.chkLegacy.Text = "Use legacy mapping"
        Me.myTip.SetToolTip(Me.chkLegacy, "Select to use an earlier version of the mapping" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "algorithm. Whilst this will usually give worse" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "results, experiment and choose whichever version" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "gives you the least con" &
        "fusing map!")
        Me.chkLegacy.UseVisualStyleBackColor = True
        '
        'cmbFunction
        '
        Me.cmbFunction.BackColor = System.Drawing.SystemColors.ActiveCaption
        Me.cmbFunction.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbFunction.FormattingEnabled = True
        Me.cmbFunction.Items.AddRange(New Object() {"Create Map File", "Convert to PAW", "Convert to Adventuron"})
        Me.cmbFunction.Location = New System.Drawing.Point(52, 109)
        Me.cmbFunction.Name = "cmbFunction"
        Me.cmbFunction.Size = New System.Drawing.Size(150, 21)
        Me.cmbFunction.TabIndex = 36
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(202, 114)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(123, 13)
        Me.Label7.TabIndex = 37
        Me.Label7.Text = "Select PawMac function"
        '
        'txtLog
        '
        Me.txtLog.Location = New System.Drawing.Point(52, 384)
        Me.txtLog.Multiline = True
        Me.txtLog.Name = "txtLog"
        Me.txtLog.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtLog.Size = New System.Drawing.Size(700, 97)
        Me.txtLog.TabIndex = 38
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.Location = New System.Drawing.Point(52, 8)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(638, 14)
        Me.Label8.TabIndex = 39
        Me.Label8.Text = "Ensure that the UnQuill source file is created using the -TZ -V options. Or drag " &
    "and drop the .SNA file onto the form."
        '
        'chkControlCode
        '
        Me.chkControlCode.AutoSize = True
        Me.chkControlCode.Location = New System.Drawing.Point(52, 150)
        Me.chkControlCode.Name = "chkControlCode"
        Me.chkControlCode.Size = New System.Drawing.Size(122, 17)
        Me.chkControlCode.TabIndex = 40
        Me.chkControlCode.Text = "Use legacy mapping"
        Me.myTip.SetToolTip(Me.chkControlCode, "Removes all Spectrum-specific control codes such" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "as UDG's, ink / paper / bright codes. Useful if you" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "intend to ultimately exp" &
        "ort the output to a non" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Spectrum version of PAW.")
        Me.chkControlCode.UseVisualStyleBackColor = True
        '
        'txtMaxLen
        '
        Me.txtMaxLen.Location = New System.Drawing.Point(321, 165)
        Me.txtMaxLen.Name = "txtMaxLen"
        Me.txtMaxLen.Size = New System.Drawing.Size(100, 20)
        Me.txtMaxLen.TabIndex = 41
        '
        'lblFonts
        '
        Me.lblFonts.AutoSize = True
        Me.lblFonts.Location = New System.Drawing.Point(179, 215)
        Me.lblFonts.Name = "lblFonts"
        Me.lblFonts.Size = New System.Drawing.Size(125, 13)
        Me.lblFonts.TabIndex = 43
        Me.lblFonts.Text = "Export Fonts (if available)"
        '
        'cmbfonts
        '
        Me.cmbfonts.BackColor = System.Drawing.SystemColors.ActiveCaption
        Me.cmbfonts.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbfonts.FormattingEnabled = True
        Me.cmbfonts.Items.AddRange(New Object() {"Both", "Both (Reverse)", "First", "Second", "None"})
        Me.cmbfonts.Location = New System.Drawing.Point(52, 212)
        Me.cmbfonts.Name = "cmbfonts"
        Me.cmbfonts.Size = New System.Drawing.Size(121, 21)
        Me.cmbfonts.TabIndex = 42
        Me.myTip.SetToolTip(Me.cmbfonts, resources.GetString("cmbfonts.ToolTip"))
        '
        'lblTruncate
        '
        Me.lblTruncate.AutoSize = True
        Me.lblTruncate.Location = New System.Drawing.Point(429, 215)
        Me.lblTruncate.Name = "lblTruncate"
        Me.lblTruncate.Size = New System.Drawing.Size(118, 13)
        Me.lblTruncate.TabIndex = 45
        Me.lblTruncate.Text = "If necessary, truncate..."
        '
        'cmbTruncate
        '
        Me.cmbTruncate.BackColor = System.Drawing.SystemColors.ActiveCaption
        Me.cmbTruncate.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbTruncate.FormattingEnabled = True
        Me.cmbTruncate.Items.AddRange(New Object() {"Locations", "Messages", "Both"})
        Me.cmbTruncate.Location = New System.Drawing.Point(321, 212)
        Me.cmbTruncate.Name = "cmbTruncate"
        Me.cmbTruncate.Size = New System.Drawing.Size(100, 21)
        Me.cmbTruncate.TabIndex = 44
        Me.myTip.SetToolTip(Me.cmbTruncate, resources.GetString("cmbTruncate.ToolTip"))
        '
        'chklog
        '
        Me.chklog.AutoSize = True
        Me.chklog.Location = New System.Drawing.Point(614, 113)
        Me.chklog.Name = "chklog"
        Me.chklog.Size = New System.Drawing.Size(138, 17)
        Me.chklog.TabIndex = 46
        Me.chklog.Text = "Create log file of activity"
        Me.myTip.SetToolTip(Me.chklog, resources.GetString("chklog.ToolTip"))
        Me.chklog.UseVisualStyleBackColor = True
        '
        'chkTopPercent
        '
        Me.chkTopPercent.AutoSize = True
        Me.chkTopPercent.Location = New System.Drawing.Point(321, 133)
        Me.chkTopPercent.Name = "chkTopPercent"
        Me.chkTopPercent.Size = New System.Drawing.Size(158, 17)
        Me.chkTopPercent.TabIndex = 47
        Me.chkTopPercent.Text = "Truncate longest X percent:"
        Me.myTip.SetToolTip(Me.chkTopPercent, resources.GetString("chkTopPercent.ToolTip"))
        Me.chkTopPercent.UseVisualStyleBackColor = True
        '
        'myTip
        '
        Me.myTip.AutoPopDelay = 30000
        Me.myTip.InitialDelay = 500
        Me.myTip.ReshowDelay = 100
        '
        'chkSmartJustify
        '
        Me.chkSmartJustify.AutoSize = True
        Me.chkSmartJustify.Location = New System.Drawing.Point(51, 188)
        Me.chkSmartJustify.Name = "chkSmartJustify"
        Me.chkSmartJustify.Size = New System.Drawing.Size(99, 17)
        Me.chkSmartJustify.TabIndex = 48
        Me.chkSmartJustify.Text = "Use smart wrap"
        Me.myTip.SetToolTip(Me.chkSmartJustify, resources.GetString("chkSmartJustify.ToolTip"))
        Me.chkSmartJustify.UseVisualStyleBackColor = True
        '
        'cmbPatchMap
        '
        Me.cmbPatchMap.BackColor = System.Drawing.SystemColors.ActiveCaption
        Me.cmbPatchMap.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbPatchMap.FormattingEnabled = True
        Me.cmbPatchMap.Items.AddRange(New Object() {"LET 28 8 = CHARSET 1", "LET 28 7 = CHARSET 1"})
        Me.cmbPatchMap.Location = New System.Drawing.Point(562, 212)
        Me.cmbPatchMap.Name = "cmbPatchMap"
        Me.cmbPatchMap.Size = New System.Drawing.Size(142, 21)
        Me.cmbPatchMap.TabIndex = 49
        Me.myTip.SetToolTip(Me.cmbPatchMap, resources.GetString("cmbPatchMap.ToolTip"))
        '
        'chkVerbose
        '
        Me.chkVerbose.AutoSize = True
        Me.chkVerbose.Location = New System.Drawing.Point(493, 113)
        Me.chkVerbose.Name = "chkVerbose"
        Me.chkVerbose.Size = New System.Drawing.Size(102, 17)
        Me.chkVerbose.TabIndex = 51
        Me.chkVerbose.Text = "Verbose logging"
        Me.myTip.SetToolTip(Me.chkVerbose, "Logs and displays everything vs only logging " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "and displaying those items that need correcting.")
        Me.chkVerbose.UseVisualStyleBackColor = True
        '
        'chkNewLine
        '
        Me.chkNewLine.AutoSize = True
        Me.chkNewLine.Location = New System.Drawing.Point(51, 220)
        Me.chkNewLine.Name = "chkNewLine"
        Me.chkNewLine.Size = New System.Drawing.Size(159, 17)
        Me.chkNewLine.TabIndex = 53
        Me.chkNewLine.Text = "Replace newline with space"
        Me.myTip.SetToolTip(Me.chkNewLine, "Replace any newlines in the final text to be" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "exported with spaces. This may work better " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "in some instances, and y" &
        "ou can then reinsert" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "newlines back into your text as needed.")
        Me.chkNewLine.UseVisualStyleBackColor = True
        '
        'chksingleline
        '
        Me.chksingleline.AutoSize = True
        Me.chksingleline.Location = New System.Drawing.Point(179, 188)
        Me.chksingleline.Name = "chksingleline"
        Me.chksingleline.Size = New System.Drawing.Size(126, 17)
        Me.chksingleline.TabIndex = 54
        Me.chksingleline.Text = "No blank line after \n"
        Me.myTip.SetToolTip(Me.chksingleline, "By default, adventuron adds a blank line " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "after the newline escape sequence \n" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "So ""Hello\nWorld"" is p" &
        "rinted as:" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Hello" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "World" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Check this box and the" &
        " blank line will be removed" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Hello" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "World")
        Me.chksingleline.UseVisualStyleBackColor = True
        '
        'lblPatchMap
        '
        Me.lblPatchMap.AutoSize = True
        Me.lblPatchMap.Location = New System.Drawing.Point(709, 215)
        Me.lblPatchMap.Name = "lblPatchMap"
        Me.lblPatchMap.Size = New System.Drawing.Size(72, 13)
        Me.lblPatchMap.TabIndex = 50
        Me.lblPatchMap.Text = "Font Mapping"
        '
        'btnSettings
        '
        Me.btnSettings.Image = My.Resources.Resources.settings_cog_mini
        Me.btnSettings.Location = New System.Drawing.Point(85, 487)
        Me.btnSettings.Name = "btnSettings"
        Me.btnSettings.Size = New System.Drawing.Size(27, 30)
        Me.btnSettings.TabIndex = 52
        Me.btnSettings.UseVisualStyleBackColor = True
        '
        'Timer1
        '
        Me.Timer1.Interval = 1000
        '
        'Form1
        '
        Me.AllowDrop = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.GradientActiveCaption
        Me.ClientSize = New System.Drawing.Size(800, 529)
        Me.Controls.Add(Me.chksingleline)
        Me.Controls.Add(Me.chkNewLine)
        Me.Controls.Add(Me.btnSettings)
        Me.Controls.Add(Me.chkVerbose)
        Me.Controls.Add(Me.lblPatchMap)
        Me.Controls.Add(Me.cmbPatchMap)
        Me.Controls.Add(Me.chkSmartJustify)
        Me.Controls.Add(Me.chkTopPercent)
        Me.Controls.Add(Me.chklog)
        Me.Controls.Add(Me.lblTruncate)
        Me.Controls.Add(Me.cmbTruncate)
        Me.Controls.Add(Me.lblFonts)
        Me.Controls.Add(Me.cmbfonts)
        Me.Controls.Add(Me.txtMaxLen)
        Me.Controls.Add(Me.chkControlCode)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.txtLog)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.cmbFunction)
        Me.Controls.Add(Me.lbllegacy)
        Me.Controls.Add(Me.chkLegacy)
        Me.Controls.Add(Me.btnHelp)
        Me.Controls.Add(Me.lblDead)
        Me.Controls.Add(Me.chkDead)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.txtOutput)
        Me.Controls.Add(Me.gap2)
        Me.Controls.Add(Me.gap1)
        Me.Controls.Add(Me.txtmapinterval)
        Me.Controls.Add(Me.DataGridView1)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.txtPath)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "Form1"
        Me.Text = "PawMac"
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents txtPath As TextBox
    Friend WithEvents Button1 As Button
    Friend WithEvents DataGridView1 As DataGridView
    Friend WithEvents txtmapinterval As TextBox
    Friend WithEvents gap1 As Label
    Friend WithEvents gap2 As Label
    Friend WithEvents txtOutput As TextBox
    Friend WithEvents Label3 As Label
    Friend WithEvents chkDead As CheckBox
    Friend WithEvents lblDead As Label
    Friend WithEvents btnHelp As Button
    Friend WithEvents lbllegacy As Label
    Friend WithEvents chkLegacy As CheckBox
    Friend WithEvents cmbFunction As ComboBox
    Friend WithEvents Label7 As Label
    Friend WithEvents txtLog As TextBox
    Friend WithEvents Label8 As Label
    Friend WithEvents chkControlCode As CheckBox
    Friend WithEvents txtMaxLen As TextBox
    Friend WithEvents lblFonts As Label
    Friend WithEvents cmbfonts As ComboBox
    Friend WithEvents lblTruncate As Label
    Friend WithEvents cmbTruncate As ComboBox
    Friend WithEvents chklog As CheckBox
    Friend WithEvents chkTopPercent As CheckBox
    Friend WithEvents myTip As System.Windows.Forms.ToolTip
    Friend WithEvents chkSmartJustify As CheckBox
    Friend WithEvents lblPatchMap As Label
    Friend WithEvents cmbPatchMap As ComboBox
    Friend WithEvents chkVerbose As CheckBox
    Friend WithEvents btnSettings As Button
    Friend WithEvents chkNewLine As CheckBox
    Friend WithEvents chksingleline As CheckBox
    Friend WithEvents Timer1 As Timer
End Class
