' Stand-in for Microsoft.VisualBasic's MsgBox as the library calls it, for Mono: a box that a
' poll thread opens while the program's window thread draws corrupts Mono's drawing heap, so a
' box asked for on another thread is shown on the thread of the program's first open window,
' not modal to it (the program's window stays usable, as beside a box of another thread), and
' the call returns at once with OK; the library uses no answer.
Friend Module MessageBoxes
    Friend Function MsgBox(Prompt As Object, Buttons As MsgBoxStyle, Title As Object) As MsgBoxResult
        Dim Forms As Windows.Forms.FormCollection = Windows.Forms.Application.OpenForms
        Dim Owner As Windows.Forms.Form = If(Forms.Count > 0, Forms(0), Nothing)
        If Owner IsNot Nothing AndAlso Owner.InvokeRequired Then
            Owner.BeginInvoke(New Action(Sub()
                                             Dim Box As New Windows.Forms.Form With {.Text = CStr(Title), .AutoSize = True, .AutoSizeMode = Windows.Forms.AutoSizeMode.GrowAndShrink,
                                                 .FormBorderStyle = Windows.Forms.FormBorderStyle.FixedDialog, .MinimizeBox = False, .MaximizeBox = False,
                                                 .StartPosition = Windows.Forms.FormStartPosition.CenterScreen}
                                             Dim Panel As New Windows.Forms.FlowLayoutPanel With {.FlowDirection = Windows.Forms.FlowDirection.TopDown, .AutoSize = True, .Padding = New Windows.Forms.Padding(12)}
                                             Dim Ok As New Windows.Forms.Button With {.Text = "OK"}
                                             AddHandler Ok.Click, Sub() Box.Close()
                                             Panel.Controls.Add(New Windows.Forms.Label With {.Text = CStr(Prompt), .AutoSize = True})
                                             Panel.Controls.Add(Ok)
                                             Box.Controls.Add(Panel)
                                             Box.AcceptButton = Ok
                                             Box.Show()
                                         End Sub))
            Return MsgBoxResult.Ok
        End If
        Return Interaction.MsgBox(Prompt, Buttons, Title)
    End Function
End Module
