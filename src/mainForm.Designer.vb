<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class mainForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(mainForm))
        Me.picICMoff = New System.Windows.Forms.PictureBox
        Me.lblICMoff = New System.Windows.Forms.Label
        Me.pnlICMoff = New System.Windows.Forms.Panel
        Me.pnlICMon = New System.Windows.Forms.Panel
        Me.picICMon = New System.Windows.Forms.PictureBox
        Me.lblICMon = New System.Windows.Forms.Label
        Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
        CType(Me.picICMoff, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlICMoff.SuspendLayout()
        Me.pnlICMon.SuspendLayout()
        CType(Me.picICMon, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'picICMoff
        '
        Me.picICMoff.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.picICMoff.Location = New System.Drawing.Point(11, 19)
        Me.picICMoff.Name = "picICMoff"
        Me.picICMoff.Size = New System.Drawing.Size(333, 557)
        Me.picICMoff.TabIndex = 3
        Me.picICMoff.TabStop = False
        '
        'lblICMoff
        '
        Me.lblICMoff.AutoSize = True
        Me.lblICMoff.ForeColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.lblICMoff.Location = New System.Drawing.Point(8, 3)
        Me.lblICMoff.Name = "lblICMoff"
        Me.lblICMoff.Size = New System.Drawing.Size(210, 13)
        Me.lblICMoff.TabIndex = 2
        Me.lblICMoff.Text = "No colour management : shown as if sRGB"
        '
        'pnlICMoff
        '
        Me.pnlICMoff.Controls.Add(Me.lblICMoff)
        Me.pnlICMoff.Controls.Add(Me.picICMoff)
        Me.pnlICMoff.Location = New System.Drawing.Point(425, 15)
        Me.pnlICMoff.Name = "pnlICMoff"
        Me.pnlICMoff.Size = New System.Drawing.Size(356, 587)
        Me.pnlICMoff.TabIndex = 4
        '
        'pnlICMon
        '
        Me.pnlICMon.Controls.Add(Me.picICMon)
        Me.pnlICMon.Controls.Add(Me.lblICMon)
        Me.pnlICMon.Location = New System.Drawing.Point(12, 15)
        Me.pnlICMon.Name = "pnlICMon"
        Me.pnlICMon.Size = New System.Drawing.Size(356, 587)
        Me.pnlICMon.TabIndex = 5
        '
        'picICMon
        '
        Me.picICMon.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.picICMon.Location = New System.Drawing.Point(11, 19)
        Me.picICMon.Name = "picICMon"
        Me.picICMon.Size = New System.Drawing.Size(333, 557)
        Me.picICMon.TabIndex = 4
        Me.picICMon.TabStop = False
        '
        'lblICMon
        '
        Me.lblICMon.AutoSize = True
        Me.lblICMon.ForeColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.lblICMon.Location = New System.Drawing.Point(8, 3)
        Me.lblICMon.Name = "lblICMon"
        Me.lblICMon.Size = New System.Drawing.Size(134, 13)
        Me.lblICMon.TabIndex = 2
        Me.lblICMon.Text = "With colour management : "
        '
        'mainForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.Black
        Me.ClientSize = New System.Drawing.Size(800, 684)
        Me.Controls.Add(Me.pnlICMon)
        Me.Controls.Add(Me.pnlICMoff)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "mainForm"
        Me.Text = "Colour Management"
        CType(Me.picICMoff, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlICMoff.ResumeLayout(False)
        Me.pnlICMoff.PerformLayout()
        Me.pnlICMon.ResumeLayout(False)
        Me.pnlICMon.PerformLayout()
        CType(Me.picICMon, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents picICMoff As System.Windows.Forms.PictureBox
    Friend WithEvents lblICMoff As System.Windows.Forms.Label
    Friend WithEvents pnlICMoff As System.Windows.Forms.Panel
    Friend WithEvents pnlICMon As System.Windows.Forms.Panel
    Friend WithEvents lblICMon As System.Windows.Forms.Label
    Friend WithEvents picICMon As System.Windows.Forms.PictureBox
    Friend WithEvents ToolTip As System.Windows.Forms.ToolTip

End Class
