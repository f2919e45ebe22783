Option Explicit On
Option Strict On

Partial Friend Class frmCopySettings
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Holds designer-created components; Dispose releases it only when it is not Nothing, then
    ''' always calls the base Dispose.
    ''' </summary>
    Private components As System.ComponentModel.IContainer
    Friend WithEvents cmdToAll As System.Windows.Forms.Button
    Friend WithEvents cmdToNone As System.Windows.Forms.Button
    Friend WithEvents cmdClose As System.Windows.Forms.Button
    ''' <summary>
    ''' cmdStop and cmdContinue share cmdCopy's location and size and start with Visible False, so
    ''' any of the three can occupy the same spot by toggling Visible.
    ''' </summary>
    Friend WithEvents cmdStop As System.Windows.Forms.Button
    Friend WithEvents cmdContinue As System.Windows.Forms.Button
    Friend WithEvents cmdCopy As System.Windows.Forms.Button
    Friend WithEvents gbFrom As System.Windows.Forms.GroupBox
    Friend WithEvents lblFrom As System.Windows.Forms.Label
    Friend WithEvents gbDest As System.Windows.Forms.GroupBox
    Friend WithEvents clbFrom As System.Windows.Forms.CheckedListBox
    ''' <summary>
    ''' lblMsg has exactly the bounds of gbFrom. It is added to Controls last, which puts it behind
    ''' gbFrom in the z-order, so it is seen only while gbFrom is hidden or after it is brought to
    ''' the front.
    ''' </summary>
    Friend WithEvents lblMsg As System.Windows.Forms.Label
    Friend WithEvents cmdFromAll As System.Windows.Forms.Button
    Friend WithEvents cmdFromNone As System.Windows.Forms.Button
    Friend WithEvents cboMultiSelect As System.Windows.Forms.ComboBox
    Friend WithEvents lblExtra As System.Windows.Forms.Label
    Friend WithEvents lv1 As System.Windows.Forms.ListView

    Private Const SELECT_ALL_VALUE As Integer = -1

    ''' <summary>
    ''' These fields hold column positions within lv1. As Integer fields they start at 0 until
    ''' assigned.
    ''' </summary>
    Private NameCol As Integer
    Private MacCol As Integer
    Private IPCol As Integer
    Private BaseIndexCol As Integer
    Private ItemCol As Integer
    Private TypeDescCol As Integer
    Private CodeCol As Integer
    Private ItemDescCol As Integer
    Private ResultCol As Integer
    Private TypeValCol As Integer
    Private VersCol As Integer
    Private NumChannelsCol As Integer
    Private InputConfigCol As Integer
    Private InputDataCol As Integer
    Private CardTypeCol As Integer
    Private TimeRevCol As Integer


    ''' <summary>
    ''' Created together with the form instance, so it already exists when ScaleControl runs during
    ''' autoscaling and can record the factor there.
    ''' </summary>
    Private m_Scaler As New GuiScaler()

    '----- Variables for Source device
    Private m_MacNum As String
    ''' <summary>
    ''' The fields from here to m_CopyType describe the source device whose settings are copied.
    ''' Only m_VersObj is set in Load, to the default version; the others keep their defaults unless
    ''' assigned through the properties below or elsewhere.
    ''' </summary>
    Private m_BaseIndex As Integer
    Private m_ItemNum As Integer
    Private m_DevType As Integer
    Private m_VersObj As System.Version
    Private m_FeatSet As VoipDeviceInfo.FeatureSet
    Private m_NumChannels As Integer
    Private m_NumRelays As Integer
    Private m_OneWayFlag As Boolean
    Private m_InputConfig As Integer
    Private m_FromConfigStyle As VoipDeviceInfo.DeviceEnums.InputConfigStyles
    Private m_FromUseHuntGroups As Boolean
    Private m_FromHasSerial As Boolean
    Private m_FromHasScope As Boolean
    Private m_FromHasVPH As Boolean
    Private m_CopyType As CopyTypes

    '----- Other Class-wide variables
    Private m_WebPassConfirmed As Boolean
    ''' <summary>
    ''' Together with m_CopyComplete, this decides whether Closing cancels. A close is refused only
    ''' while m_AreCopying is True and m_CopyComplete is False.
    ''' </summary>
    Private m_AreCopying As Boolean
    Private m_CopyComplete As Boolean
    Private m_StopPressed As Boolean
    Private m_ItemDesc As String

    Private m_MultiColumn As Integer
    Private m_SrcPermIndex As Integer
    Private m_DestPermIndex As Integer
    ''' <summary>
    ''' Built in Load as a bold copy of lv1's font. It is replaced on every load, so the previous
    ''' instance is not reused.
    ''' </summary>
    Private m_ResultFont As Font
    Private m_ListSorter As clsListViewSorter
    Private m_ListTracker As clsListItemTracker

    Private copyDeleg As CopyDelegate

    ''' <summary>
    ''' InitializeComponent runs in the constructor, so every control exists before a caller sets
    ''' CopyType, MacNum, BaseIndex or ItemNum and before Load runs.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' components stays Nothing when the designer created no components.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.cmdToAll = New System.Windows.Forms.Button()
        Me.cmdToNone = New System.Windows.Forms.Button()
        Me.cmdClose = New System.Windows.Forms.Button()
        Me.cmdCopy = New System.Windows.Forms.Button()
        Me.cmdStop = New System.Windows.Forms.Button()
        Me.cmdContinue = New System.Windows.Forms.Button()
        Me.gbFrom = New System.Windows.Forms.GroupBox()
        Me.lblExtra = New System.Windows.Forms.Label()
        Me.cmdFromAll = New System.Windows.Forms.Button()
        Me.cmdFromNone = New System.Windows.Forms.Button()
        Me.clbFrom = New System.Windows.Forms.CheckedListBox()
        Me.lblFrom = New System.Windows.Forms.Label()
        Me.gbDest = New System.Windows.Forms.GroupBox()
        Me.lv1 = New System.Windows.Forms.ListView()
        Me.lblMsg = New System.Windows.Forms.Label()
        Me.cboMultiSelect = New System.Windows.Forms.ComboBox()
        Me.gbFrom.SuspendLayout()
        Me.gbDest.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdToAll
        '
        Me.cmdToAll.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cmdToAll.Location = New System.Drawing.Point(264, 499)
        Me.cmdToAll.Name = "cmdToAll"
        Me.cmdToAll.Size = New System.Drawing.Size(75, 23)
        Me.cmdToAll.TabIndex = 3
        Me.cmdToAll.Text = "&All"
        '
        'cmdToNone
        '
        Me.cmdToNone.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cmdToNone.Location = New System.Drawing.Point(345, 499)
        Me.cmdToNone.Name = "cmdToNone"
        Me.cmdToNone.Size = New System.Drawing.Size(75, 23)
        Me.cmdToNone.TabIndex = 4
        Me.cmdToNone.Text = "&None"
        '
        'cmdClose
        '
        Me.cmdClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdClose.Location = New System.Drawing.Point(672, 499)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.Size = New System.Drawing.Size(75, 23)
        Me.cmdClose.TabIndex = 8
        Me.cmdClose.Text = "&Close"
        '
        'cmdCopy
        '
        Me.cmdCopy.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCopy.Location = New System.Drawing.Point(591, 499)
        Me.cmdCopy.Name = "cmdCopy"
        Me.cmdCopy.Size = New System.Drawing.Size(75, 23)
        Me.cmdCopy.TabIndex = 5
        Me.cmdCopy.Text = "Co&py"
        '
        'cmdStop
        '
        Me.cmdStop.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdStop.Location = New System.Drawing.Point(591, 499)
        Me.cmdStop.Name = "cmdStop"
        Me.cmdStop.Size = New System.Drawing.Size(75, 23)
        Me.cmdStop.TabIndex = 6
        Me.cmdStop.Text = "&Stop"
        Me.cmdStop.Visible = False
        '
        'cmdContinue
        '
        Me.cmdContinue.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdContinue.Location = New System.Drawing.Point(591, 499)
        Me.cmdContinue.Name = "cmdContinue"
        Me.cmdContinue.Size = New System.Drawing.Size(75, 23)
        Me.cmdContinue.TabIndex = 7
        Me.cmdContinue.Text = "C&ontinue"
        Me.cmdContinue.Visible = False
        '
        'gbFrom
        '
        Me.gbFrom.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbFrom.Controls.Add(Me.lblExtra)
        Me.gbFrom.Controls.Add(Me.cmdFromAll)
        Me.gbFrom.Controls.Add(Me.cmdFromNone)
        Me.gbFrom.Controls.Add(Me.clbFrom)
        Me.gbFrom.Controls.Add(Me.lblFrom)
        Me.gbFrom.Location = New System.Drawing.Point(13, 16)
        Me.gbFrom.Name = "gbFrom"
        Me.gbFrom.Size = New System.Drawing.Size(748, 144)
        Me.gbFrom.TabIndex = 0
        Me.gbFrom.TabStop = False
        Me.gbFrom.Text = "Copy From"
        '
        'lblExtra
        '
        Me.lblExtra.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblExtra.Location = New System.Drawing.Point(16, 74)
        Me.lblExtra.Name = "lblExtra"
        Me.lblExtra.Size = New System.Drawing.Size(300, 24)
        Me.lblExtra.TabIndex = 1
        Me.lblExtra.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cmdFromAll
        '
        Me.cmdFromAll.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdFromAll.Location = New System.Drawing.Point(684, 45)
        Me.cmdFromAll.Name = "cmdFromAll"
        Me.cmdFromAll.Size = New System.Drawing.Size(54, 23)
        Me.cmdFromAll.TabIndex = 3
        Me.cmdFromAll.Text = "All"
        '
        'cmdFromNone
        '
        Me.cmdFromNone.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdFromNone.Location = New System.Drawing.Point(684, 74)
        Me.cmdFromNone.Name = "cmdFromNone"
        Me.cmdFromNone.Size = New System.Drawing.Size(54, 23)
        Me.cmdFromNone.TabIndex = 4
        Me.cmdFromNone.Text = "None"
        '
        'clbFrom
        '
        Me.clbFrom.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.clbFrom.CheckOnClick = True
        Me.clbFrom.Location = New System.Drawing.Point(330, 19)
        Me.clbFrom.MultiColumn = True
        Me.clbFrom.Name = "clbFrom"
        Me.clbFrom.Size = New System.Drawing.Size(346, 109)
        Me.clbFrom.TabIndex = 2
        '
        'lblFrom
        '
        Me.lblFrom.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblFrom.Location = New System.Drawing.Point(16, 45)
        Me.lblFrom.Name = "lblFrom"
        Me.lblFrom.Size = New System.Drawing.Size(300, 24)
        Me.lblFrom.TabIndex = 0
        Me.lblFrom.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'gbDest
        '
        Me.gbDest.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbDest.Controls.Add(Me.lv1)
        Me.gbDest.Location = New System.Drawing.Point(13, 172)
        Me.gbDest.Name = "gbDest"
        Me.gbDest.Size = New System.Drawing.Size(748, 314)
        Me.gbDest.TabIndex = 1
        Me.gbDest.TabStop = False
        Me.gbDest.Text = "Copy To"
        '
        'lv1
        '
        Me.lv1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lv1.CheckBoxes = True
        Me.lv1.FullRowSelect = True
        Me.lv1.HideSelection = False
        Me.lv1.Location = New System.Drawing.Point(16, 28)
        Me.lv1.Name = "lv1"
        Me.lv1.Size = New System.Drawing.Size(716, 266)
        Me.lv1.TabIndex = 0
        Me.lv1.UseCompatibleStateImageBehavior = False
        Me.lv1.View = System.Windows.Forms.View.Details
        '
        'lblMsg
        '
        Me.lblMsg.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblMsg.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblMsg.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMsg.Location = New System.Drawing.Point(13, 16)
        Me.lblMsg.Name = "lblMsg"
        Me.lblMsg.Padding = New System.Windows.Forms.Padding(25)
        Me.lblMsg.Size = New System.Drawing.Size(748, 144)
        Me.lblMsg.TabIndex = 9
        Me.lblMsg.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'cboMultiSelect
        '
        Me.cboMultiSelect.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cboMultiSelect.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboMultiSelect.FormattingEnabled = True
        Me.cboMultiSelect.Location = New System.Drawing.Point(29, 500)
        Me.cboMultiSelect.Name = "cboMultiSelect"
        Me.cboMultiSelect.Size = New System.Drawing.Size(229, 21)
        Me.cboMultiSelect.TabIndex = 2
        '
        'frmCopySettings
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(774, 538)
        Me.Controls.Add(Me.cboMultiSelect)
        Me.Controls.Add(Me.gbDest)
        Me.Controls.Add(Me.cmdToAll)
        Me.Controls.Add(Me.cmdToNone)
        Me.Controls.Add(Me.cmdClose)
        Me.Controls.Add(Me.cmdCopy)
        Me.Controls.Add(Me.cmdStop)
        Me.Controls.Add(Me.cmdContinue)
        Me.Controls.Add(Me.gbFrom)
        Me.Controls.Add(Me.lblMsg)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmCopySettings"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Copy Settings"
        Me.gbFrom.ResumeLayout(False)
        Me.gbDest.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    ''' <summary>
    ''' The base class scales the controls first. The factor is then kept in m_Scaler, and the list
    ''' view's column widths are scaled by hand because autoscaling does not resize ListView
    ''' columns. Errors are only traced, so a failure here leaves the layout unscaled without
    ''' stopping the form.
    ''' </summary>
    Protected Overrides Sub ScaleControl(factor As System.Drawing.SizeF, specified As System.Windows.Forms.BoundsSpecified)
        Try
            MyBase.ScaleControl(factor, specified)
            m_Scaler.AdjustCurrentFactor(factor)
            GuiScaler.ScaleListViewColumns(lv1, factor)

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub frmCopySettings_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' This is reset on every load, so a confirmation from an earlier showing does not
            ' carry over.
            m_WebPassConfirmed = False
            ' The wait cursor stays until the Finally block calls SetEnvironmentNormal, even when
            ' InitFromDevice or the fallback throws.
            Cursor = Cursors.WaitCursor
            Me.Icon = My.Resources.BoxGray

            ' This gives m_VersObj a default version before InitFromDevice runs, so it is not
            ' Nothing when the source device is read.
            m_VersObj = VoipDeviceInfo.VersFuncs.DefaultVersion()

            m_ListSorter = New clsListViewSorter
            ' The tracker is bound to lv1 here, after InitializeComponent has created the list,
            ' and before SetDestList fills it.
            m_ListTracker = New clsListItemTracker(lv1)
            ' These start at -1 and keep that value until they are assigned elsewhere.
            m_MultiColumn = -1
            m_SrcPermIndex = -1
            m_DestPermIndex = -1

            ' The result font is derived from lv1's current font, so it matches the list's
            ' typeface in bold.
            m_ResultFont = New Font(lv1.Font, FontStyle.Bold)

            ' lblExtra is hidden on every load. Code that shows it must set Visible again after
            ' this point.
            lblExtra.Visible = False

            ' The source values and the destination list are filled only when InitFromDevice
            ' succeeds. Otherwise the device-type fallback runs instead.
            If InitFromDevice() = True Then
                SetFromValues()
                SetDestList()
            Else
                FillAvailDevTypes(Nothing, False)
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            ' This runs whether loading succeeds or throws, after the wait cursor was set above.
            SetEnvironmentNormal()
        End Try
    End Sub

    Private Sub frmCopySettings_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        Try
            ' Closing is refused while a copy is running and not yet complete, so the window
            ' cannot be closed in the middle of a copy. Both flags are tested; m_AreCopying alone
            ' does not block it.
            If m_AreCopying = True And m_CopyComplete = False Then
                ' Setting Cancel keeps the form open. No message is shown here, so the close
                ' request is ignored without any feedback.
                e.Cancel = True
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Public Property CopyType() As CopyTypes
        Get
            Return m_CopyType
        End Get
        Set(ByVal value As CopyTypes)
            ' Stored unchecked; no validation or UI update happens on assignment.
            m_CopyType = value
        End Set
    End Property

    Public Property MacNum() As String
        Get
            Return m_MacNum
        End Get
        Set(ByVal value As String)
            ' Stored as given. Nothing or an empty string is not rejected here.
            m_MacNum = value
        End Set
    End Property

    Public Property BaseIndex() As Integer
        Get
            Return m_BaseIndex
        End Get
        Set(ByVal value As Integer)
            ' Stored without range checks, so negative values are kept as they are.
            m_BaseIndex = value

        End Set
    End Property

    Public Property ItemNum() As Integer
        Get
            Return m_ItemNum
        End Get
        Set(ByVal value As Integer)
            ' Stored without range checks, like BaseIndex.
            m_ItemNum = value

        End Set
    End Property

End Class
