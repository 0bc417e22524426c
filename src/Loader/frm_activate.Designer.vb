Namespace Loader
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frm_activate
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frm_activate))
        Me.btn_activate = New System.Windows.Forms.Button()
        Me.txt_activationkey = New System.Windows.Forms.TextBox()
        Me.btn_beenden = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txt_actinfo = New System.Windows.Forms.TextBox()
        Me.SuspendLayout()
        '
        'btn_activate
        '
        Me.btn_activate.Location = New System.Drawing.Point(312, 297)
        Me.btn_activate.Name = "btn_activate"
        Me.btn_activate.Size = New System.Drawing.Size(133, 25)
        Me.btn_activate.TabIndex = 0
        Me.btn_activate.Text = "Aktivieren"
        Me.btn_activate.UseVisualStyleBackColor = True
        '
        'txt_activationkey
        '
        Me.txt_activationkey.Location = New System.Drawing.Point(44, 60)
        Me.txt_activationkey.Name = "txt_activationkey"
        Me.txt_activationkey.Size = New System.Drawing.Size(401, 20)
        Me.txt_activationkey.TabIndex = 1
        '
        'btn_beenden
        '
        Me.btn_beenden.Location = New System.Drawing.Point(44, 294)
        Me.btn_beenden.Name = "btn_beenden"
        Me.btn_beenden.Size = New System.Drawing.Size(122, 28)
        Me.btn_beenden.TabIndex = 2
        Me.btn_beenden.Text = "Beenden"
        Me.btn_beenden.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(41, 28)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(442, 15)
        Me.Label1.TabIndex = 3
        Me.Label1.Text = "Kopieren Sie hier Ihren Aktivierungsschlüssel ein und klicken Sie auf 'Aktivieren'" & ":"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(41, 116)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(421, 75)
        Me.Label2.TabIndex = 4
        Me.Label2.Text = resources.GetString("Label2.Text")
        '
        'txt_actinfo
        '
        Me.txt_actinfo.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txt_actinfo.Location = New System.Drawing.Point(44, 211)
        Me.txt_actinfo.Multiline = True
        Me.txt_actinfo.Name = "txt_actinfo"
        Me.txt_actinfo.ReadOnly = True
        Me.txt_actinfo.Size = New System.Drawing.Size(324, 50)
        Me.txt_actinfo.TabIndex = 5
        '
        'frm_activate
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(496, 354)
        Me.Controls.Add(Me.txt_actinfo)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.btn_beenden)
        Me.Controls.Add(Me.txt_activationkey)
        Me.Controls.Add(Me.btn_activate)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frm_activate"
        Me.Text = "Aktivieren"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btn_activate As System.Windows.Forms.Button
    Friend WithEvents txt_activationkey As System.Windows.Forms.TextBox
    Friend WithEvents btn_beenden As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txt_actinfo As System.Windows.Forms.TextBox
End Class
End Namespace
