' A dialog that shows a list in ListBox1 and returns the chosen entry to its caller through
' selectedorg once the form closes.
Imports System
Imports System.Web.Services
Imports Microsoft.Xrm.Tooling
Imports Microsoft.Xrm.Tooling.Connector
Imports Microsoft.Xrm.Sdk
Imports Microsoft.Xrm.Sdk.Query
Imports Microsoft.Xrm.Sdk.Messages
Imports Microsoft.Xrm.Sdk.Metadata

Public Class Selectorgname
    Public selectedorg As String

    Private Sub Selectorgname_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
    End Sub


    ''' <summary>
    ''' Resets the result, then preselects the first item; ListBox1 must already hold at least one
    ''' item here.
    ''' </summary>
    Private Sub Form_Load(sender As Object, e As EventArgs) Handles Me.Load
        selectedorg = ""
        ListBox1.SetSelected(0, True)
    End Sub

    ''' <summary>
    ''' Copies the highlighted item and closes; closing any other way leaves selectedorg as "".
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        selectedorg = ListBox1.Items(ListBox1.SelectedIndex)
        Me.Close()
    End Sub

End Class
