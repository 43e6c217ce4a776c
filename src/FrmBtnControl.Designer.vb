<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmBtnControl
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
        Me.components = New System.ComponentModel.Container
        Me.Label4 = New System.Windows.Forms.Label
        Me.Panel6 = New System.Windows.Forms.Panel
        Me.Label3 = New System.Windows.Forms.Label
        Me.cmdclose = New System.Windows.Forms.Button
        Me.cmdcancel = New System.Windows.Forms.Button
        Me.cmddelete = New System.Windows.Forms.Button
        Me.PanButtons = New System.Windows.Forms.Panel
        Me.cmdsave = New System.Windows.Forms.Button
        Me.cmdmodify = New System.Windows.Forms.Button
        Me.cmdadd = New System.Windows.Forms.Button
        Me.Cmdlast = New System.Windows.Forms.Button
        Me.cmdnext = New System.Windows.Forms.Button
        Me.cmdpre = New System.Windows.Forms.Button
        Me.cmdfirst = New System.Windows.Forms.Button
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.Panel6.SuspendLayout()
        Me.PanButtons.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label4
        '
        Me.Label4.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Comic Sans MS", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.ForeColor = System.Drawing.Color.White
        Me.Label4.Location = New System.Drawing.Point(490, 9)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(196, 21)
        Me.Label4.TabIndex = 1
        Me.Label4.Text = "Bluepeak Labs"
        '
        'Panel6
        '
        Me.Panel6.BackColor = System.Drawing.Color.FromArgb(CType(CType(117, Byte), Integer), CType(CType(173, Byte), Integer), CType(CType(36, Byte), Integer))
        Me.Panel6.Controls.Add(Me.Label4)
        Me.Panel6.Controls.Add(Me.Label3)
        Me.Panel6.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel6.Location = New System.Drawing.Point(0, 0)
        Me.Panel6.Margin = New System.Windows.Forms.Padding(3, 8, 3, 8)
        Me.Panel6.Name = "Panel6"
        Me.Panel6.Size = New System.Drawing.Size(702, 38)
        Me.Panel6.TabIndex = 24
        '
        'Label3
        '
        Me.Label3.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("DV-TTSurekh", 18.0!, System.Drawing.FontStyle.Bold)
        Me.Label3.ForeColor = System.Drawing.Color.White
        Me.Label3.Location = New System.Drawing.Point(3, 10)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(130, 25)
        Me.Label3.TabIndex = 0
        Me.Label3.Text = "Z{dZ ImVo _mñQ>a" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        '
        'cmdclose
        '
        Me.cmdclose.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.cmdclose.AutoEllipsis = True
        Me.cmdclose.Font = New System.Drawing.Font("DV-TTSurekh", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdclose.Location = New System.Drawing.Point(536, 8)
        Me.cmdclose.Name = "cmdclose"
        Me.cmdclose.Size = New System.Drawing.Size(94, 32)
        Me.cmdclose.TabIndex = 11
        Me.cmdclose.Text = "¤ÉÉ½þä®ú"
        Me.cmdclose.UseVisualStyleBackColor = True
        '
        'cmdcancel
        '
        Me.cmdcancel.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.cmdcancel.AutoEllipsis = True
        Me.cmdcancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdcancel.Font = New System.Drawing.Font("DV-TTSurekh", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdcancel.Location = New System.Drawing.Point(434, 8)
        Me.cmdcancel.Name = "cmdcancel"
        Me.cmdcancel.Size = New System.Drawing.Size(100, 32)
        Me.cmdcancel.TabIndex = 10
        Me.cmdcancel.Text = "EìxºÉ±É"
        Me.cmdcancel.UseVisualStyleBackColor = True
        '
        'cmddelete
        '
        Me.cmddelete.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.cmddelete.AutoEllipsis = True
        Me.cmddelete.Font = New System.Drawing.Font("DV-TTSurekh", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmddelete.Location = New System.Drawing.Point(207, 8)
        Me.cmddelete.Name = "cmddelete"
        Me.cmddelete.Size = New System.Drawing.Size(111, 32)
        Me.cmddelete.TabIndex = 8
        Me.cmddelete.Text = "®úqù"
        Me.cmddelete.UseVisualStyleBackColor = True
        '
        'PanButtons
        '
        Me.PanButtons.BackColor = System.Drawing.Color.FromArgb(CType(CType(210, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(158, Byte), Integer))
        Me.PanButtons.Controls.Add(Me.cmdclose)
        Me.PanButtons.Controls.Add(Me.cmdcancel)
        Me.PanButtons.Controls.Add(Me.cmdsave)
        Me.PanButtons.Controls.Add(Me.cmddelete)
        Me.PanButtons.Controls.Add(Me.cmdmodify)
        Me.PanButtons.Controls.Add(Me.cmdadd)
        Me.PanButtons.Controls.Add(Me.Cmdlast)
        Me.PanButtons.Controls.Add(Me.cmdnext)
        Me.PanButtons.Controls.Add(Me.cmdpre)
        Me.PanButtons.Controls.Add(Me.cmdfirst)
        Me.PanButtons.Location = New System.Drawing.Point(36, 3)
        Me.PanButtons.Name = "PanButtons"
        Me.PanButtons.Size = New System.Drawing.Size(639, 82)
        Me.PanButtons.TabIndex = 0
        '
        'cmdsave
        '
        Me.cmdsave.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.cmdsave.AutoEllipsis = True
        Me.cmdsave.Font = New System.Drawing.Font("DV-TTSurekh", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdsave.Location = New System.Drawing.Point(321, 8)
        Me.cmdsave.Name = "cmdsave"
        Me.cmdsave.Size = New System.Drawing.Size(111, 32)
        Me.cmdsave.TabIndex = 9
        Me.cmdsave.Text = "ºÉä´½þ"
        Me.cmdsave.UseVisualStyleBackColor = True
        '
        'cmdmodify
        '
        Me.cmdmodify.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.cmdmodify.AutoEllipsis = True
        Me.cmdmodify.BackColor = System.Drawing.Color.White
        Me.cmdmodify.Font = New System.Drawing.Font("DV-TTSurekh", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdmodify.Location = New System.Drawing.Point(112, 8)
        Me.cmdmodify.Name = "cmdmodify"
        Me.cmdmodify.Size = New System.Drawing.Size(94, 32)
        Me.cmdmodify.TabIndex = 7
        Me.cmdmodify.Text = "nÖù¯ûºiÉÒ"
        Me.cmdmodify.UseVisualStyleBackColor = False
        '
        'cmdadd
        '
        Me.cmdadd.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.cmdadd.AutoEllipsis = True
        Me.cmdadd.BackColor = System.Drawing.Color.White
        Me.cmdadd.Font = New System.Drawing.Font("DV-TTSurekh", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdadd.Location = New System.Drawing.Point(17, 8)
        Me.cmdadd.Name = "cmdadd"
        Me.cmdadd.Size = New System.Drawing.Size(95, 32)
        Me.cmdadd.TabIndex = 0
        Me.cmdadd.Text = "xÉÊ´ÉxÉ"
        Me.cmdadd.UseVisualStyleBackColor = False
        '
        'Cmdlast
        '
        Me.Cmdlast.Font = New System.Drawing.Font("DV-TTSurekh", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Cmdlast.Location = New System.Drawing.Point(421, 45)
        Me.Cmdlast.Name = "Cmdlast"
        Me.Cmdlast.Size = New System.Drawing.Size(114, 32)
        Me.Cmdlast.TabIndex = 3
        Me.Cmdlast.Text = "¶Éä´É]õSÉÒ xÉÉånù"
        Me.Cmdlast.UseVisualStyleBackColor = True
        '
        'cmdnext
        '
        Me.cmdnext.Font = New System.Drawing.Font("DV-TTSurekh", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdnext.Location = New System.Drawing.Point(301, 45)
        Me.cmdnext.Name = "cmdnext"
        Me.cmdnext.Size = New System.Drawing.Size(114, 32)
        Me.cmdnext.TabIndex = 2
        Me.cmdnext.Text = "{ÉÖføÒ±É xÉÉånù"
        Me.cmdnext.UseVisualStyleBackColor = True
        '
        'cmdpre
        '
        Me.cmdpre.Font = New System.Drawing.Font("DV-TTSurekh", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdpre.Location = New System.Drawing.Point(181, 45)
        Me.cmdpre.Name = "cmdpre"
        Me.cmdpre.Size = New System.Drawing.Size(114, 32)
        Me.cmdpre.TabIndex = 1
        Me.cmdpre.Text = "¨ÉÉÊMÉ±É xÉÉånù"
        Me.cmdpre.UseVisualStyleBackColor = True
        '
        'cmdfirst
        '
        Me.cmdfirst.Font = New System.Drawing.Font("DV-TTSurekh", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdfirst.Location = New System.Drawing.Point(61, 45)
        Me.cmdfirst.Name = "cmdfirst"
        Me.cmdfirst.Size = New System.Drawing.Size(114, 32)
        Me.cmdfirst.TabIndex = 0
        Me.cmdfirst.Text = "|ÉlÉ¨É xÉÉånù"
        Me.cmdfirst.UseVisualStyleBackColor = True
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.PanButtons)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Location = New System.Drawing.Point(0, 222)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(702, 88)
        Me.Panel1.TabIndex = 25
        '
        'FrmBtnControl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 20.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSize = True
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(200, Byte), Integer), CType(CType(227, Byte), Integer), CType(CType(134, Byte), Integer))
        Me.CancelButton = Me.cmdcancel
        Me.ClientSize = New System.Drawing.Size(702, 310)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.Panel6)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow
        Me.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.Name = "FrmBtnControl"
        Me.Panel6.ResumeLayout(False)
        Me.Panel6.PerformLayout()
        Me.PanButtons.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Panel6 As System.Windows.Forms.Panel
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents cmdclose As System.Windows.Forms.Button
    Friend WithEvents cmdcancel As System.Windows.Forms.Button
    Friend WithEvents cmddelete As System.Windows.Forms.Button
    Friend WithEvents PanButtons As System.Windows.Forms.Panel
    Friend WithEvents cmdsave As System.Windows.Forms.Button
    Friend WithEvents cmdmodify As System.Windows.Forms.Button
    Friend WithEvents cmdadd As System.Windows.Forms.Button
    Friend WithEvents Cmdlast As System.Windows.Forms.Button
    Friend WithEvents cmdnext As System.Windows.Forms.Button
    Friend WithEvents cmdpre As System.Windows.Forms.Button
    Friend WithEvents cmdfirst As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
End Class
