Namespace Contacts
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ContactControl
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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
        Me.gbTech = New System.Windows.Forms.GroupBox()
        Me.lblTechMobile = New System.Windows.Forms.Label()
        Me.txtTechMobile = New System.Windows.Forms.TextBox()
        Me.txtTechMail = New System.Windows.Forms.TextBox()
        Me.lblTechMail = New System.Windows.Forms.Label()
        Me.txtTechPhone = New System.Windows.Forms.TextBox()
        Me.lblTechPhone = New System.Windows.Forms.Label()
        Me.txtTechName = New System.Windows.Forms.TextBox()
        Me.lblTechName = New System.Windows.Forms.Label()
        Me.gbBusiness = New System.Windows.Forms.GroupBox()
        Me.lblBusMobile = New System.Windows.Forms.Label()
        Me.txtBusMobile = New System.Windows.Forms.TextBox()
        Me.txtBusMail = New System.Windows.Forms.TextBox()
        Me.lblBusMail = New System.Windows.Forms.Label()
        Me.txtBusPhone = New System.Windows.Forms.TextBox()
        Me.lblBusPhone = New System.Windows.Forms.Label()
        Me.txtBusName = New System.Windows.Forms.TextBox()
        Me.lblBusName = New System.Windows.Forms.Label()
        Me.gbCompany = New System.Windows.Forms.GroupBox()
        Me.txtWebsite = New System.Windows.Forms.TextBox()
        Me.lblWebsite = New System.Windows.Forms.Label()
        Me.txtMainMail = New System.Windows.Forms.TextBox()
        Me.lblMainMail = New System.Windows.Forms.Label()
        Me.txtMainPhone = New System.Windows.Forms.TextBox()
        Me.lblMainPhone = New System.Windows.Forms.Label()
        Me.txtZipCode = New System.Windows.Forms.TextBox()
        Me.lblZipCode = New System.Windows.Forms.Label()
        Me.txtCountry = New System.Windows.Forms.TextBox()
        Me.lblCountry = New System.Windows.Forms.Label()
        Me.txtState = New System.Windows.Forms.TextBox()
        Me.lblState = New System.Windows.Forms.Label()
        Me.txtCity = New System.Windows.Forms.TextBox()
        Me.lblCity = New System.Windows.Forms.Label()
        Me.txtAddr3 = New System.Windows.Forms.TextBox()
        Me.lblAddr3 = New System.Windows.Forms.Label()
        Me.txtAddr2 = New System.Windows.Forms.TextBox()
        Me.lblAddr2 = New System.Windows.Forms.Label()
        Me.txtAddr1 = New System.Windows.Forms.TextBox()
        Me.lblAddr1 = New System.Windows.Forms.Label()
        Me.txtCompany = New System.Windows.Forms.TextBox()
        Me.lblCompany = New System.Windows.Forms.Label()
        Me.gbTech.SuspendLayout()
        Me.gbBusiness.SuspendLayout()
        Me.gbCompany.SuspendLayout()
        Me.SuspendLayout()
        '
        'gbTech
        '
        Me.gbTech.Controls.Add(Me.lblTechMobile)
        Me.gbTech.Controls.Add(Me.txtTechMobile)
        Me.gbTech.Controls.Add(Me.txtTechMail)
        Me.gbTech.Controls.Add(Me.lblTechMail)
        Me.gbTech.Controls.Add(Me.txtTechPhone)
        Me.gbTech.Controls.Add(Me.lblTechPhone)
        Me.gbTech.Controls.Add(Me.txtTechName)
        Me.gbTech.Controls.Add(Me.lblTechName)
        Me.gbTech.Location = New System.Drawing.Point(390, 181)
        Me.gbTech.Name = "gbTech"
        Me.gbTech.Size = New System.Drawing.Size(319, 158)
        Me.gbTech.TabIndex = 2
        Me.gbTech.TabStop = False
        Me.gbTech.Text = "Tech Contact"
        '
        'lblTechMobile
        '
        Me.lblTechMobile.AutoSize = True
        Me.lblTechMobile.Location = New System.Drawing.Point(12, 90)
        Me.lblTechMobile.Name = "lblTechMobile"
        Me.lblTechMobile.Size = New System.Drawing.Size(41, 13)
        Me.lblTechMobile.TabIndex = 6
        Me.lblTechMobile.Text = "Mobile:"
        '
        'txtTechMobile
        '
        Me.txtTechMobile.Location = New System.Drawing.Point(75, 86)
        Me.txtTechMobile.Name = "txtTechMobile"
        Me.txtTechMobile.Size = New System.Drawing.Size(224, 20)
        Me.txtTechMobile.TabIndex = 2
        '
        'txtTechMail
        '
        Me.txtTechMail.Location = New System.Drawing.Point(75, 112)
        Me.txtTechMail.Name = "txtTechMail"
        Me.txtTechMail.Size = New System.Drawing.Size(224, 20)
        Me.txtTechMail.TabIndex = 3
        '
        'lblTechMail
        '
        Me.lblTechMail.AutoSize = True
        Me.lblTechMail.Location = New System.Drawing.Point(12, 116)
        Me.lblTechMail.Name = "lblTechMail"
        Me.lblTechMail.Size = New System.Drawing.Size(38, 13)
        Me.lblTechMail.TabIndex = 7
        Me.lblTechMail.Text = "E-mail:"
        '
        'txtTechPhone
        '
        Me.txtTechPhone.Location = New System.Drawing.Point(75, 60)
        Me.txtTechPhone.Name = "txtTechPhone"
        Me.txtTechPhone.Size = New System.Drawing.Size(224, 20)
        Me.txtTechPhone.TabIndex = 1
        '
        'lblTechPhone
        '
        Me.lblTechPhone.AutoSize = True
        Me.lblTechPhone.Location = New System.Drawing.Point(12, 64)
        Me.lblTechPhone.Name = "lblTechPhone"
        Me.lblTechPhone.Size = New System.Drawing.Size(41, 13)
        Me.lblTechPhone.TabIndex = 5
        Me.lblTechPhone.Text = "Phone:"
        '
        'txtTechName
        '
        Me.txtTechName.Location = New System.Drawing.Point(75, 34)
        Me.txtTechName.Name = "txtTechName"
        Me.txtTechName.Size = New System.Drawing.Size(224, 20)
        Me.txtTechName.TabIndex = 0
        '
        'lblTechName
        '
        Me.lblTechName.AutoSize = True
        Me.lblTechName.Location = New System.Drawing.Point(12, 38)
        Me.lblTechName.Name = "lblTechName"
        Me.lblTechName.Size = New System.Drawing.Size(38, 13)
        Me.lblTechName.TabIndex = 4
        Me.lblTechName.Text = "Name:"
        '
        'gbBusiness
        '
        Me.gbBusiness.Controls.Add(Me.lblBusMobile)
        Me.gbBusiness.Controls.Add(Me.txtBusMobile)
        Me.gbBusiness.Controls.Add(Me.txtBusMail)
        Me.gbBusiness.Controls.Add(Me.lblBusMail)
        Me.gbBusiness.Controls.Add(Me.txtBusPhone)
        Me.gbBusiness.Controls.Add(Me.lblBusPhone)
        Me.gbBusiness.Controls.Add(Me.txtBusName)
        Me.gbBusiness.Controls.Add(Me.lblBusName)
        Me.gbBusiness.Location = New System.Drawing.Point(390, 0)
        Me.gbBusiness.Name = "gbBusiness"
        Me.gbBusiness.Size = New System.Drawing.Size(319, 158)
        Me.gbBusiness.TabIndex = 1
        Me.gbBusiness.TabStop = False
        Me.gbBusiness.Text = "Business Contact"
        '
        'lblBusMobile
        '
        Me.lblBusMobile.AutoSize = True
        Me.lblBusMobile.Location = New System.Drawing.Point(12, 90)
        Me.lblBusMobile.Name = "lblBusMobile"
        Me.lblBusMobile.Size = New System.Drawing.Size(41, 13)
        Me.lblBusMobile.TabIndex = 6
        Me.lblBusMobile.Text = "Mobile:"
        '
        'txtBusMobile
        '
        Me.txtBusMobile.Location = New System.Drawing.Point(75, 86)
        Me.txtBusMobile.Name = "txtBusMobile"
        Me.txtBusMobile.Size = New System.Drawing.Size(224, 20)
        Me.txtBusMobile.TabIndex = 2
        '
        'txtBusMail
        '
        Me.txtBusMail.Location = New System.Drawing.Point(75, 112)
        Me.txtBusMail.Name = "txtBusMail"
        Me.txtBusMail.Size = New System.Drawing.Size(224, 20)
        Me.txtBusMail.TabIndex = 3
        '
        'lblBusMail
        '
        Me.lblBusMail.AutoSize = True
        Me.lblBusMail.Location = New System.Drawing.Point(12, 116)
        Me.lblBusMail.Name = "lblBusMail"
        Me.lblBusMail.Size = New System.Drawing.Size(38, 13)
        Me.lblBusMail.TabIndex = 7
        Me.lblBusMail.Text = "E-mail:"
        '
        'txtBusPhone
        '
        Me.txtBusPhone.Location = New System.Drawing.Point(75, 60)
        Me.txtBusPhone.Name = "txtBusPhone"
        Me.txtBusPhone.Size = New System.Drawing.Size(224, 20)
        Me.txtBusPhone.TabIndex = 1
        '
        'lblBusPhone
        '
        Me.lblBusPhone.AutoSize = True
        Me.lblBusPhone.Location = New System.Drawing.Point(12, 64)
        Me.lblBusPhone.Name = "lblBusPhone"
        Me.lblBusPhone.Size = New System.Drawing.Size(41, 13)
        Me.lblBusPhone.TabIndex = 5
        Me.lblBusPhone.Text = "Phone:"
        '
        'txtBusName
        '
        Me.txtBusName.Location = New System.Drawing.Point(75, 34)
        Me.txtBusName.Name = "txtBusName"
        Me.txtBusName.Size = New System.Drawing.Size(224, 20)
        Me.txtBusName.TabIndex = 0
        '
        'lblBusName
        '
        Me.lblBusName.AutoSize = True
        Me.lblBusName.Location = New System.Drawing.Point(12, 38)
        Me.lblBusName.Name = "lblBusName"
        Me.lblBusName.Size = New System.Drawing.Size(38, 13)
        Me.lblBusName.TabIndex = 4
        Me.lblBusName.Text = "Name:"
        '
        'gbCompany
        '
        Me.gbCompany.Controls.Add(Me.txtWebsite)
        Me.gbCompany.Controls.Add(Me.lblWebsite)
        Me.gbCompany.Controls.Add(Me.txtMainMail)
        Me.gbCompany.Controls.Add(Me.lblMainMail)
        Me.gbCompany.Controls.Add(Me.txtMainPhone)
        Me.gbCompany.Controls.Add(Me.lblMainPhone)
        Me.gbCompany.Controls.Add(Me.lblZipCode)
        Me.gbCompany.Controls.Add(Me.txtCountry)
        Me.gbCompany.Controls.Add(Me.lblCountry)
        Me.gbCompany.Controls.Add(Me.txtState)
        Me.gbCompany.Controls.Add(Me.lblState)
        Me.gbCompany.Controls.Add(Me.txtCity)
        Me.gbCompany.Controls.Add(Me.lblCity)
        Me.gbCompany.Controls.Add(Me.txtAddr3)
        Me.gbCompany.Controls.Add(Me.lblAddr3)
        Me.gbCompany.Controls.Add(Me.txtAddr2)
        Me.gbCompany.Controls.Add(Me.lblAddr2)
        Me.gbCompany.Controls.Add(Me.txtAddr1)
        Me.gbCompany.Controls.Add(Me.lblAddr1)
        Me.gbCompany.Controls.Add(Me.txtCompany)
        Me.gbCompany.Controls.Add(Me.lblCompany)
        Me.gbCompany.Controls.Add(Me.txtZipCode)
        Me.gbCompany.Location = New System.Drawing.Point(0, 0)
        Me.gbCompany.Name = "gbCompany"
        Me.gbCompany.Size = New System.Drawing.Size(373, 339)
        Me.gbCompany.TabIndex = 0
        Me.gbCompany.TabStop = False
        Me.gbCompany.Text = "Company Information"
        '
        'txtWebsite
        '
        Me.txtWebsite.Location = New System.Drawing.Point(116, 294)
        Me.txtWebsite.Name = "txtWebsite"
        Me.txtWebsite.Size = New System.Drawing.Size(240, 20)
        Me.txtWebsite.TabIndex = 10
        '
        'lblWebsite
        '
        Me.lblWebsite.AutoSize = True
        Me.lblWebsite.Location = New System.Drawing.Point(12, 298)
        Me.lblWebsite.Name = "lblWebsite"
        Me.lblWebsite.Size = New System.Drawing.Size(49, 13)
        Me.lblWebsite.TabIndex = 21
        Me.lblWebsite.Text = "Website:"
        '
        'txtMainMail
        '
        Me.txtMainMail.Location = New System.Drawing.Point(116, 268)
        Me.txtMainMail.Name = "txtMainMail"
        Me.txtMainMail.Size = New System.Drawing.Size(240, 20)
        Me.txtMainMail.TabIndex = 9
        '
        'lblMainMail
        '
        Me.lblMainMail.AutoSize = True
        Me.lblMainMail.Location = New System.Drawing.Point(12, 272)
        Me.lblMainMail.Name = "lblMainMail"
        Me.lblMainMail.Size = New System.Drawing.Size(45, 13)
        Me.lblMainMail.TabIndex = 20
        Me.lblMainMail.Text = "* E-mail:"
        '
        'txtMainPhone
        '
        Me.txtMainPhone.Location = New System.Drawing.Point(116, 242)
        Me.txtMainPhone.Name = "txtMainPhone"
        Me.txtMainPhone.Size = New System.Drawing.Size(240, 20)
        Me.txtMainPhone.TabIndex = 8
        '
        'lblMainPhone
        '
        Me.lblMainPhone.AutoSize = True
        Me.lblMainPhone.Location = New System.Drawing.Point(12, 246)
        Me.lblMainPhone.Name = "lblMainPhone"
        Me.lblMainPhone.Size = New System.Drawing.Size(48, 13)
        Me.lblMainPhone.TabIndex = 19
        Me.lblMainPhone.Text = "* Phone:"
        '
        'txtZipCode
        '
        Me.txtZipCode.Location = New System.Drawing.Point(116, 190)
        Me.txtZipCode.Name = "txtZipCode"
        Me.txtZipCode.Size = New System.Drawing.Size(240, 20)
        Me.txtZipCode.TabIndex = 6
        '
        'lblZipCode
        '
        Me.lblZipCode.AutoSize = True
        Me.lblZipCode.Location = New System.Drawing.Point(12, 194)
        Me.lblZipCode.Name = "lblZipCode"
        Me.lblZipCode.Size = New System.Drawing.Size(53, 13)
        Me.lblZipCode.TabIndex = 17
        Me.lblZipCode.Text = "Zip Code:"
        '
        'txtCountry
        '
        Me.txtCountry.Location = New System.Drawing.Point(116, 216)
        Me.txtCountry.Name = "txtCountry"
        Me.txtCountry.Size = New System.Drawing.Size(240, 20)
        Me.txtCountry.TabIndex = 7
        '
        'lblCountry
        '
        Me.lblCountry.AutoSize = True
        Me.lblCountry.Location = New System.Drawing.Point(12, 220)
        Me.lblCountry.Name = "lblCountry"
        Me.lblCountry.Size = New System.Drawing.Size(46, 13)
        Me.lblCountry.TabIndex = 18
        Me.lblCountry.Text = "Country:"
        '
        'txtState
        '
        Me.txtState.Location = New System.Drawing.Point(116, 164)
        Me.txtState.Name = "txtState"
        Me.txtState.Size = New System.Drawing.Size(240, 20)
        Me.txtState.TabIndex = 5
        '
        'lblState
        '
        Me.lblState.AutoSize = True
        Me.lblState.Location = New System.Drawing.Point(12, 168)
        Me.lblState.Name = "lblState"
        Me.lblState.Size = New System.Drawing.Size(42, 13)
        Me.lblState.TabIndex = 16
        Me.lblState.Text = "* State:"
        '
        'txtCity
        '
        Me.txtCity.Location = New System.Drawing.Point(116, 138)
        Me.txtCity.Name = "txtCity"
        Me.txtCity.Size = New System.Drawing.Size(240, 20)
        Me.txtCity.TabIndex = 4
        '
        'lblCity
        '
        Me.lblCity.AutoSize = True
        Me.lblCity.Location = New System.Drawing.Point(12, 142)
        Me.lblCity.Name = "lblCity"
        Me.lblCity.Size = New System.Drawing.Size(34, 13)
        Me.lblCity.TabIndex = 15
        Me.lblCity.Text = "* City:"
        '
        'txtAddr3
        '
        Me.txtAddr3.Location = New System.Drawing.Point(116, 112)
        Me.txtAddr3.Name = "txtAddr3"
        Me.txtAddr3.Size = New System.Drawing.Size(240, 20)
        Me.txtAddr3.TabIndex = 3
        '
        'lblAddr3
        '
        Me.lblAddr3.AutoSize = True
        Me.lblAddr3.Location = New System.Drawing.Point(12, 116)
        Me.lblAddr3.Name = "lblAddr3"
        Me.lblAddr3.Size = New System.Drawing.Size(57, 13)
        Me.lblAddr3.TabIndex = 14
        Me.lblAddr3.Text = "Address 3:"
        '
        'txtAddr2
        '
        Me.txtAddr2.Location = New System.Drawing.Point(116, 86)
        Me.txtAddr2.Name = "txtAddr2"
        Me.txtAddr2.Size = New System.Drawing.Size(240, 20)
        Me.txtAddr2.TabIndex = 2
        '
        'lblAddr2
        '
        Me.lblAddr2.AutoSize = True
        Me.lblAddr2.Location = New System.Drawing.Point(12, 90)
        Me.lblAddr2.Name = "lblAddr2"
        Me.lblAddr2.Size = New System.Drawing.Size(57, 13)
        Me.lblAddr2.TabIndex = 13
        Me.lblAddr2.Text = "Address 2:"
        '
        'txtAddr1
        '
        Me.txtAddr1.Location = New System.Drawing.Point(116, 60)
        Me.txtAddr1.Name = "txtAddr1"
        Me.txtAddr1.Size = New System.Drawing.Size(240, 20)
        Me.txtAddr1.TabIndex = 1
        '
        'lblAddr1
        '
        Me.lblAddr1.AutoSize = True
        Me.lblAddr1.Location = New System.Drawing.Point(12, 64)
        Me.lblAddr1.Name = "lblAddr1"
        Me.lblAddr1.Size = New System.Drawing.Size(57, 13)
        Me.lblAddr1.TabIndex = 12
        Me.lblAddr1.Text = "Address 1:"
        '
        'txtCompany
        '
        Me.txtCompany.Location = New System.Drawing.Point(116, 34)
        Me.txtCompany.Name = "txtCompany"
        Me.txtCompany.Size = New System.Drawing.Size(240, 20)
        Me.txtCompany.TabIndex = 0
        '
        'lblCompany
        '
        Me.lblCompany.AutoSize = True
        Me.lblCompany.Location = New System.Drawing.Point(12, 38)
        Me.lblCompany.Name = "lblCompany"
        Me.lblCompany.Size = New System.Drawing.Size(61, 13)
        Me.lblCompany.TabIndex = 11
        Me.lblCompany.Text = "* Company:"
        '
        'ContactControl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.gbTech)
        Me.Controls.Add(Me.gbBusiness)
        Me.Controls.Add(Me.gbCompany)
        Me.Name = "ContactControl"
        Me.Size = New System.Drawing.Size(709, 339)
        Me.gbTech.ResumeLayout(False)
        Me.gbTech.PerformLayout()
        Me.gbBusiness.ResumeLayout(False)
        Me.gbBusiness.PerformLayout()
        Me.gbCompany.ResumeLayout(False)
        Me.gbCompany.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents gbTech As System.Windows.Forms.GroupBox
    Friend WithEvents lblTechMobile As System.Windows.Forms.Label
    Friend WithEvents txtTechMobile As System.Windows.Forms.TextBox
    Friend WithEvents txtTechMail As System.Windows.Forms.TextBox
    Friend WithEvents lblTechMail As System.Windows.Forms.Label
    Friend WithEvents txtTechPhone As System.Windows.Forms.TextBox
    Friend WithEvents lblTechPhone As System.Windows.Forms.Label
    Friend WithEvents txtTechName As System.Windows.Forms.TextBox
    Friend WithEvents lblTechName As System.Windows.Forms.Label
    Friend WithEvents gbBusiness As System.Windows.Forms.GroupBox
    Friend WithEvents lblBusMobile As System.Windows.Forms.Label
    Friend WithEvents txtBusMobile As System.Windows.Forms.TextBox
    Friend WithEvents txtBusMail As System.Windows.Forms.TextBox
    Friend WithEvents lblBusMail As System.Windows.Forms.Label
    Friend WithEvents txtBusPhone As System.Windows.Forms.TextBox
    Friend WithEvents lblBusPhone As System.Windows.Forms.Label
    Friend WithEvents txtBusName As System.Windows.Forms.TextBox
    Friend WithEvents lblBusName As System.Windows.Forms.Label
    Friend WithEvents gbCompany As System.Windows.Forms.GroupBox
    Friend WithEvents txtWebsite As System.Windows.Forms.TextBox
    Friend WithEvents lblWebsite As System.Windows.Forms.Label
    Friend WithEvents txtMainMail As System.Windows.Forms.TextBox
    Friend WithEvents lblMainMail As System.Windows.Forms.Label
    Friend WithEvents txtMainPhone As System.Windows.Forms.TextBox
    Friend WithEvents lblMainPhone As System.Windows.Forms.Label
    Friend WithEvents txtZipCode As System.Windows.Forms.TextBox
    Friend WithEvents lblZipCode As System.Windows.Forms.Label
    Friend WithEvents txtCountry As System.Windows.Forms.TextBox
    Friend WithEvents lblCountry As System.Windows.Forms.Label
    Friend WithEvents txtState As System.Windows.Forms.TextBox
    Friend WithEvents lblState As System.Windows.Forms.Label
    Friend WithEvents txtCity As System.Windows.Forms.TextBox
    Friend WithEvents lblCity As System.Windows.Forms.Label
    Friend WithEvents txtAddr3 As System.Windows.Forms.TextBox
    Friend WithEvents lblAddr3 As System.Windows.Forms.Label
    Friend WithEvents txtAddr2 As System.Windows.Forms.TextBox
    Friend WithEvents lblAddr2 As System.Windows.Forms.Label
    Friend WithEvents txtAddr1 As System.Windows.Forms.TextBox
    Friend WithEvents lblAddr1 As System.Windows.Forms.Label
    Friend WithEvents txtCompany As System.Windows.Forms.TextBox
    Friend WithEvents lblCompany As System.Windows.Forms.Label

End Class
End Namespace
