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
        Load(DefaultPar, DefaultTags)
        Dim UiThread As New Thread(Sub()
                                       Main = Global.OPC_Server_Net.My.MyProject.Forms.frmMain
                                       Application.Run(Main)
                                   End Sub)
        UiThread.SetApartmentState(ApartmentState.STA)
        UiThread.IsBackground = True
        UiThread.Start()
        ' timLoad's last step when the toolkit refuses.
        WaitFor(Function() Module1.StrStatus = ResourceStrings.StringTable.GetString(5308))
        StartTexts = Ui(Function() {Module1.StrStatus, Main.txtLocalIP.Text, Main.txtServerPort.Text, Main.cmbMaxPlcIndex.Text, Main.txtRemoteIP.Text,
                                    Main.txtRemotePort.Text, Main.txtWriteAdd.Text, CStr(Main.grdData.Rows.Count), CStr(Main.grdData.Rows(3).Cells(1).Value)})
    End Sub

    Public Shared ReadOnly DefaultPar() As String = {
        "Para|127.0.0.1|0|0|1|127.0.0.1|15600",
        "Plc0|0|127.0.0.1|15502|1|1|0|1|100|0|0|0|0",
        "Plc1|1|127.0.0.2|15503|3|1|0|1|100|0|0|0|0"}
    Public Shared ReadOnly DefaultTags() As String = {
        "MaxItemIndex:|3|'",
        "1|PLC_1_W0|0|0|1|0",
        "2|PLC_1_F2|0|2|3|0",
        "3|PLC_1_SET|0|0|1|1",
        "4|PLC_2_W0|1|0|1|0"}

    ''' <summary>
    ''' Writes Par.ini and Tag.ini beside the program (fields split by |) and, once the window is up,
    ''' loads them as timLoad_Tick does.
    ''' </summary>
    Public Shared Sub Load(Par() As String, Tags() As String)
        IO.File.WriteAllText(IO.Path.Combine(Application.StartupPath, "Par.ini"), String.Join(vbCrLf, Par).Replace("|", vbTab) & vbCrLf)
        IO.File.WriteAllText(IO.Path.Combine(Application.StartupPath, "Tag.ini"), String.Join(vbCrLf, Tags).Replace("|", vbTab) & vbCrLf)
        If Main Is Nothing Then Return
        Ui(Sub()
               Main.Para_Load()
               Main.Para_Disp()
               Main.Config_Load()
               Main.Fill_GrdData()
           End Sub)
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
               Global.Net_Client.My.MyProject.Forms.Form1 = Nothing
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

    Public Shared Function Boxes(Caption As String) As Integer
        Dim Count As Integer
        For Each f As Form In New ArrayList(Application.OpenForms)
            If f.Text = Caption AndAlso f.Visible Then Count += 1
        Next
        Return Count
    End Function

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
