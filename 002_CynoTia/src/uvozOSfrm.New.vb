' Form that, on load, lists the SQL Server instances found on the network in a combo box and fills
' three text boxes with default values, then passes each button click to its own routine, one of
' which gets the name text box's current text.
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Runtime.InteropServices
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Core
Imports system.text
Imports System.Data.OleDb
Imports Microsoft.SqlServer.Management.Smo
Imports Microsoft.SqlServer.Management.Common
Imports System.Security.AccessControl
Imports System.Drawing.Imaging
Partial Public Class uvozOSfrm
    Inherits System.Windows.Forms.Form

    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox2 As System.Windows.Forms.TextBox
    Friend WithEvents _objServerjiCBox As System.Windows.Forms.ComboBox
    Friend WithEvents TextBox3 As System.Windows.Forms.TextBox

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub UvozEKfrm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim dtInstances As New System.Data.DataTable
        ' Passing False searches the network as well as the local machine, and the returned table
        ' replaces the empty one created above.
        dtInstances = SmoApplication.EnumAvailableSqlServers(False)
        For Each DR As DataRow In dtInstances.Rows
            _objServerjiCBox.Items.Add(DR("name"))

        Next
        ' The index is set only when something was found, because setting index 0 on an empty list
        ' throws.
        If _objServerjiCBox.Items.Count > 0 Then _objServerjiCBox.SelectedIndex = 0


        ' These are only starting values that the user can edit before clicking a button.
        TextBox3.Text = "C:\ixdero\podatki"
        TextBox1.Text = "C:\ixdero\ek\ek.1"
        TextBox2.Text = "naziv1_ek"

    End Sub
    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Uvozi_EKizDBF()
    End Sub
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        _KreirajBazo(TextBox2.Text)
    End Sub

End Class
