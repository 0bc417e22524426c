Namespace Loader
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frm_licadmin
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frm_licadmin))
        Me.txt_noLic = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.btn_abbrechen = New System.Windows.Forms.Button()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txt_usedLic = New System.Windows.Forms.TextBox()
        Me.btn_setUserLic = New System.Windows.Forms.Button()
        Me.lbl_confkey = New System.Windows.Forms.Label()
        Me.txt_confkey = New System.Windows.Forms.TextBox()
        Me.SuspendLayout()
        '
        'txt_noLic
        '
        Me.txt_noLic.Enabled = False
        Me.txt_noLic.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txt_noLic.Location = New System.Drawing.Point(500, 146)
        Me.txt_noLic.Margin = New System.Windows.Forms.Padding(6)
        Me.txt_noLic.Name = "txt_noLic"
        Me.txt_noLic.Size = New System.Drawing.Size(100, 35)
        Me.txt_noLic.TabIndex = 0
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(106, 152)
        Me.Label1.Margin = New System.Windows.Forms.Padding(6, 0, 6, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(270, 29)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Anzahl Lizenzen gesamt"
        '
        'btn_abbrechen
        '
        Me.btn_abbrechen.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btn_abbrechen.Location = New System.Drawing.Point(454, 481)
        Me.btn_abbrechen.Margin = New System.Windows.Forms.Padding(6)
        Me.btn_abbrechen.Name = "btn_abbrechen"
        Me.btn_abbrechen.Size = New System.Drawing.Size(150, 44)
        Me.btn_abbrechen.TabIndex = 4
        Me.btn_abbrechen.Text = "Beenden"
        Me.btn_abbrechen.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(106, 235)
        Me.Label3.Margin = New System.Windows.Forms.Padding(6, 0, 6, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(290, 29)
        Me.Label3.TabIndex = 5
        Me.Label3.Text = "Anzahl benutzter Lizenzen"
        '
        'txt_usedLic
        '
        Me.txt_usedLic.Enabled = False
        Me.txt_usedLic.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txt_usedLic.Location = New System.Drawing.Point(500, 235)
        Me.txt_usedLic.Margin = New System.Windows.Forms.Padding(6)
        Me.txt_usedLic.Name = "txt_usedLic"
        Me.txt_usedLic.Size = New System.Drawing.Size(100, 35)
        Me.txt_usedLic.TabIndex = 6
        '
        'btn_setUserLic
        '
        Me.btn_setUserLic.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btn_setUserLic.Location = New System.Drawing.Point(108, 335)
        Me.btn_setUserLic.Margin = New System.Windows.Forms.Padding(6)
        Me.btn_setUserLic.Name = "btn_setUserLic"
        Me.btn_setUserLic.Size = New System.Drawing.Size(496, 58)
        Me.btn_setUserLic.TabIndex = 9
        Me.btn_setUserLic.Text = "Benutzerlizenzen anlegen/ändern"
        Me.btn_setUserLic.UseVisualStyleBackColor = True
        '
        'lbl_confkey
        '
        Me.lbl_confkey.AutoSize = True
        Me.lbl_confkey.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_confkey.Location = New System.Drawing.Point(108, 63)
        Me.lbl_confkey.Margin = New System.Windows.Forms.Padding(6, 0, 6, 0)
        Me.lbl_confkey.Name = "lbl_confkey"
        Me.lbl_confkey.Size = New System.Drawing.Size(165, 29)
        Me.lbl_confkey.TabIndex = 10
        Me.lbl_confkey.Text = "Freigabecode"
        '
        'txt_confkey
        '
        Me.txt_confkey.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txt_confkey.Location = New System.Drawing.Point(286, 58)
        Me.txt_confkey.Margin = New System.Windows.Forms.Padding(6)
        Me.txt_confkey.Name = "txt_confkey"
        Me.txt_confkey.ReadOnly = True
        Me.txt_confkey.Size = New System.Drawing.Size(314, 35)
        Me.txt_confkey.TabIndex = 11
        '
        'frm_licadmin
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(12.0!, 25.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(748, 613)
        Me.Controls.Add(Me.txt_confkey)
        Me.Controls.Add(Me.lbl_confkey)
        Me.Controls.Add(Me.btn_setUserLic)
        Me.Controls.Add(Me.txt_usedLic)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.btn_abbrechen)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.txt_noLic)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(6)
        Me.Name = "frm_licadmin"
        Me.Text = "Lizenzverwaltung"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents txt_noLic As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents btn_abbrechen As System.Windows.Forms.Button
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txt_usedLic As System.Windows.Forms.TextBox
    Friend WithEvents btn_setUserLic As System.Windows.Forms.Button
    Friend WithEvents lbl_confkey As System.Windows.Forms.Label
    Friend WithEvents txt_confkey As System.Windows.Forms.TextBox
End Class
End Namespace
