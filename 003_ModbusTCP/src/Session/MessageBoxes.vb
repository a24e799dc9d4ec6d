' Stand-in for Microsoft.VisualBasic's MsgBox as the library calls it, for Mono: a box that a
' poll thread opens while the program's window thread draws corrupts Mono's drawing heap, so a
' box asked for on another thread is shown on the thread of the program's first open window.
Friend Module MessageBoxes
    Friend Function MsgBox(Prompt As Object, Buttons As MsgBoxStyle, Title As Object) As MsgBoxResult
        Dim Forms As Windows.Forms.FormCollection = Windows.Forms.Application.OpenForms
        Dim Owner As Windows.Forms.Form = If(Forms.Count > 0, Forms(0), Nothing)
        If Owner IsNot Nothing AndAlso Owner.InvokeRequired Then
            Return CType(Owner.Invoke(New Func(Of MsgBoxResult)(Function() Interaction.MsgBox(Prompt, Buttons, Title))), MsgBoxResult)
        End If
        Return Interaction.MsgBox(Prompt, Buttons, Title)
    End Function
End Module
