<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class LoginForm1
    Inherits System.Windows.Forms.Form

    'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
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

    'Richiesto da Progettazione Windows Form
    Private components As System.ComponentModel.IContainer

    Friend WithEvents labelUserName As System.Windows.Forms.Label
    Friend WithEvents labelPsw As System.Windows.Forms.Label
    Friend WithEvents txtboxUserName As System.Windows.Forms.TextBox
    Friend WithEvents txtboxPsw As System.Windows.Forms.TextBox
    Friend WithEvents OK As System.Windows.Forms.Button
    Friend WithEvents Cancel As System.Windows.Forms.Button

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata esclusivamente in Progettazione Windows Form.  
    'Non modificarla all'interno dell'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(LoginForm1))
        Me.labelUserName = New System.Windows.Forms.Label()
        Me.labelPsw = New System.Windows.Forms.Label()
        Me.txtboxUserName = New System.Windows.Forms.TextBox()
        Me.txtboxPsw = New System.Windows.Forms.TextBox()
        Me.OK = New System.Windows.Forms.Button()
        Me.Cancel = New System.Windows.Forms.Button()
        Me.ComboBox1 = New System.Windows.Forms.ComboBox()
        Me.labelUrl = New System.Windows.Forms.Label()
        Me.txtboxServer = New System.Windows.Forms.TextBox()
        Me.txtboxDom = New System.Windows.Forms.TextBox()
        Me.labelDomain = New System.Windows.Forms.Label()
        Me.txtboxDevicePsw = New System.Windows.Forms.TextBox()
        Me.textboxDeviceID = New System.Windows.Forms.TextBox()
        Me.labelDevicePsw = New System.Windows.Forms.Label()
        Me.labelDeviceID = New System.Windows.Forms.Label()
        Me.labelConnType = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'labelUserName
        '
        resources.ApplyResources(Me.labelUserName, "labelUserName")
        Me.labelUserName.Name = "labelUserName"
        '
        'labelPsw
        '
        resources.ApplyResources(Me.labelPsw, "labelPsw")
        Me.labelPsw.Name = "labelPsw"
        '
        'txtboxUserName
        '
        resources.ApplyResources(Me.txtboxUserName, "txtboxUserName")
        Me.txtboxUserName.Name = "txtboxUserName"
        '
        'txtboxPsw
        '
        resources.ApplyResources(Me.txtboxPsw, "txtboxPsw")
        Me.txtboxPsw.Name = "txtboxPsw"
        '
        'OK
        '
        resources.ApplyResources(Me.OK, "OK")
        Me.OK.Name = "OK"
        '
        'Cancel
        '
        Me.Cancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        resources.ApplyResources(Me.Cancel, "Cancel")
        Me.Cancel.Name = "Cancel"
        '
        'ComboBox1
        '
        Me.ComboBox1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBox1.FormattingEnabled = True
        resources.ApplyResources(Me.ComboBox1, "ComboBox1")
        Me.ComboBox1.Name = "ComboBox1"
        '
        'labelUrl
        '
        resources.ApplyResources(Me.labelUrl, "labelUrl")
        Me.labelUrl.Name = "labelUrl"
        '
        'txtboxServer
        '
        resources.ApplyResources(Me.txtboxServer, "txtboxServer")
        Me.txtboxServer.Name = "txtboxServer"
        '
        'txtboxDom
        '
        resources.ApplyResources(Me.txtboxDom, "txtboxDom")
        Me.txtboxDom.Name = "txtboxDom"
        '
        'labelDomain
        '
        resources.ApplyResources(Me.labelDomain, "labelDomain")
        Me.labelDomain.Name = "labelDomain"
        '
        'txtboxDevicePsw
        '
        resources.ApplyResources(Me.txtboxDevicePsw, "txtboxDevicePsw")
        Me.txtboxDevicePsw.Name = "txtboxDevicePsw"
        '
        'textboxDeviceID
        '
        resources.ApplyResources(Me.textboxDeviceID, "textboxDeviceID")
        Me.textboxDeviceID.Name = "textboxDeviceID"
        '
        'labelDevicePsw
        '
        resources.ApplyResources(Me.labelDevicePsw, "labelDevicePsw")
        Me.labelDevicePsw.Name = "labelDevicePsw"
        '
        'labelDeviceID
        '
        resources.ApplyResources(Me.labelDeviceID, "labelDeviceID")
        Me.labelDeviceID.Name = "labelDeviceID"
        '
        'labelConnType
        '
        resources.ApplyResources(Me.labelConnType, "labelConnType")
        Me.labelConnType.Name = "labelConnType"
        '
        'LoginForm1
        '
        Me.AcceptButton = Me.OK
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Cancel
        Me.Controls.Add(Me.labelConnType)
        Me.Controls.Add(Me.txtboxDevicePsw)
        Me.Controls.Add(Me.textboxDeviceID)
        Me.Controls.Add(Me.labelDevicePsw)
        Me.Controls.Add(Me.labelDeviceID)
        Me.Controls.Add(Me.txtboxDom)
        Me.Controls.Add(Me.labelDomain)
        Me.Controls.Add(Me.txtboxServer)
        Me.Controls.Add(Me.labelUrl)
        Me.Controls.Add(Me.ComboBox1)
        Me.Controls.Add(Me.Cancel)
        Me.Controls.Add(Me.OK)
        Me.Controls.Add(Me.txtboxPsw)
        Me.Controls.Add(Me.txtboxUserName)
        Me.Controls.Add(Me.labelPsw)
        Me.Controls.Add(Me.labelUserName)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "LoginForm1"
        Me.ShowIcon = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.TopMost = True
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ComboBox1 As System.Windows.Forms.ComboBox
    Friend WithEvents labelUrl As System.Windows.Forms.Label
    Friend WithEvents txtboxServer As System.Windows.Forms.TextBox
    Friend WithEvents txtboxDom As System.Windows.Forms.TextBox
    Friend WithEvents labelDomain As System.Windows.Forms.Label
    Friend WithEvents txtboxDevicePsw As System.Windows.Forms.TextBox
    Friend WithEvents textboxDeviceID As System.Windows.Forms.TextBox
    Friend WithEvents labelDevicePsw As System.Windows.Forms.Label
    Friend WithEvents labelDeviceID As System.Windows.Forms.Label
    Friend WithEvents labelConnType As System.Windows.Forms.Label
End Class
