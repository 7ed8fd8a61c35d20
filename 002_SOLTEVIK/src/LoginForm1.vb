' A dialog that collects connection settings: a connection type, a server, a user name, a domain,
' a device ID and two passwords. The constructor fills the combo box and loads saved values into
' the controls, and the change handlers keep the OK button enabled only when the chosen type's
' required fields are filled. OK writes the values back, and the Shared properties let callers
' read them after the dialog closes. Passwords are kept only in Shared fields for the life of the
' process; the other values persist through My.Settings.
Imports System.Windows.Forms
Imports Microsoft.Xrm.Tooling.Connector

Public Class LoginForm1

    ''' <summary>
    ''' Passwords are never written to My.Settings, so they are empty again after a restart but
    ''' survive between dialog openings in the same process.
    ''' </summary>
    Shared _password As String = ""
    Shared _devicepassword As String = ""
    Shared ReadOnly Property conType As ConnectionType
        Get
            Return CType(My.Settings.conType, ConnectionType)
        End Get
    End Property
    Shared ReadOnly Property server As String
        Get
            Return My.Settings.server
        End Get
    End Property
    Shared ReadOnly Property username As String
        Get
            Return My.Settings.username
        End Get
    End Property
    Shared ReadOnly Property password As String
        Get
            Return _password
        End Get
    End Property
    Shared ReadOnly Property deviceid As String
        Get
            Return My.Settings.deviceID
        End Get
    End Property

    Shared ReadOnly Property devicepassword As String
        Get
            Return _devicepassword
        End Get
    End Property
    Shared ReadOnly Property domain As String
        Get
            Return My.Settings.domain
        End Get
    End Property

    ''' <summary>
    ''' Chooses the required fields by the combo index read as a ConnectionType. For example,
    ''' OnPremisesWin with server "x" and an empty user name returns True. An index of -1 or any
    ''' unknown value falls to False, which keeps OK disabled.
    ''' </summary>
    Private Function _requiredFieldFilled() As Boolean
        Select Case ComboBox1.SelectedIndex
            Case ConnectionType.Online365
                Return (0 < Me.txtboxServer.Text.Length) And (0 < Me.txtboxUserName.Text.Length) And (0 < Me.txtboxPsw.Text.Length)
            Case ConnectionType.OnPremises
                Return (0 < Me.txtboxServer.Text.Length) And (0 < Me.txtboxUserName.Text.Length) And (0 < Me.txtboxPsw.Text.Length) And (0 < Me.txtboxDom.Text.Length)
            Case ConnectionType.OnPremisesWin
                Return (0 < Me.txtboxServer.Text.Length)
            Case ConnectionType.OnPremisesIFD
                Return (0 < Me.txtboxServer.Text.Length) And (0 < Me.txtboxUserName.Text.Length) And (0 < Me.txtboxPsw.Text.Length)
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' The order of the items matters: the selected index is later compared to ConnectionType
    ''' values and saved as one, so this order must match those values.
    ''' </summary>
    Private Sub _fillCombo(ByRef combo As ComboBox)

        For Each item As String In New String() {_stringsFromCI.comboConnTypeOnline365, _stringsFromCI.comboConnTypeOnPremises, _stringsFromCI.comboConnTypeOnPremisesWin, _stringsFromCI.comboConnTypeOnPremisesIFD}
            combo.Items.Add(item)
        Next

    End Sub

    Private Sub _settingsToCtrl()

        ' Setting the index raises ComboBox1_SelectedIndexChanged, because the handlers are
        ' already wired by InitializeComponent. That sets which textboxes are enabled before any
        ' text is loaded.
        Me.ComboBox1.SelectedIndex = My.Settings.conType
        Me.txtboxUserName.Text = My.Settings.username
        Me.txtboxDom.Text = My.Settings.domain
        Me.txtboxServer.Text = My.Settings.server
        Me.textboxDeviceID.Text = My.Settings.deviceID
        Me.txtboxPsw.Text = LoginForm1._password
        Me.txtboxDevicePsw.Text = LoginForm1._devicepassword
    End Sub

    ''' <summary>
    ''' Saves the settings, but the device ID and device password boxes are not checked by
    ''' _requiredFieldFilled, and no connection type enables them.
    ''' </summary>
    Private Sub OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK.Click
        My.Settings.conType = Me.ComboBox1.SelectedIndex
        My.Settings.username = Me.txtboxUserName.Text
        My.Settings.domain = Me.txtboxDom.Text
        My.Settings.server = Me.txtboxServer.Text
        My.Settings.deviceID = Me.textboxDeviceID.Text
        LoginForm1._password = Me.txtboxPsw.Text
        LoginForm1._devicepassword = Me.txtboxDevicePsw.Text
        My.Settings.Save()

        ' OK is the only path that clears userCancel, so callers can tell OK apart from Cancel or
        ' the window's close box.
        Me.userCancel = False
        Me.Close()
    End Sub

    Private Sub LoginForm1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The flag is reset on every load, so a form that is shown again starts out as cancelled
        ' until OK is pressed.
        Me.userCancel = True

        Me.Text = _stringsFromCI.dlgTitle
        Me.labelConnType.Text = _stringsFromCI.labelConnType
        Me.labelUrl.Text = _stringsFromCI.labelUrl
        Me.labelUserName.Text = _stringsFromCI.labelUser
        Me.labelPsw.Text = _stringsFromCI.labelPsw
        Me.labelDomain.Text = _stringsFromCI.labelDom
        Me.labelDeviceID.Text = _stringsFromCI.labelDeviceId
        Me.labelDevicePsw.Text = _stringsFromCI.labelDevicePsw
        Me.OK.Text = _stringsFromCI.butonOK
        Me.Cancel.Text = _stringsFromCI.butonCancel

    End Sub
    Private Sub Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' This stays True unless OK_Click runs; callers read it after the dialog closes.
    ''' </summary>
    Public userCancel As Boolean = True
    Private _stringsFromCI As stringsFromCI
    Public lang As String = ""
    ''' <summary>
    ''' The order is required: the controls must exist before they are filled, and the items must be
    ''' present before _settingsToCtrl selects one by index.
    ''' </summary>
    Public Sub New(strs As stringsFromCI)
        InitializeComponent()
        _stringsFromCI = strs
        _fillCombo(Me.ComboBox1)
        _settingsToCtrl()
        ' Sets the button's state from the loaded values, so a dialog opened with complete saved
        ' settings allows OK at once.
        Me.OK.Enabled = _requiredFieldFilled()
    End Sub
    ''' <summary>
    ''' These enabled states follow the same per-type fields that _requiredFieldFilled checks. The
    ''' domain box is enabled only for OnPremises, the only type that requires it.
    ''' </summary>
    Private Sub ComboBox1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBox1.SelectedIndexChanged
        Select Case ComboBox1.SelectedIndex
            Case ConnectionType.Online365
                Me.txtboxUserName.Enabled = True
                Me.txtboxPsw.Enabled = True
                Me.txtboxDom.Enabled = False
                Me.textboxDeviceID.Enabled = False
                Me.txtboxDevicePsw.Enabled = False
            Case ConnectionType.OnPremises
                Me.txtboxUserName.Enabled = True
                Me.txtboxPsw.Enabled = True
                Me.txtboxDom.Enabled = True
                Me.textboxDeviceID.Enabled = False
                Me.txtboxDevicePsw.Enabled = False
            Case ConnectionType.OnPremisesWin
                Me.txtboxUserName.Enabled = False
                Me.txtboxPsw.Enabled = False
                Me.txtboxDom.Enabled = False
                Me.textboxDeviceID.Enabled = False
                Me.txtboxDevicePsw.Enabled = False
            Case ConnectionType.OnPremisesIFD
                Me.txtboxUserName.Enabled = True
                Me.txtboxPsw.Enabled = True
                Me.txtboxDom.Enabled = False
                Me.textboxDeviceID.Enabled = False
                Me.txtboxDevicePsw.Enabled = False
        End Select
        Me.OK.Enabled = _requiredFieldFilled()
    End Sub


    ''' <summary>
    ''' One handler serves all six textboxes, so every edit re-checks the required fields for the
    ''' current type.
    ''' </summary>
    Private Sub txtbox_TextChanged(sender As Object, e As EventArgs) Handles txtboxUserName.TextChanged, txtboxServer.TextChanged, txtboxPsw.TextChanged, txtboxDom.TextChanged, txtboxDevicePsw.TextChanged, textboxDeviceID.TextChanged
        Me.OK.Enabled = _requiredFieldFilled()

    End Sub
End Class
