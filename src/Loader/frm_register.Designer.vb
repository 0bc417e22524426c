Namespace Loader
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frm_register
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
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

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frm_register))
        Me.lbl_activationkey = New System.Windows.Forms.Label()
        Me.txt_confirmationkey = New System.Windows.Forms.TextBox()
        Me.btn_abbrechen = New System.Windows.Forms.Button()
        Me.lbl_welcome = New System.Windows.Forms.Label()
        Me.btn_activateonline = New System.Windows.Forms.Button()
        Me.txt_email = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.btn_info = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'lbl_activationkey
        '
        Me.lbl_activationkey.AutoSize = True
        Me.lbl_activationkey.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_activationkey.Location = New System.Drawing.Point(40, 159)
        Me.lbl_activationkey.Name = "lbl_activationkey"
        Me.lbl_activationkey.Size = New System.Drawing.Size(83, 15)
        Me.lbl_activationkey.TabIndex = 1
        Me.lbl_activationkey.Text = "Freigabecode"
        '
        'txt_confirmationkey
        '
        Me.txt_confirmationkey.Location = New System.Drawing.Point(129, 159)
        Me.txt_confirmationkey.Name = "txt_confirmationkey"
        Me.txt_confirmationkey.Size = New System.Drawing.Size(251, 20)
        Me.txt_confirmationkey.TabIndex = 1
        '
        'btn_abbrechen
        '
        Me.btn_abbrechen.Location = New System.Drawing.Point(35, 251)
        Me.btn_abbrechen.Name = "btn_abbrechen"
        Me.btn_abbrechen.Size = New System.Drawing.Size(111, 33)
        Me.btn_abbrechen.TabIndex = 4
        Me.btn_abbrechen.Text = "Abbrechen"
        Me.btn_abbrechen.UseVisualStyleBackColor = True
        '
        'lbl_welcome
        '
        Me.lbl_welcome.AutoSize = True
        Me.lbl_welcome.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_welcome.Location = New System.Drawing.Point(40, 25)
        Me.lbl_welcome.Name = "lbl_welcome"
        Me.lbl_welcome.Size = New System.Drawing.Size(341, 75)
        Me.lbl_welcome.TabIndex = 15
        Me.lbl_welcome.Text = resources.GetString("lbl_welcome.Text")
        '
        'btn_activateonline
        '
        Me.btn_activateonline.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btn_activateonline.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btn_activateonline.Location = New System.Drawing.Point(177, 251)
        Me.btn_activateonline.Name = "btn_activateonline"
        Me.btn_activateonline.Size = New System.Drawing.Size(203, 34)
        Me.btn_activateonline.TabIndex = 16
        Me.btn_activateonline.Text = "Weiter ----->"
        Me.btn_activateonline.UseVisualStyleBackColor = True
        '
        'txt_email
        '
        Me.txt_email.Location = New System.Drawing.Point(129, 198)
        Me.txt_email.Name = "txt_email"
        Me.txt_email.Size = New System.Drawing.Size(251, 20)
        Me.txt_email.TabIndex = 17
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(40, 205)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(36, 13)
        Me.Label1.TabIndex = 18
        Me.Label1.Text = "E-Mail"
        '
        'btn_info
        '
        Me.btn_info.Location = New System.Drawing.Point(406, 198)
        Me.btn_info.Name = "btn_info"
        Me.btn_info.Size = New System.Drawing.Size(57, 20)
        Me.btn_info.TabIndex = 19
        Me.btn_info.Text = "Info"
        Me.btn_info.UseVisualStyleBackColor = True
        '
        'frm_register
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(475, 345)
        Me.ControlBox = False
        Me.Controls.Add(Me.btn_info)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.txt_email)
        Me.Controls.Add(Me.btn_activateonline)
        Me.Controls.Add(Me.lbl_welcome)
        Me.Controls.Add(Me.btn_abbrechen)
        Me.Controls.Add(Me.txt_confirmationkey)
        Me.Controls.Add(Me.lbl_activationkey)
        Me.Name = "frm_register"
        Me.Text = "Registrierung"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lbl_activationkey As System.Windows.Forms.Label
    Friend WithEvents txt_confirmationkey As System.Windows.Forms.TextBox
    Friend WithEvents btn_abbrechen As System.Windows.Forms.Button
    Friend WithEvents lbl_welcome As System.Windows.Forms.Label
    Friend WithEvents btn_activateonline As System.Windows.Forms.Button
    Friend WithEvents txt_email As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents btn_info As System.Windows.Forms.Button
End Class
End Namespace
