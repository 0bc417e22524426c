Namespace Loader
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class HTTP_Tester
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(HTTP_Tester))
        Me.Start = New System.Windows.Forms.Button()
        Me.confirmationCode = New System.Windows.Forms.Label()
        Me.pVersion = New System.Windows.Forms.Label()
        Me.t_confirmationCode_send = New System.Windows.Forms.TextBox()
        Me.t_pVersion_send = New System.Windows.Forms.TextBox()
        Me.t_pVersion_rec = New System.Windows.Forms.TextBox()
        Me.t_confirmationCode_rec = New System.Windows.Forms.TextBox()
        Me.t_nbrLicenses_rec = New System.Windows.Forms.TextBox()
        Me.t_pType_rec = New System.Windows.Forms.TextBox()
        Me.t_nbrLicenses_send = New System.Windows.Forms.TextBox()
        Me.t_pType_send = New System.Windows.Forms.TextBox()
        Me.nbrLicenses = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.t_activationCode_rec = New System.Windows.Forms.TextBox()
        Me.anError = New System.Windows.Forms.Label()
        Me.activationCode = New System.Windows.Forms.Label()
        Me.t_userEmail_rec = New System.Windows.Forms.TextBox()
        Me.t_localIdentifier_rec = New System.Windows.Forms.TextBox()
        Me.t_userEmail_send = New System.Windows.Forms.TextBox()
        Me.t_localIdentifier_send = New System.Windows.Forms.TextBox()
        Me.userEmail = New System.Windows.Forms.Label()
        Me.localIdentifier = New System.Windows.Forms.Label()
        Me.btn_cancel = New System.Windows.Forms.Button()
        Me.btn_info = New System.Windows.Forms.Button()
        Me.lbl_onlineinfo = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'Start
        '
        Me.Start.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Start.Location = New System.Drawing.Point(34, 373)
        Me.Start.Name = "Start"
        Me.Start.Size = New System.Drawing.Size(180, 23)
        Me.Start.TabIndex = 0
        Me.Start.Text = "Online Aktivierung senden"
        Me.Start.UseVisualStyleBackColor = True
        '
        'confirmationCode
        '
        Me.confirmationCode.AutoSize = True
        Me.confirmationCode.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.confirmationCode.Location = New System.Drawing.Point(31, 69)
        Me.confirmationCode.Name = "confirmationCode"
        Me.confirmationCode.Size = New System.Drawing.Size(84, 13)
        Me.confirmationCode.TabIndex = 1
        Me.confirmationCode.Text = "Freigabecode"
        '
        'pVersion
        '
        Me.pVersion.AutoSize = True
        Me.pVersion.Location = New System.Drawing.Point(31, 98)
        Me.pVersion.Name = "pVersion"
        Me.pVersion.Size = New System.Drawing.Size(109, 13)
        Me.pVersion.TabIndex = 2
        Me.pVersion.Text = "InsOManager Version"
        '
        't_confirmationCode_send
        '
        Me.t_confirmationCode_send.Location = New System.Drawing.Point(176, 66)
        Me.t_confirmationCode_send.Name = "t_confirmationCode_send"
        Me.t_confirmationCode_send.ReadOnly = True
        Me.t_confirmationCode_send.Size = New System.Drawing.Size(196, 20)
        Me.t_confirmationCode_send.TabIndex = 5
        Me.t_confirmationCode_send.Text = "00000-XXXX-XXXX"
        '
        't_pVersion_send
        '
        Me.t_pVersion_send.Location = New System.Drawing.Point(176, 96)
        Me.t_pVersion_send.Name = "t_pVersion_send"
        Me.t_pVersion_send.ReadOnly = True
        Me.t_pVersion_send.Size = New System.Drawing.Size(196, 20)
        Me.t_pVersion_send.TabIndex = 6
        Me.t_pVersion_send.Text = "6"
        '
        't_pVersion_rec
        '
        Me.t_pVersion_rec.Location = New System.Drawing.Point(378, 94)
        Me.t_pVersion_rec.Name = "t_pVersion_rec"
        Me.t_pVersion_rec.Size = New System.Drawing.Size(60, 20)
        Me.t_pVersion_rec.TabIndex = 8
        Me.t_pVersion_rec.Visible = False
        '
        't_confirmationCode_rec
        '
        Me.t_confirmationCode_rec.Location = New System.Drawing.Point(378, 66)
        Me.t_confirmationCode_rec.Name = "t_confirmationCode_rec"
        Me.t_confirmationCode_rec.Size = New System.Drawing.Size(60, 20)
        Me.t_confirmationCode_rec.TabIndex = 7
        Me.t_confirmationCode_rec.Visible = False
        '
        't_nbrLicenses_rec
        '
        Me.t_nbrLicenses_rec.Location = New System.Drawing.Point(378, 130)
        Me.t_nbrLicenses_rec.Name = "t_nbrLicenses_rec"
        Me.t_nbrLicenses_rec.Size = New System.Drawing.Size(60, 20)
        Me.t_nbrLicenses_rec.TabIndex = 14
        Me.t_nbrLicenses_rec.Visible = False
        '
        't_pType_rec
        '
        Me.t_pType_rec.Location = New System.Drawing.Point(381, 8)
        Me.t_pType_rec.Name = "t_pType_rec"
        Me.t_pType_rec.Size = New System.Drawing.Size(60, 20)
        Me.t_pType_rec.TabIndex = 13
        Me.t_pType_rec.Visible = False
        '
        't_nbrLicenses_send
        '
        Me.t_nbrLicenses_send.Location = New System.Drawing.Point(176, 130)
        Me.t_nbrLicenses_send.Name = "t_nbrLicenses_send"
        Me.t_nbrLicenses_send.ReadOnly = True
        Me.t_nbrLicenses_send.Size = New System.Drawing.Size(196, 20)
        Me.t_nbrLicenses_send.TabIndex = 12
        Me.t_nbrLicenses_send.Text = "1"
        '
        't_pType_send
        '
        Me.t_pType_send.Location = New System.Drawing.Point(179, 8)
        Me.t_pType_send.Name = "t_pType_send"
        Me.t_pType_send.ReadOnly = True
        Me.t_pType_send.Size = New System.Drawing.Size(196, 20)
        Me.t_pType_send.TabIndex = 11
        Me.t_pType_send.Text = "1"
        Me.t_pType_send.Visible = False
        '
        'nbrLicenses
        '
        Me.nbrLicenses.AutoSize = True
        Me.nbrLicenses.Location = New System.Drawing.Point(31, 132)
        Me.nbrLicenses.Name = "nbrLicenses"
        Me.nbrLicenses.Size = New System.Drawing.Size(84, 13)
        Me.nbrLicenses.TabIndex = 10
        Me.nbrLicenses.Text = "Anzahl Lizenzen"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(34, 11)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(66, 13)
        Me.Label2.TabIndex = 9
        Me.Label2.Text = "Programmart"
        Me.Label2.Visible = False
        '
        't_activationCode_rec
        '
        Me.t_activationCode_rec.Location = New System.Drawing.Point(176, 187)
        Me.t_activationCode_rec.Name = "t_activationCode_rec"
        Me.t_activationCode_rec.Size = New System.Drawing.Size(262, 20)
        Me.t_activationCode_rec.TabIndex = 25
        Me.t_activationCode_rec.Visible = False
        '
        'anError
        '
        Me.anError.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.anError.ForeColor = System.Drawing.Color.Red
        Me.anError.Location = New System.Drawing.Point(34, 235)
        Me.anError.Name = "anError"
        Me.anError.Size = New System.Drawing.Size(382, 95)
        Me.anError.TabIndex = 22
        Me.anError.Text = "Fehler" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        Me.anError.Visible = False
        '
        'activationCode
        '
        Me.activationCode.AutoSize = True
        Me.activationCode.Location = New System.Drawing.Point(31, 190)
        Me.activationCode.Name = "activationCode"
        Me.activationCode.Size = New System.Drawing.Size(89, 13)
        Me.activationCode.TabIndex = 21
        Me.activationCode.Text = "Aktivierungskode"
        Me.activationCode.Visible = False
        '
        't_userEmail_rec
        '
        Me.t_userEmail_rec.Location = New System.Drawing.Point(378, 40)
        Me.t_userEmail_rec.Name = "t_userEmail_rec"
        Me.t_userEmail_rec.Size = New System.Drawing.Size(60, 20)
        Me.t_userEmail_rec.TabIndex = 20
        Me.t_userEmail_rec.Visible = False
        '
        't_localIdentifier_rec
        '
        Me.t_localIdentifier_rec.Location = New System.Drawing.Point(378, 160)
        Me.t_localIdentifier_rec.Name = "t_localIdentifier_rec"
        Me.t_localIdentifier_rec.Size = New System.Drawing.Size(60, 20)
        Me.t_localIdentifier_rec.TabIndex = 19
        Me.t_localIdentifier_rec.Visible = False
        '
        't_userEmail_send
        '
        Me.t_userEmail_send.Location = New System.Drawing.Point(176, 40)
        Me.t_userEmail_send.Name = "t_userEmail_send"
        Me.t_userEmail_send.ReadOnly = True
        Me.t_userEmail_send.Size = New System.Drawing.Size(198, 20)
        Me.t_userEmail_send.TabIndex = 18
        Me.t_userEmail_send.Text = "tester@mail.example"
        '
        't_localIdentifier_send
        '
        Me.t_localIdentifier_send.Location = New System.Drawing.Point(176, 160)
        Me.t_localIdentifier_send.Name = "t_localIdentifier_send"
        Me.t_localIdentifier_send.ReadOnly = True
        Me.t_localIdentifier_send.Size = New System.Drawing.Size(196, 20)
        Me.t_localIdentifier_send.TabIndex = 17
        Me.t_localIdentifier_send.Text = "first-successful-jsonTest"
        '
        'userEmail
        '
        Me.userEmail.AutoSize = True
        Me.userEmail.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.userEmail.Location = New System.Drawing.Point(31, 42)
        Me.userEmail.Name = "userEmail"
        Me.userEmail.Size = New System.Drawing.Size(91, 13)
        Me.userEmail.TabIndex = 16
        Me.userEmail.Text = "E-Mail Adresse"
        '
        'localIdentifier
        '
        Me.localIdentifier.AutoSize = True
        Me.localIdentifier.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.localIdentifier.Location = New System.Drawing.Point(31, 163)
        Me.localIdentifier.Name = "localIdentifier"
        Me.localIdentifier.Size = New System.Drawing.Size(85, 13)
        Me.localIdentifier.TabIndex = 15
        Me.localIdentifier.Text = "Lokale Kennung"
        '
        'btn_cancel
        '
        Me.btn_cancel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btn_cancel.Location = New System.Drawing.Point(268, 373)
        Me.btn_cancel.Name = "btn_cancel"
        Me.btn_cancel.Size = New System.Drawing.Size(108, 23)
        Me.btn_cancel.TabIndex = 26
        Me.btn_cancel.Text = "Beenden"
        Me.btn_cancel.UseVisualStyleBackColor = True
        '
        'btn_info
        '
        Me.btn_info.Location = New System.Drawing.Point(34, 333)
        Me.btn_info.Name = "btn_info"
        Me.btn_info.Size = New System.Drawing.Size(262, 21)
        Me.btn_info.TabIndex = 28
        Me.btn_info.Text = "Datenschutzinfo zur Lizenz-Aktivierung"
        Me.btn_info.UseVisualStyleBackColor = True
        '
        'lbl_onlineinfo
        '
        Me.lbl_onlineinfo.AutoSize = True
        Me.lbl_onlineinfo.Location = New System.Drawing.Point(34, 248)
        Me.lbl_onlineinfo.Name = "lbl_onlineinfo"
        Me.lbl_onlineinfo.Size = New System.Drawing.Size(381, 26)
        Me.lbl_onlineinfo.TabIndex = 29
        Me.lbl_onlineinfo.Text = "Klicken Sie auf 'Online Aktivierung senden', um Ihren " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Aktivierungsschlüssel in wenigen Sekund" & _
    "en in Ihrem E-Mail Postfach zu haben."
        '
        'HTTP_Tester
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(443, 432)
        Me.Controls.Add(Me.lbl_onlineinfo)
        Me.Controls.Add(Me.btn_info)
        Me.Controls.Add(Me.btn_cancel)
        Me.Controls.Add(Me.t_activationCode_rec)
        Me.Controls.Add(Me.anError)
        Me.Controls.Add(Me.activationCode)
        Me.Controls.Add(Me.t_userEmail_rec)
        Me.Controls.Add(Me.t_localIdentifier_rec)
        Me.Controls.Add(Me.t_userEmail_send)
        Me.Controls.Add(Me.t_localIdentifier_send)
        Me.Controls.Add(Me.userEmail)
        Me.Controls.Add(Me.localIdentifier)
        Me.Controls.Add(Me.t_nbrLicenses_rec)
        Me.Controls.Add(Me.t_pType_rec)
        Me.Controls.Add(Me.t_nbrLicenses_send)
        Me.Controls.Add(Me.t_pType_send)
        Me.Controls.Add(Me.nbrLicenses)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.t_pVersion_rec)
        Me.Controls.Add(Me.t_confirmationCode_rec)
        Me.Controls.Add(Me.t_pVersion_send)
        Me.Controls.Add(Me.t_confirmationCode_send)
        Me.Controls.Add(Me.pVersion)
        Me.Controls.Add(Me.confirmationCode)
        Me.Controls.Add(Me.Start)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "HTTP_Tester"
        Me.Text = "Online Aktivierung"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents Start As System.Windows.Forms.Button
    Friend WithEvents confirmationCode As System.Windows.Forms.Label
    Friend WithEvents pVersion As System.Windows.Forms.Label
    Friend WithEvents t_confirmationCode_send As System.Windows.Forms.TextBox
    Friend WithEvents t_pVersion_send As System.Windows.Forms.TextBox
    Friend WithEvents t_pVersion_rec As System.Windows.Forms.TextBox
    Friend WithEvents t_confirmationCode_rec As System.Windows.Forms.TextBox
    Friend WithEvents t_nbrLicenses_rec As System.Windows.Forms.TextBox
    Friend WithEvents t_pType_rec As System.Windows.Forms.TextBox
    Friend WithEvents t_nbrLicenses_send As System.Windows.Forms.TextBox
    Friend WithEvents t_pType_send As System.Windows.Forms.TextBox
    Friend WithEvents nbrLicenses As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents t_activationCode_rec As System.Windows.Forms.TextBox
    Friend WithEvents anError As System.Windows.Forms.Label
    Friend WithEvents activationCode As System.Windows.Forms.Label
    Friend WithEvents t_userEmail_rec As System.Windows.Forms.TextBox
    Friend WithEvents t_localIdentifier_rec As System.Windows.Forms.TextBox
    Friend WithEvents t_userEmail_send As System.Windows.Forms.TextBox
    Friend WithEvents t_localIdentifier_send As System.Windows.Forms.TextBox
    Friend WithEvents userEmail As System.Windows.Forms.Label
    Friend WithEvents localIdentifier As System.Windows.Forms.Label
    Friend WithEvents btn_cancel As System.Windows.Forms.Button
    Friend WithEvents btn_info As System.Windows.Forms.Button
    Friend WithEvents lbl_onlineinfo As System.Windows.Forms.Label
End Class
End Namespace
