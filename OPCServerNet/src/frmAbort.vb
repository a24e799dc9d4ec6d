' Shows a small screen-centered, always-on-top form with three fixed text lines and an emptied
' info label; its button closes it.
Imports System.Windows.Forms
Public Class frmAbort

    Private Sub butClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butClose.Click
        Me.Close()
    End Sub

    Private Sub frmAbort_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'giua form
        Me.CenterToScreen()
        Me.TopMost = True
        ' The info label is emptied on each load, replacing any text set at design time.
        labInfor.Text = ""
        labSell1.Text = "Leading to inacurate data."
        labSell2.Text = "Coud not to write data values."
        labSell3.Text = "Disconnect from device."
    End Sub
End Class
