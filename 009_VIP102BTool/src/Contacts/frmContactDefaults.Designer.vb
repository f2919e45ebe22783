Namespace Contacts
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmContactDefaults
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
        Me.lblContractor = New System.Windows.Forms.Label()
        Me.cboContractor = New System.Windows.Forms.ComboBox()
        Me.lblCustomer = New System.Windows.Forms.Label()
        Me.cboCustomer = New System.Windows.Forms.ComboBox()
        Me.lblSupport = New System.Windows.Forms.Label()
        Me.cboSupport = New System.Windows.Forms.ComboBox()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'lblContractor
        '
        Me.lblContractor.Location = New System.Drawing.Point(12, 18)
        Me.lblContractor.Name = "lblContractor"
        Me.lblContractor.Size = New System.Drawing.Size(110, 20)
        Me.lblContractor.TabIndex = 6
        Me.lblContractor.Text = "Default Contractor:"
        Me.lblContractor.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cboContractor
        '
        Me.cboContractor.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboContractor.Location = New System.Drawing.Point(128, 18)
        Me.cboContractor.Name = "cboContractor"
        Me.cboContractor.Size = New System.Drawing.Size(250, 21)
        Me.cboContractor.TabIndex = 0
        '
        'lblCustomer
        '
        Me.lblCustomer.Location = New System.Drawing.Point(12, 50)
        Me.lblCustomer.Name = "lblCustomer"
        Me.lblCustomer.Size = New System.Drawing.Size(110, 20)
        Me.lblCustomer.TabIndex = 7
        Me.lblCustomer.Text = "Default Customer:"
        Me.lblCustomer.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cboCustomer
        '
        Me.cboCustomer.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboCustomer.Location = New System.Drawing.Point(128, 50)
        Me.cboCustomer.Name = "cboCustomer"
        Me.cboCustomer.Size = New System.Drawing.Size(250, 21)
        Me.cboCustomer.TabIndex = 1
        '
        'lblSupport
        '
        Me.lblSupport.Location = New System.Drawing.Point(12, 82)
        Me.lblSupport.Name = "lblSupport"
        Me.lblSupport.Size = New System.Drawing.Size(110, 20)
        Me.lblSupport.TabIndex = 8
        Me.lblSupport.Text = "Default Support:"
        Me.lblSupport.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cboSupport
        '
        Me.cboSupport.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboSupport.Location = New System.Drawing.Point(128, 82)
        Me.cboSupport.Name = "cboSupport"
        Me.cboSupport.Size = New System.Drawing.Size(250, 21)
        Me.cboSupport.TabIndex = 2
        '
        'cmdOK
        '
        Me.cmdOK.Location = New System.Drawing.Point(222, 122)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(75, 23)
        Me.cmdOK.TabIndex = 3
        Me.cmdOK.Text = "OK"
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(303, 122)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(75, 23)
        Me.cmdCancel.TabIndex = 4
        Me.cmdCancel.Text = "Cancel"
        '
        'frmContactDefaults
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(390, 157)
        Me.Controls.Add(Me.lblContractor)
        Me.Controls.Add(Me.cboContractor)
        Me.Controls.Add(Me.lblCustomer)
        Me.Controls.Add(Me.cboCustomer)
        Me.Controls.Add(Me.lblSupport)
        Me.Controls.Add(Me.cboSupport)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.cmdCancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmContactDefaults"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Default Contacts"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lblContractor As System.Windows.Forms.Label
    Friend WithEvents cboContractor As System.Windows.Forms.ComboBox
    Friend WithEvents lblCustomer As System.Windows.Forms.Label
    Friend WithEvents cboCustomer As System.Windows.Forms.ComboBox
    Friend WithEvents lblSupport As System.Windows.Forms.Label
    Friend WithEvents cboSupport As System.Windows.Forms.ComboBox
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
End Class
End Namespace
