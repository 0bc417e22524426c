Namespace Loader
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frm_gosend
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frm_gosend))
        Me.txt_actinfo = New System.Windows.Forms.TextBox()
        Me.lbl_pwd1 = New System.Windows.Forms.Label()
        Me.btn_beenden = New System.Windows.Forms.Button()
        Me.btn_send = New System.Windows.Forms.Button()
        Me.lbl_info1 = New System.Windows.Forms.Label()
        Me.btn_info = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'txt_actinfo
        '
        Me.txt_actinfo.Location = New System.Drawing.Point(42, 132)
        Me.txt_actinfo.Multiline = True
        Me.txt_actinfo.Name = "txt_actinfo"
        Me.txt_actinfo.ReadOnly = True
        Me.txt_actinfo.Size = New System.Drawing.Size(329, 48)
        Me.txt_actinfo.TabIndex = 0
        '
        'lbl_pwd1
        '
        Me.lbl_pwd1.AutoSize = True
        Me.lbl_pwd1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_pwd1.Location = New System.Drawing.Point(39, 32)
        Me.lbl_pwd1.Name = "lbl_pwd1"
        Me.lbl_pwd1.Size = New System.Drawing.Size(555, 60)
        Me.lbl_pwd1.TabIndex = 2
        Me.lbl_pwd1.Text = resources.GetString("lbl_pwd1.Text")
        '
        'btn_beenden
        '
        Me.btn_beenden.Location = New System.Drawing.Point(266, 288)
        Me.btn_beenden.Name = "btn_beenden"
        Me.btn_beenden.Size = New System.Drawing.Size(107, 25)
        Me.btn_beenden.TabIndex = 5
        Me.btn_beenden.Text = "Beenden"
        Me.btn_beenden.UseVisualStyleBackColor = True
        '
        'btn_send
        '
        Me.btn_send.Location = New System.Drawing.Point(43, 288)
        Me.btn_send.Name = "btn_send"
        Me.btn_send.Size = New System.Drawing.Size(105, 24)
        Me.btn_send.TabIndex = 6
        Me.btn_send.Text = "Senden"
        Me.btn_send.UseVisualStyleBackColor = True
        '
        'lbl_info1
        '
        Me.lbl_info1.AutoSize = True
        Me.lbl_info1.Location = New System.Drawing.Point(40, 210)
        Me.lbl_info1.Name = "lbl_info1"
        Me.lbl_info1.Size = New System.Drawing.Size(532, 45)
        Me.lbl_info1.TabIndex = 8
        Me.lbl_info1.Text = resources.GetString("lbl_info1.Text")
        '
        'btn_info
        '
        Me.btn_info.Location = New System.Drawing.Point(438, 139)
        Me.btn_info.Name = "btn_info"
        Me.btn_info.Size = New System.Drawing.Size(105, 40)
        Me.btn_info.TabIndex = 9
        Me.btn_info.Text = "Info"
        Me.btn_info.UseVisualStyleBackColor = True
        '
        'frm_gosend
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(617, 349)
        Me.Controls.Add(Me.btn_info)
        Me.Controls.Add(Me.lbl_info1)
        Me.Controls.Add(Me.btn_send)
        Me.Controls.Add(Me.btn_beenden)
        Me.Controls.Add(Me.lbl_pwd1)
        Me.Controls.Add(Me.txt_actinfo)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "frm_gosend"
        Me.Text = "Aktivierungsinformation senden"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents txt_actinfo As System.Windows.Forms.TextBox
    Friend WithEvents lbl_pwd1 As System.Windows.Forms.Label
    Friend WithEvents btn_beenden As System.Windows.Forms.Button
    Friend WithEvents btn_send As System.Windows.Forms.Button
    Friend WithEvents lbl_info1 As System.Windows.Forms.Label
    Friend WithEvents btn_info As System.Windows.Forms.Button
End Class
End Namespace
