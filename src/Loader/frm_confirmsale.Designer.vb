Namespace Loader
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frm_confirmsale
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frm_confirmsale))
        Me.txt_saleconfirmedinfo = New System.Windows.Forms.TextBox()
        Me.btn_cancel = New System.Windows.Forms.Button()
        Me.btn_saleconfirmsend = New System.Windows.Forms.Button()
        Me.lbl_saleconfirmedinfo = New System.Windows.Forms.Label()
        Me.txt_saleconfirmedkey = New System.Windows.Forms.TextBox()
        Me.btn_saleconfirmed = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'txt_saleconfirmedinfo
        '
        Me.txt_saleconfirmedinfo.Location = New System.Drawing.Point(52, 180)
        Me.txt_saleconfirmedinfo.Name = "txt_saleconfirmedinfo"
        Me.txt_saleconfirmedinfo.ReadOnly = True
        Me.txt_saleconfirmedinfo.Size = New System.Drawing.Size(203, 20)
        Me.txt_saleconfirmedinfo.TabIndex = 0
        '
        'btn_cancel
        '
        Me.btn_cancel.Location = New System.Drawing.Point(50, 323)
        Me.btn_cancel.Name = "btn_cancel"
        Me.btn_cancel.Size = New System.Drawing.Size(93, 21)
        Me.btn_cancel.TabIndex = 1
        Me.btn_cancel.Text = "Abbrechen"
        Me.btn_cancel.UseVisualStyleBackColor = True
        '
        'btn_saleconfirmsend
        '
        Me.btn_saleconfirmsend.Location = New System.Drawing.Point(287, 171)
        Me.btn_saleconfirmsend.Name = "btn_saleconfirmsend"
        Me.btn_saleconfirmsend.Size = New System.Drawing.Size(146, 36)
        Me.btn_saleconfirmsend.TabIndex = 2
        Me.btn_saleconfirmsend.Text = "Kaufbestätigungsschlüssel " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "anfordern"
        Me.btn_saleconfirmsend.UseVisualStyleBackColor = True
        '
        'lbl_saleconfirmedinfo
        '
        Me.lbl_saleconfirmedinfo.AutoSize = True
        Me.lbl_saleconfirmedinfo.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_saleconfirmedinfo.Location = New System.Drawing.Point(49, 42)
        Me.lbl_saleconfirmedinfo.Name = "lbl_saleconfirmedinfo"
        Me.lbl_saleconfirmedinfo.Size = New System.Drawing.Size(376, 64)
        Me.lbl_saleconfirmedinfo.TabIndex = 3
        Me.lbl_saleconfirmedinfo.Text = "Ihr kostenloser Testzeitraum ist abgelaufen. Fordern Sie Ihren" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Kaufbestätigungsschlüssel" & _
        " an, wenn Sie bereits bestellt haben" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "oder senden Sie Ihren Bestellwunsch an " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "registrierung@vertrieb.example. " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        '
        'txt_saleconfirmedkey
        '
        Me.txt_saleconfirmedkey.Location = New System.Drawing.Point(50, 270)
        Me.txt_saleconfirmedkey.Name = "txt_saleconfirmedkey"
        Me.txt_saleconfirmedkey.Size = New System.Drawing.Size(356, 20)
        Me.txt_saleconfirmedkey.TabIndex = 4
        '
        'btn_saleconfirmed
        '
        Me.btn_saleconfirmed.Location = New System.Drawing.Point(243, 323)
        Me.btn_saleconfirmed.Name = "btn_saleconfirmed"
        Me.btn_saleconfirmed.Size = New System.Drawing.Size(131, 23)
        Me.btn_saleconfirmed.TabIndex = 5
        Me.btn_saleconfirmed.Text = "Schlüssel eintragen"
        Me.btn_saleconfirmed.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(49, 242)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(153, 15)
        Me.Label1.TabIndex = 6
        Me.Label1.Text = "Kaufbestätigungsschlüssel"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(55, 148)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(100, 15)
        Me.Label2.TabIndex = 7
        Me.Label2.Text = "Ihr Freigabecode"
        '
        'frm_confirmsale
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(515, 387)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.btn_saleconfirmed)
        Me.Controls.Add(Me.txt_saleconfirmedkey)
        Me.Controls.Add(Me.lbl_saleconfirmedinfo)
        Me.Controls.Add(Me.btn_saleconfirmsend)
        Me.Controls.Add(Me.btn_cancel)
        Me.Controls.Add(Me.txt_saleconfirmedinfo)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frm_confirmsale"
        Me.Text = "Kaufbestätigung"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents txt_saleconfirmedinfo As System.Windows.Forms.TextBox
    Friend WithEvents btn_cancel As System.Windows.Forms.Button
    Friend WithEvents btn_saleconfirmsend As System.Windows.Forms.Button
    Friend WithEvents lbl_saleconfirmedinfo As System.Windows.Forms.Label
    Friend WithEvents txt_saleconfirmedkey As System.Windows.Forms.TextBox
    Friend WithEvents btn_saleconfirmed As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
End Class
End Namespace
