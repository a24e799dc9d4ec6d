Imports System.IO.Ports
Imports System.Management
Imports System.Threading.Thread
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Any choice at index 2 or above is pushed back to index 1 and frmAbort is shown modally, so
    ''' only indexes 0 and 1 stay selected.
    ''' </summary>
    Private Sub cmbWriteArea_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbWriteArea.SelectedIndexChanged
        '******
        '*限制写入区域为只能写入寄存器区域（4X)，屏蔽0X
        '******
        If cmbWriteArea.SelectedIndex >= 2 Then
            ' Assigning 1 raises this event again, but index 1 passes the check, so the handler
            ' goes no deeper.
            cmbWriteArea.SelectedIndex = 1
            frmAbort.ShowDialog()
            Exit Sub
        End If
    End Sub
    Private Sub butManual_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butManual.Click
        '*******帮助按钮事件**************
        frmAbort.Show()
    End Sub
    Private Sub butMainHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butMainHelp.Click
        '*******帮助按钮事件**************
        frmAbort.Show()
    End Sub
    Private Sub butTagEdit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butTagEdit.Click
        ' *********标记编辑窗口****************
        If grdData.Rows.Count < 1 Then
            Exit Sub
        End If
        Dim Item As Short = grdData.CurrentRow.Index
        ' Only rows 0 to MaxGrdIndex are accepted. Any other row, for example MaxGrdIndex+1,
        ' leaves EditTagIndex unchanged and opens nothing.
        If Item < 0 Or Item > MaxGrdIndex Then
            Exit Sub
        End If
        ' Set before Show, because the edit form's Load reads EditTagIndex.
        EditTagIndex = Item
        frmTagEdit.Show()
    End Sub
    Private Sub grdData_CellClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles grdData.CellClick
        If grdData.RowCount < 1 Then
            Exit Sub
        End If
        Dim Item As Short = grdData.CurrentRow.Index
        ' Same range check as the edit button, so a click outside 0 to MaxGrdIndex never retargets
        ' the edit form.
        If Item < 0 Or Item > MaxGrdIndex Then
            Exit Sub
        End If
        ' EditShow is true only while the edit form is open, so only then does a click retarget
        ' it.
        If EditShow Then
            EditTagIndex = Item
            ' EditUp receives the index only after EditTagIndex is updated, so the two always
            ' agree.
            frmTagEdit.EditUp(EditTagIndex)
        End If
    End Sub
    Private Sub cmbProtocol_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbProtocol.SelectedIndexChanged
        '*本版本只支持Modbus各种协议和透传,下面段屏蔽其它的协议
        If cmbProtocol.SelectedIndex >= 2 Then
            ' As in the write-area handler, the reset re-fires this event with index 1. That
            ' second run then enables txtStation below.
            cmbProtocol.SelectedIndex = 1
            frmAbort.ShowDialog()
            Exit Sub
        End If
        ' The station number can be edited only for indexes other than 0.
        If cmbProtocol.SelectedIndex = 0 Then
            txtStation.Enabled = False
        Else
            txtStation.Enabled = True
        End If
    End Sub
End Class
