Imports System.Threading
Imports OPC_Server_Net

''' <summary>
''' Starts OPCServerNet's main form as My.Application does: the default instance, run on its own
''' thread with a message loop, after Par.ini and Tag.ini are written beside the program.
''' </summary>
Public Class ServerFixture
    Implements IDisposable
    Public Shared Main As frmMain
    Public Shared StartTexts As String()

    Public Sub New()
        If Main IsNot Nothing Then Return
        IO.File.WriteAllText(IO.Path.Combine(Application.StartupPath, "Par.ini"),
            "Para" & vbTab & "127.0.0.1" & vbTab & "0" & vbTab & "0" & vbTab & "1" & vbTab & "127.0.0.1" & vbTab & "15600" & vbCrLf &
            "Plc0" & vbTab & "0" & vbTab & "127.0.0.1" & vbTab & "15502" & vbTab & "1" & vbTab & "1" & vbTab & "0" & vbTab & "1" & vbTab & "100" & vbTab & "0" & vbTab & "0" & vbTab & "0" & vbTab & "0" & vbCrLf &
            "Plc1" & vbTab & "1" & vbTab & "127.0.0.2" & vbTab & "15503" & vbTab & "3" & vbTab & "1" & vbTab & "0" & vbTab & "1" & vbTab & "100" & vbTab & "0" & vbTab & "0" & vbTab & "0" & vbTab & "0" & vbCrLf)
        IO.File.WriteAllText(IO.Path.Combine(Application.StartupPath, "Tag.ini"),
            "MaxItemIndex:" & vbTab & "3" & vbTab & "'" & vbCrLf &
            "1" & vbTab & "PLC_1_W0" & vbTab & "0" & vbTab & "0" & vbTab & "1" & vbTab & "0" & vbCrLf &
            "2" & vbTab & "PLC_1_F2" & vbTab & "0" & vbTab & "2" & vbTab & "3" & vbTab & "0" & vbCrLf &
            "3" & vbTab & "PLC_1_SET" & vbTab & "0" & vbTab & "0" & vbTab & "1" & vbTab & "1" & vbCrLf &
            "4" & vbTab & "PLC_2_W0" & vbTab & "1" & vbTab & "0" & vbTab & "1" & vbTab & "0" & vbCrLf)
        Dim UiThread As New Thread(Sub()
                                       Main = Global.OPC_Server_Net.My.MyProject.Forms.frmMain
                                       Application.Run(Main)
                                   End Sub)
        UiThread.SetApartmentState(ApartmentState.STA)
        UiThread.IsBackground = True
        UiThread.Start()
        ' timLoad's last step when the toolkit refuses.
        WaitFor(Function() Module1.StrStatus = ResourceStrings.StringTable.GetString(5308))
        StartTexts = Ui(Function() {Main.txtLocalIP.Text, Main.txtServerPort.Text, Main.cmbMaxPlcIndex.Text, Main.txtRemoteIP.Text,
                                    Main.txtRemotePort.Text, Main.txtWriteAdd.Text, CStr(Main.grdData.Rows.Count), CStr(Main.grdData.Rows(3).Cells(1).Value)})
    End Sub

    ''' <summary>Forms closed from ShowDialog stay undisposed; Mono's finalizer can't dispose them at exit.</summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Ui(Sub()
               With Global.OPC_Server_Net.My.MyProject.Forms
                   .frmAddItem = Nothing
                   .frmAbort = Nothing
                   .frmTagEdit = Nothing
                   .frmLicence = Nothing
               End With
           End Sub)
    End Sub

    Public Shared Function Ui(Of T)(Action As Func(Of T)) As T
        Return CType(Main.Invoke(Action), T)
    End Function

    Public Shared Sub Ui(Action As Action)
        Main.Invoke(Action)
    End Sub

    ''' <summary>For steps that open a modal box: the caller waits for it and closes it.</summary>
    Public Shared Sub UiAsync(Action As Action)
        Main.BeginInvoke(Action)
    End Sub

    Public Shared Sub WaitFor(Condition As Func(Of Boolean), Optional Seconds As Integer = 10)
        Dim Until As Date = Now.AddSeconds(Seconds)
        Do Until Condition()
            If Now > Until Then Throw New TimeoutException()
            Thread.Sleep(50)
        Loop
    End Sub

    ''' <summary>Waits for a window with this caption, other than the given form type, and closes it with Answer.</summary>
    Public Shared Function CloseBox(Caption As String, Optional Answer As DialogResult = DialogResult.OK, Optional Except As Type = Nothing) As Form
        Dim Box As Form = Nothing
        WaitFor(Function()
                    For Each f As Form In New ArrayList(Application.OpenForms)
                        If f.Text = Caption AndAlso f.Visible AndAlso Not f.GetType() Is Except Then Box = f
                    Next
                    Return Box IsNot Nothing
                End Function)
        Box.Invoke(Sub()
                       If Box.Modal Then Box.DialogResult = Answer Else Box.Close()
                   End Sub)
        WaitFor(Function() Not Box.Visible)
        Return Box
    End Function
End Class

<CollectionDefinition("devices")>
Public Class DevicesCollection
    Implements ICollectionFixture(Of ServerFixture)
End Class
