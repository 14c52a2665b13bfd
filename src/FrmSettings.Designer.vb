<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmSettings
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSettings))
        Me.txtInPawsPath = New System.Windows.Forms.TextBox()
        Me.lblInPawsPath = New System.Windows.Forms.Label()
        Me.lblInPawsOutput = New System.Windows.Forms.Label()
        Me.txtInPawsOutput = New System.Windows.Forms.TextBox()
        Me.lblzvalue = New System.Windows.Forms.Label()
        Me.txtzvalue = New System.Windows.Forms.TextBox()
        Me.btnClose = New System.Windows.Forms.Button()
        Me.btnSelectInPaws = New System.Windows.Forms.Button()
        Me.lblInfo = New System.Windows.Forms.Label()
        Me.chkInPawsAutomate = New System.Windows.Forms.CheckBox()
        Me.mySettingsTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.chkUnQuillAutomate = New System.Windows.Forms.CheckBox()
        Me.txtUnQuillOutput = New System.Windows.Forms.TextBox()
        Me.txtUnQuillPath = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.btnSelectUnQuill = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'txtInPawsPath
        '
        Me.txtInPawsPath.Location = New System.Drawing.Point(190, 177)
        Me.txtInPawsPath.Name = "txtInPawsPath"
        Me.txtInPawsPath.Size = New System.Drawing.Size(256, 20)
        Me.txtInPawsPath.TabIndex = 0
        Me.mySettingsTip.SetToolTip(Me.txtInPawsPath, "Path to InPaws or InPaws128 on your pc")
        '
        'lblInPawsPath
        '
        Me.lblInPawsPath.AutoSize = True
        Me.lblInPawsPath.Location = New System.Drawing.Point(12, 183)
        Me.lblInPawsPath.Name = "lblInPawsPath"
        Me.lblInPawsPath.Size = New System.Drawing.Size(143, 13)
        Me.lblInPawsPath.TabIndex = 1
        Me.lblInPawsPath.Text = "Path to InPaws / InPaws128"
        '
        'lblInPawsOutput
        '
        Me.lblInPawsOutput.AutoSize = True
        Me.lblInPawsOutput.Location = New System.Drawing.Point(12, 215)
        Me.lblInPawsOutput.Name = "lblInPawsOutput"
        Me.lblInPawsOutput.Size = New System.Drawing.Size(168, 13)
        Me.lblInPawsOutput.TabIndex = 3
        Me.lblInPawsOutput.Text = "InPaws / InPaws128 Output path:"
        '
        'txtInPawsOutput
        '
        Me.txtInPawsOutput.Location = New System.Drawing.Point(190, 211)
        Me.txtInPawsOutput.Name = "txtInPawsOutput"
        Me.txtInPawsOutput.Size = New System.Drawing.Size(256, 20)
        Me.txtInPawsOutput.TabIndex = 2
        Me.mySettingsTip.SetToolTip(Me.txtInPawsOutput, "Select an output path for your final TAP file." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "(Leave blank to save under a default name in " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "the same folder as the" &
                " converted PAW file.)")
        '
        'lblzvalue
        '
        Me.lblzvalue.AutoSize = True
        Me.lblzvalue.Location = New System.Drawing.Point(12, 255)
        Me.lblzvalue.Name = "lblzvalue"
        Me.lblzvalue.Size = New System.Drawing.Size(103, 13)
        Me.lblzvalue.TabIndex = 5
        Me.lblzvalue.Text = "InPaws128 -z value:"
        '
        'txtzvalue
        '
        Me.txtzvalue.Location = New System.Drawing.Point(190, 250)
        Me.txtzvalue.Name = "txtzvalue"
        Me.txtzvalue.Size = New System.Drawing.Size(64, 20)
        Me.txtzvalue.TabIndex = 4
        Me.mySettingsTip.SetToolTip(Me.txtzvalue, resources.GetString("txtzvalue.ToolTip"))
        '
        'btnClose
        '
        Me.btnClose.Location = New System.Drawing.Point(423, 248)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(75, 23)
        Me.btnClose.TabIndex = 6
        Me.btnClose.Text = "Done"
        Me.btnClose.UseVisualStyleBackColor = True
        '
        'btnSelectInPaws
        '
        Me.btnSelectInPaws.Location = New System.Drawing.Point(452, 175)
        Me.btnSelectInPaws.Name = "btnSelectInPaws"
        Me.btnSelectInPaws.Size = New System.Drawing.Size(46, 23)
        Me.btnSelectInPaws.TabIndex = 7
        Me.btnSelectInPaws.Text = "Select"
        Me.btnSelectInPaws.UseVisualStyleBackColor = True
        '
        'lblInfo
        '
        Me.lblInfo.AutoSize = True
        Me.lblInfo.Location = New System.Drawing.Point(12, 131)
        Me.lblInfo.Name = "lblInfo"
        Me.lblInfo.Size = New System.Drawing.Size(418, 13)
        Me.lblInfo.TabIndex = 8
        Me.lblInfo.Text = "Please specify a location for InPaws so PawMac can automate the InPaws conversion" &
    "."
        '
        'chkInPawsAutomate
        '
        Me.chkInPawsAutomate.AutoSize = True
        Me.chkInPawsAutomate.Location = New System.Drawing.Point(15, 155)
        Me.chkInPawsAutomate.Name = "chkInPawsAutomate"
        Me.chkInPawsAutomate.Size = New System.Drawing.Size(153, 17)
        Me.chkInPawsAutomate.TabIndex = 9
        Me.chkInPawsAutomate.Text = "Enable InPaws Automation"
        Me.mySettingsTip.SetToolTip(Me.chkInPawsAutomate, "Enables or disables the automated InPaws conversion.")
        Me.chkInPawsAutomate.UseVisualStyleBackColor = True
        '
        'chkUnQuillAutomate
        '
        Me.chkUnQuillAutomate.AutoSize = True
        Me.chkUnQuillAutomate.Location = New System.Drawing.Point(15, 33)
        Me.chkUnQuillAutomate.Name = "chkUnQuillAutomate"
        Me.chkUnQuillAutomate.Size = New System.Drawing.Size(152, 17)
        Me.chkUnQuillAutomate.TabIndex = 16
        Me.chkUnQuillAutomate.Text = "Enable UnQuill Automation"
        Me.mySettingsTip.SetToolTip(Me.chkUnQuillAutomate, "Enables or disables the automated InPaws conversion.")
        Me.chkUnQuillAutomate.UseVisualStyleBackColor = True
        '
        'txtUnQuillOutput
        '
        Me.txtUnQuillOutput.Location = New System.Drawing.Point(190, 89)
        Me.txtUnQuillOutput.Name = "txtUnQuillOutput"
        Me.txtUnQuillOutput.Size = New System.Drawing.Size(256, 20)
        Me.txtUnQuillOutput.TabIndex = 12
        Me.mySettingsTip.SetToolTip(Me.txtUnQuillOutput, "Select an output path for your final TXT file." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "(Leave blank to save under a default name in " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "the same folder as the" &
                " original SNA file.)")
        '
        'txtUnQuillPath
        '
        Me.txtUnQuillPath.Location = New System.Drawing.Point(190, 55)
        Me.txtUnQuillPath.Name = "txtUnQuillPath"
        Me.txtUnQuillPath.Size = New System.Drawing.Size(256, 20)
        Me.txtUnQuillPath.TabIndex = 10
        Me.mySettingsTip.SetToolTip(Me.txtUnQuillPath, "Path to UnQuill on your pc.")
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(416, 13)
        Me.Label1.TabIndex = 15
        Me.Label1.Text = "Please specify a location for UnQuill so PawMac can automate the UnQuill conversi" &
    "on."
        '
        'btnSelectUnQuill
        '
        Me.btnSelectUnQuill.Location = New System.Drawing.Point(452, 53)
        Me.btnSelectUnQuill.Name = "btnSelectUnQuill"
        Me.btnSelectUnQuill.Size = New System.Drawing.Size(46, 23)
        Me.btnSelectUnQuill.TabIndex = 14
        Me.btnSelectUnQuill.Text = "Select"
        Me.btnSelectUnQuill.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 93)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(103, 13)
        Me.Label2.TabIndex = 13
        Me.Label2.Text = "UnQuill Output path:"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(12, 61)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(78, 13)
        Me.Label3.TabIndex = 11
        Me.Label3.Text = "Path to UnQuill"
        '
        'frmSettings
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.GradientActiveCaption
        Me.ClientSize = New System.Drawing.Size(510, 283)
        Me.Controls.Add(Me.chkUnQuillAutomate)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.btnSelectUnQuill)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.txtUnQuillOutput)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.txtUnQuillPath)
        Me.Controls.Add(Me.chkInPawsAutomate)
        Me.Controls.Add(Me.lblInfo)
        Me.Controls.Add(Me.btnSelectInPaws)
        Me.Controls.Add(Me.btnClose)
        Me.Controls.Add(Me.lblzvalue)
        Me.Controls.Add(Me.txtzvalue)
        Me.Controls.Add(Me.lblInPawsOutput)
        Me.Controls.Add(Me.txtInPawsOutput)
        Me.Controls.Add(Me.lblInPawsPath)
        Me.Controls.Add(Me.txtInPawsPath)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmSettings"
        Me.Text = "Settings"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents txtInPawsPath As TextBox
    Friend WithEvents lblInPawsPath As Label
    Friend WithEvents lblInPawsOutput As Label
    Friend WithEvents txtInPawsOutput As TextBox
    Friend WithEvents lblzvalue As Label
    Friend WithEvents txtzvalue As TextBox
    Friend WithEvents btnClose As Button
    Friend WithEvents btnSelectInPaws As Button
    Friend WithEvents lblInfo As Label
    Friend WithEvents chkInPawsAutomate As CheckBox
    Friend WithEvents mySettingsTip As ToolTip
    Friend WithEvents chkUnQuillAutomate As CheckBox
    Friend WithEvents Label1 As Label
    Friend WithEvents btnSelectUnQuill As Button
    Friend WithEvents Label2 As Label
    Friend WithEvents txtUnQuillOutput As TextBox
    Friend WithEvents Label3 As Label
    Friend WithEvents txtUnQuillPath As TextBox
End Class
