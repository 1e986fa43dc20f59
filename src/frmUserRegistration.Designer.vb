<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmUserRegistration
    Inherits System.Windows.Forms.Form

    'Form remplace la méthode Dispose pour nettoyer la liste des composants.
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

    'Requise par le Concepteur Windows Form
    Private components As System.ComponentModel.IContainer

    'REMARQUE : la procédure suivante est requise par le Concepteur Windows Form
    'Elle peut être modifiée à l'aide du Concepteur Windows Form.  
    'Ne la modifiez pas à l'aide de l'éditeur de code.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmUserRegistration))
        Me.pnlInfo = New System.Windows.Forms.Panel
        Me.pnlKeyInput = New System.Windows.Forms.Panel
        Me.btnKeyValidate = New System.Windows.Forms.Button
        Me.Label17 = New System.Windows.Forms.Label
        Me.txtKey5 = New System.Windows.Forms.TextBox
        Me.txtKey4 = New System.Windows.Forms.TextBox
        Me.txtKey3 = New System.Windows.Forms.TextBox
        Me.txtKey2 = New System.Windows.Forms.TextBox
        Me.txtKey1 = New System.Windows.Forms.TextBox
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.txtLicence = New System.Windows.Forms.RichTextBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.lblLicenceStatus = New System.Windows.Forms.Label
        Me.lblRemainingCharacters = New System.Windows.Forms.Label
        Me.txtComments = New System.Windows.Forms.TextBox
        Me.lblComents = New System.Windows.Forms.Label
        Me.cmbCivility = New System.Windows.Forms.ComboBox
        Me.lblCivility = New System.Windows.Forms.Label
        Me.pnlSending = New System.Windows.Forms.Panel
        Me.Label6 = New System.Windows.Forms.Label
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar
        Me.lblMailMismatch = New System.Windows.Forms.Label
        Me.Label7 = New System.Windows.Forms.Label
        Me.txtMailAddressControl = New System.Windows.Forms.TextBox
        Me.lblMailControl = New System.Windows.Forms.Label
        Me.txtMailAddress = New System.Windows.Forms.TextBox
        Me.lblMail = New System.Windows.Forms.Label
        Me.txtSurname = New System.Windows.Forms.TextBox
        Me.txtName = New System.Windows.Forms.TextBox
        Me.lblSurname = New System.Windows.Forms.Label
        Me.lblName = New System.Windows.Forms.Label
        Me.btnRequestByMail = New System.Windows.Forms.Button
        Me.lblMailValidStatus = New System.Windows.Forms.Label
        Me.btnLicenceInput = New System.Windows.Forms.Button
        Me.txtHDDKey = New System.Windows.Forms.TextBox
        Me.btnCancel = New System.Windows.Forms.Button
        Me.dlgLicenceSeek = New System.Windows.Forms.OpenFileDialog
        Me.bgwSendMail = New System.ComponentModel.BackgroundWorker
        Me.pnlInfo.SuspendLayout()
        Me.pnlKeyInput.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.pnlSending.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlInfo
        '
        Me.pnlInfo.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlInfo.Controls.Add(Me.pnlKeyInput)
        Me.pnlInfo.Controls.Add(Me.Panel1)
        Me.pnlInfo.Controls.Add(Me.lblLicenceStatus)
        Me.pnlInfo.Controls.Add(Me.lblRemainingCharacters)
        Me.pnlInfo.Controls.Add(Me.txtComments)
        Me.pnlInfo.Controls.Add(Me.lblComents)
        Me.pnlInfo.Controls.Add(Me.cmbCivility)
        Me.pnlInfo.Controls.Add(Me.lblCivility)
        Me.pnlInfo.Controls.Add(Me.pnlSending)
        Me.pnlInfo.Controls.Add(Me.lblMailMismatch)
        Me.pnlInfo.Controls.Add(Me.Label7)
        Me.pnlInfo.Controls.Add(Me.txtMailAddressControl)
        Me.pnlInfo.Controls.Add(Me.lblMailControl)
        Me.pnlInfo.Controls.Add(Me.txtMailAddress)
        Me.pnlInfo.Controls.Add(Me.lblMail)
        Me.pnlInfo.Controls.Add(Me.txtSurname)
        Me.pnlInfo.Controls.Add(Me.txtName)
        Me.pnlInfo.Controls.Add(Me.lblSurname)
        Me.pnlInfo.Controls.Add(Me.lblName)
        Me.pnlInfo.Controls.Add(Me.btnRequestByMail)
        Me.pnlInfo.Controls.Add(Me.lblMailValidStatus)
        Me.pnlInfo.Controls.Add(Me.btnLicenceInput)
        Me.pnlInfo.Location = New System.Drawing.Point(12, 12)
        Me.pnlInfo.Name = "pnlInfo"
        Me.pnlInfo.Size = New System.Drawing.Size(508, 434)
        Me.pnlInfo.TabIndex = 27
        '
        'pnlKeyInput
        '
        Me.pnlKeyInput.Controls.Add(Me.btnKeyValidate)
        Me.pnlKeyInput.Controls.Add(Me.Label17)
        Me.pnlKeyInput.Controls.Add(Me.txtKey5)
        Me.pnlKeyInput.Controls.Add(Me.txtKey4)
        Me.pnlKeyInput.Controls.Add(Me.txtKey3)
        Me.pnlKeyInput.Controls.Add(Me.txtKey2)
        Me.pnlKeyInput.Controls.Add(Me.txtKey1)
        Me.pnlKeyInput.Location = New System.Drawing.Point(6, 359)
        Me.pnlKeyInput.Name = "pnlKeyInput"
        Me.pnlKeyInput.Size = New System.Drawing.Size(496, 67)
        Me.pnlKeyInput.TabIndex = 61
        Me.pnlKeyInput.Visible = False
        '
        'btnKeyValidate
        '
        Me.btnKeyValidate.Location = New System.Drawing.Point(368, 3)
        Me.btnKeyValidate.Name = "btnKeyValidate"
        Me.btnKeyValidate.Size = New System.Drawing.Size(125, 61)
        Me.btnKeyValidate.TabIndex = 14
        Me.btnKeyValidate.Text = "Valider ma licence"
        Me.btnKeyValidate.UseVisualStyleBackColor = True
        Me.btnKeyValidate.Visible = False
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.Location = New System.Drawing.Point(3, 3)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(182, 13)
        Me.Label17.TabIndex = 8
        Me.Label17.Text = "Recopiez ici votre numéro de licence"
        '
        'txtKey5
        '
        Me.txtKey5.Location = New System.Drawing.Point(294, 24)
        Me.txtKey5.MaxLength = 5
        Me.txtKey5.Name = "txtKey5"
        Me.txtKey5.Size = New System.Drawing.Size(67, 20)
        Me.txtKey5.TabIndex = 13
        Me.txtKey5.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'txtKey4
        '
        Me.txtKey4.Location = New System.Drawing.Point(221, 24)
        Me.txtKey4.MaxLength = 5
        Me.txtKey4.Name = "txtKey4"
        Me.txtKey4.Size = New System.Drawing.Size(67, 20)
        Me.txtKey4.TabIndex = 12
        Me.txtKey4.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'txtKey3
        '
        Me.txtKey3.Location = New System.Drawing.Point(148, 24)
        Me.txtKey3.MaxLength = 5
        Me.txtKey3.Name = "txtKey3"
        Me.txtKey3.Size = New System.Drawing.Size(67, 20)
        Me.txtKey3.TabIndex = 11
        Me.txtKey3.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'txtKey2
        '
        Me.txtKey2.Location = New System.Drawing.Point(75, 24)
        Me.txtKey2.MaxLength = 5
        Me.txtKey2.Name = "txtKey2"
        Me.txtKey2.Size = New System.Drawing.Size(67, 20)
        Me.txtKey2.TabIndex = 10
        Me.txtKey2.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'txtKey1
        '
        Me.txtKey1.Location = New System.Drawing.Point(2, 24)
        Me.txtKey1.MaxLength = 5
        Me.txtKey1.Name = "txtKey1"
        Me.txtKey1.Size = New System.Drawing.Size(67, 20)
        Me.txtKey1.TabIndex = 9
        Me.txtKey1.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Panel1
        '
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel1.Controls.Add(Me.txtLicence)
        Me.Panel1.Controls.Add(Me.Label3)
        Me.Panel1.Location = New System.Drawing.Point(498, 119)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(305, 98)
        Me.Panel1.TabIndex = 28
        Me.Panel1.Visible = False
        '
        'txtLicence
        '
        Me.txtLicence.Location = New System.Drawing.Point(150, 3)
        Me.txtLicence.Name = "txtLicence"
        Me.txtLicence.Size = New System.Drawing.Size(845, 169)
        Me.txtLicence.TabIndex = 17
        Me.txtLicence.Text = ""
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(8, 15)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(48, 13)
        Me.Label3.TabIndex = 1
        Me.Label3.Text = "Licence:"
        '
        'lblLicenceStatus
        '
        Me.lblLicenceStatus.AutoSize = True
        Me.lblLicenceStatus.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblLicenceStatus.ForeColor = System.Drawing.Color.Red
        Me.lblLicenceStatus.Location = New System.Drawing.Point(2, 0)
        Me.lblLicenceStatus.Name = "lblLicenceStatus"
        Me.lblLicenceStatus.Size = New System.Drawing.Size(306, 20)
        Me.lblLicenceStatus.TabIndex = 59
        Me.lblLicenceStatus.Text = "Champollion 2.0 n'est pas enregistré."
        '
        'lblRemainingCharacters
        '
        Me.lblRemainingCharacters.AutoSize = True
        Me.lblRemainingCharacters.Location = New System.Drawing.Point(230, 263)
        Me.lblRemainingCharacters.Name = "lblRemainingCharacters"
        Me.lblRemainingCharacters.Size = New System.Drawing.Size(98, 13)
        Me.lblRemainingCharacters.TabIndex = 58
        Me.lblRemainingCharacters.Text = "500 signes restants"
        '
        'txtComments
        '
        Me.txtComments.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtComments.Location = New System.Drawing.Point(133, 184)
        Me.txtComments.MaxLength = 500
        Me.txtComments.Multiline = True
        Me.txtComments.Name = "txtComments"
        Me.txtComments.Size = New System.Drawing.Size(351, 75)
        Me.txtComments.TabIndex = 6
        '
        'lblComents
        '
        Me.lblComents.AutoSize = True
        Me.lblComents.Location = New System.Drawing.Point(51, 185)
        Me.lblComents.Name = "lblComents"
        Me.lblComents.Size = New System.Drawing.Size(76, 13)
        Me.lblComents.TabIndex = 57
        Me.lblComents.Text = "Commentaires:"
        '
        'cmbCivility
        '
        Me.cmbCivility.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbCivility.FormattingEnabled = True
        Me.cmbCivility.Items.AddRange(New Object() {"M.", "Mme.", "Mlle."})
        Me.cmbCivility.Location = New System.Drawing.Point(133, 54)
        Me.cmbCivility.Name = "cmbCivility"
        Me.cmbCivility.Size = New System.Drawing.Size(121, 21)
        Me.cmbCivility.TabIndex = 1
        '
        'lblCivility
        '
        Me.lblCivility.AutoSize = True
        Me.lblCivility.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCivility.Location = New System.Drawing.Point(61, 57)
        Me.lblCivility.Name = "lblCivility"
        Me.lblCivility.Size = New System.Drawing.Size(66, 13)
        Me.lblCivility.TabIndex = 36
        Me.lblCivility.Text = "Civilité (*):"
        '
        'pnlSending
        '
        Me.pnlSending.Controls.Add(Me.Label6)
        Me.pnlSending.Controls.Add(Me.ProgressBar1)
        Me.pnlSending.Location = New System.Drawing.Point(498, 232)
        Me.pnlSending.Name = "pnlSending"
        Me.pnlSending.Size = New System.Drawing.Size(489, 164)
        Me.pnlSending.TabIndex = 34
        Me.pnlSending.Visible = False
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(5, 11)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(212, 13)
        Me.Label6.TabIndex = 13
        Me.Label6.Text = "Envoi de la demande de licence en cours..."
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Location = New System.Drawing.Point(8, 30)
        Me.ProgressBar1.MarqueeAnimationSpeed = 25
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(474, 23)
        Me.ProgressBar1.Style = System.Windows.Forms.ProgressBarStyle.Marquee
        Me.ProgressBar1.TabIndex = 0
        Me.ProgressBar1.Value = 100
        '
        'lblMailMismatch
        '
        Me.lblMailMismatch.AutoSize = True
        Me.lblMailMismatch.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMailMismatch.ForeColor = System.Drawing.Color.Red
        Me.lblMailMismatch.Location = New System.Drawing.Point(130, 299)
        Me.lblMailMismatch.Name = "lblMailMismatch"
        Me.lblMailMismatch.Size = New System.Drawing.Size(346, 16)
        Me.lblMailMismatch.TabIndex = 33
        Me.lblMailMismatch.Text = "Les deux adresses E-Mail ne correspondent pas."
        Me.lblMailMismatch.Visible = False
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.ForeColor = System.Drawing.Color.Black
        Me.Label7.Location = New System.Drawing.Point(3, 29)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(276, 13)
        Me.Label7.TabIndex = 14
        Me.Label7.Text = "Les champs marqués d'un astérisque (*) sont obligatoires."
        '
        'txtMailAddressControl
        '
        Me.txtMailAddressControl.Location = New System.Drawing.Point(133, 158)
        Me.txtMailAddressControl.MaxLength = 256
        Me.txtMailAddressControl.Name = "txtMailAddressControl"
        Me.txtMailAddressControl.Size = New System.Drawing.Size(351, 20)
        Me.txtMailAddressControl.TabIndex = 5
        Me.txtMailAddressControl.Visible = False
        '
        'lblMailControl
        '
        Me.lblMailControl.AutoSize = True
        Me.lblMailControl.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMailControl.Location = New System.Drawing.Point(3, 161)
        Me.lblMailControl.Name = "lblMailControl"
        Me.lblMailControl.Size = New System.Drawing.Size(124, 13)
        Me.lblMailControl.TabIndex = 12
        Me.lblMailControl.Text = "Recopier l'E-Mail (*):"
        Me.lblMailControl.Visible = False
        '
        'txtMailAddress
        '
        Me.txtMailAddress.Location = New System.Drawing.Point(133, 133)
        Me.txtMailAddress.MaxLength = 256
        Me.txtMailAddress.Name = "txtMailAddress"
        Me.txtMailAddress.Size = New System.Drawing.Size(351, 20)
        Me.txtMailAddress.TabIndex = 4
        '
        'lblMail
        '
        Me.lblMail.AutoSize = True
        Me.lblMail.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMail.Location = New System.Drawing.Point(64, 136)
        Me.lblMail.Name = "lblMail"
        Me.lblMail.Size = New System.Drawing.Size(63, 13)
        Me.lblMail.TabIndex = 10
        Me.lblMail.Text = "E-Mail (*):"
        '
        'txtSurname
        '
        Me.txtSurname.Location = New System.Drawing.Point(133, 107)
        Me.txtSurname.MaxLength = 256
        Me.txtSurname.Name = "txtSurname"
        Me.txtSurname.Size = New System.Drawing.Size(351, 20)
        Me.txtSurname.TabIndex = 3
        '
        'txtName
        '
        Me.txtName.Location = New System.Drawing.Point(133, 81)
        Me.txtName.MaxLength = 256
        Me.txtName.Name = "txtName"
        Me.txtName.Size = New System.Drawing.Size(351, 20)
        Me.txtName.TabIndex = 2
        '
        'lblSurname
        '
        Me.lblSurname.AutoSize = True
        Me.lblSurname.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSurname.Location = New System.Drawing.Point(57, 110)
        Me.lblSurname.Name = "lblSurname"
        Me.lblSurname.Size = New System.Drawing.Size(70, 13)
        Me.lblSurname.TabIndex = 1
        Me.lblSurname.Text = "Prénom (*):"
        '
        'lblName
        '
        Me.lblName.AutoSize = True
        Me.lblName.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblName.Location = New System.Drawing.Point(74, 84)
        Me.lblName.Name = "lblName"
        Me.lblName.Size = New System.Drawing.Size(53, 13)
        Me.lblName.TabIndex = 0
        Me.lblName.Text = "Nom (*):"
        '
        'btnRequestByMail
        '
        Me.btnRequestByMail.Location = New System.Drawing.Point(6, 318)
        Me.btnRequestByMail.Name = "btnRequestByMail"
        Me.btnRequestByMail.Size = New System.Drawing.Size(161, 35)
        Me.btnRequestByMail.TabIndex = 7
        Me.btnRequestByMail.Text = "Demander ma licence"
        Me.btnRequestByMail.UseVisualStyleBackColor = True
        Me.btnRequestByMail.Visible = False
        '
        'lblMailValidStatus
        '
        Me.lblMailValidStatus.AutoSize = True
        Me.lblMailValidStatus.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMailValidStatus.ForeColor = System.Drawing.Color.Red
        Me.lblMailValidStatus.Location = New System.Drawing.Point(130, 283)
        Me.lblMailValidStatus.Name = "lblMailValidStatus"
        Me.lblMailValidStatus.Size = New System.Drawing.Size(346, 16)
        Me.lblMailValidStatus.TabIndex = 35
        Me.lblMailValidStatus.Text = "Les deux adresses E-Mail ne correspondent pas."
        Me.lblMailValidStatus.Visible = False
        '
        'btnLicenceInput
        '
        Me.btnLicenceInput.Location = New System.Drawing.Point(173, 318)
        Me.btnLicenceInput.Name = "btnLicenceInput"
        Me.btnLicenceInput.Size = New System.Drawing.Size(161, 35)
        Me.btnLicenceInput.TabIndex = 8
        Me.btnLicenceInput.Text = "J'ai reçu ma licence"
        Me.btnLicenceInput.UseVisualStyleBackColor = True
        Me.btnLicenceInput.Visible = False
        '
        'txtHDDKey
        '
        Me.txtHDDKey.Location = New System.Drawing.Point(116, 457)
        Me.txtHDDKey.Name = "txtHDDKey"
        Me.txtHDDKey.ReadOnly = True
        Me.txtHDDKey.Size = New System.Drawing.Size(385, 20)
        Me.txtHDDKey.TabIndex = 9
        Me.txtHDDKey.Visible = False
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(12, 452)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(98, 29)
        Me.btnCancel.TabIndex = 15
        Me.btnCancel.Text = "Fermer"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'dlgLicenceSeek
        '
        Me.dlgLicenceSeek.FileName = "Licence.txt"
        Me.dlgLicenceSeek.Title = "Sélectionnez le fichier de licence"
        '
        'bgwSendMail
        '
        '
        'frmUserRegistration
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(526, 493)
        Me.ControlBox = False
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.pnlInfo)
        Me.Controls.Add(Me.txtHDDKey)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmUserRegistration"
        Me.Text = "Obvevik 1.2 - Enregistrement de l'utilisateur"
        Me.pnlInfo.ResumeLayout(False)
        Me.pnlInfo.PerformLayout()
        Me.pnlKeyInput.ResumeLayout(False)
        Me.pnlKeyInput.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.pnlSending.ResumeLayout(False)
        Me.pnlSending.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents pnlInfo As System.Windows.Forms.Panel
    Friend WithEvents txtHDDKey As System.Windows.Forms.TextBox
    Friend WithEvents txtSurname As System.Windows.Forms.TextBox
    Friend WithEvents txtName As System.Windows.Forms.TextBox
    Friend WithEvents lblSurname As System.Windows.Forms.Label
    Friend WithEvents lblName As System.Windows.Forms.Label
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnLicenceInput As System.Windows.Forms.Button
    Friend WithEvents dlgLicenceSeek As System.Windows.Forms.OpenFileDialog
    Friend WithEvents txtLicence As System.Windows.Forms.RichTextBox
    Friend WithEvents btnRequestByMail As System.Windows.Forms.Button
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents txtMailAddressControl As System.Windows.Forms.TextBox
    Friend WithEvents lblMailControl As System.Windows.Forms.Label
    Friend WithEvents txtMailAddress As System.Windows.Forms.TextBox
    Friend WithEvents lblMail As System.Windows.Forms.Label
    Friend WithEvents lblMailMismatch As System.Windows.Forms.Label
    Friend WithEvents pnlSending As System.Windows.Forms.Panel
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
    Friend WithEvents lblMailValidStatus As System.Windows.Forms.Label
    Friend WithEvents bgwSendMail As System.ComponentModel.BackgroundWorker
    Friend WithEvents cmbCivility As System.Windows.Forms.ComboBox
    Friend WithEvents lblCivility As System.Windows.Forms.Label
    Friend WithEvents txtComments As System.Windows.Forms.TextBox
    Friend WithEvents lblComents As System.Windows.Forms.Label
    Friend WithEvents lblRemainingCharacters As System.Windows.Forms.Label
    Friend WithEvents lblLicenceStatus As System.Windows.Forms.Label
    Friend WithEvents pnlKeyInput As System.Windows.Forms.Panel
    Friend WithEvents btnKeyValidate As System.Windows.Forms.Button
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents txtKey5 As System.Windows.Forms.TextBox
    Friend WithEvents txtKey4 As System.Windows.Forms.TextBox
    Friend WithEvents txtKey3 As System.Windows.Forms.TextBox
    Friend WithEvents txtKey2 As System.Windows.Forms.TextBox
    Friend WithEvents txtKey1 As System.Windows.Forms.TextBox

End Class
