''' <summary>
''' Asked by Form1_Load when the host has several IPv4 addresses: lists Form1.uIPs and sets
''' Form1.uIP to the one the user picks, through the default instance of Form1.
''' </summary>
Public Class frmIPSelect

    Private Sub frmIPSelect_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        LB1.Items.AddRange(Form1.uIPs.ToArray())
        LB1.SelectedIndex = 0
    End Sub

    Private Sub dOK_Click(sender As Object, e As EventArgs) Handles dOK.Click
        Form1.uIP = LB1.SelectedItem
        Close()
    End Sub
End Class
