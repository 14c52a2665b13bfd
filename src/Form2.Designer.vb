<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class Form2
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
        Me.lblHelp = New System.Windows.Forms.Label()
        Me.lnkSupport = New System.Windows.Forms.LinkLabel()
        Me.SuspendLayout()
        '
        'lblHelp
        '
        Me.lblHelp.Location = New System.Drawing.Point(12, 9)
        Me.lblHelp.Name = "lblHelp"
        Me.lblHelp.Size = New System.Drawing.Size(410, 80)
        Me.lblHelp.TabIndex = 0
        Me.lblHelp.Text = "Choose a function, set its options and press the button to pick a listing made by UnQuill (-tz -v) or UNPAWS, or drop a .sna file on the window. PawMac writes a Trizbort map, an InPaws source or an Adventuron source beside it, unless an output path is given. The cog button holds the InPaws and UnQuill settings."
        '
        'lnkSupport
        '
        Me.lnkSupport.Location = New System.Drawing.Point(12, 95)
        Me.lnkSupport.Name = "lnkSupport"
        Me.lnkSupport.Size = New System.Drawing.Size(410, 20)
        Me.lnkSupport.TabIndex = 1
        Me.lnkSupport.TabStop = True
        Me.lnkSupport.Text = "Support and downloads"
        '
        'Form2
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.GradientActiveCaption
        Me.ClientSize = New System.Drawing.Size(434, 124)
        Me.Controls.Add(Me.lnkSupport)
        Me.Controls.Add(Me.lblHelp)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Form2"
        Me.Text = "PawMac Help"
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents lblHelp As Label
    Friend WithEvents lnkSupport As LinkLabel
End Class
