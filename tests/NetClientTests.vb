Imports Net_Client
Imports OPC_Server_Net.Module1
Imports Tests.ServerFixture
Imports Tests.CommTests

''' <summary>NetClient's Form1 against OPCServerNet's data server (port 15602), both default instances on the window thread.</summary>
<Collection("devices")>
Public Class NetClientTests
    ''' <summary>
    ''' Holds the client's default Form1 instance, which Connect takes on the window thread, so
    ''' later Ui calls reach the same form.
    ''' </summary>
    Private Shared Client As Form1

    ''' <summary>Starts the server's communication and connects the client to it.</summary>
    Private Shared Sub Connect()
        ' The server starts on 15602 and the wait holds until MyPlc(0).IniWtVal is true and
        ' MyTag(1) reads 65534, so the client's first read sees loaded values.
        StartCommunication(ServerPort:=15602)
        WaitFor(Function() MyPlc(0).IniWtVal AndAlso MyTag(1).Value = 65534US)
        Ui(Sub()
               Client = Global.Net_Client.My.MyProject.Forms.Form1
               Client.Show()
               Client.txtServerIP.Text = "127.0.0.1"
               Client.txtServerPort.Text = "15602"
               Client.butLink.PerformClick()
           End Sub)
    End Sub

    ''' <summary>
    ''' The client unlinks before the server stops, so the server still runs when butDeLink is
    ''' clicked.
    ''' </summary>
    Private Shared Sub Disconnect()
        Ui(Sub() Client.butDeLink.PerformClick())
        StopCommunication()
    End Sub

    <Fact>
    Public Sub ConnectListsTags()
        Connect()
        Try
            ' The expected list is nine fixed tag names in order, then one resource-string entry;
            ' the list is read on the window thread.
            Assert.Equal({"Bit", "Word", "DWord", "Float", "SetWord", "SetDWord", "SetFloat", "DtuWord", "DtuSet", ResourceStrings.StringTable.GetString(6038)},
                         Ui(Function() Client.lstTagName.Items.Cast(Of String).ToArray()))
            ' Linking to 15599, a port other than the server's 15602, opens a modal box, so it
            ' runs through UiAsync and CloseBox dismisses it.
            UiAsync(Sub()
                        Client.txtServerPort.Text = "15599"
                        Client.butLink.PerformClick()
                    End Sub)
            CloseBox("连接服务器")
        Finally
            StopCommunication()
        End Try
    End Sub

    <Fact>
    Public Sub SelectReadsValue()
        Connect()
        Try
            ' Selecting a tag fills txtValue: Word gives 65534, the same value Connect waits for,
            ' and DtuWord gives 300.
            Ui(Sub() Client.lstTagName.SelectedItem = "Word")
            Assert.Equal("65534", Ui(Function() Client.txtValue.Text))
            Ui(Sub() Client.lstTagName.SelectedItem = "DtuWord")
            Assert.Equal("300", Ui(Function() Client.txtValue.Text))
        Finally
            Disconnect()
        End Try
    End Sub

    <Fact>
    Public Sub WriteReachesDevice()
        Connect()
        Try
            Ui(Sub()
                   Client.lstTagName.SelectedItem = "SetWord"
                   Client.txtNewValue.Text = "321"
                   Client.butDataSet.PerformClick()
               End Sub)
            ' MyTag(4) already holds the value when Invoke returns; the device read is polled
            ' until its first word equals 321 as a Short.
            Assert.Equal(321US, MyTag(4).Value)
            WaitFor(Function() Device(False, 100, 1)(0).Equals(321S))
            ' Setting Word opens a box, and MyTag(1) still holds 65534 afterwards.
            UiAsync(Sub()
                        Client.lstTagName.SelectedItem = "Word"
                        Client.butDataSet.PerformClick()
                    End Sub)
            CloseBox("写标签数据")
            Assert.Equal(65534US, MyTag(1).Value)
        Finally
            Disconnect()
        End Try
    End Sub

    <Fact>
    Public Sub DisconnectEndsServerConnection()
        Connect()
        ' Reflection reads the server's private SerClients list and the client's private
        ' TcpClient.
        Dim Connections As SortedList = GetType(OPC_Server_Net.Module1).Assembly.GetType("OPC_Server_Net.Module3").GetField("SerClients", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).GetValue(Nothing)
        Dim Link As Net.Sockets.TcpClient = GetType(Form1).Assembly.GetType("Net_Client.NetLink").GetField("Client", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).GetValue(Nothing)
        Dim Server As Net.Sockets.Socket = Connections("127.0.0.1-" & CType(Link.Client.LocalEndPoint, Net.IPEndPoint).Port)
        Assert.True(Server.Connected)
        Disconnect()
        ' After Disconnect the server socket is closed and removed from the list.
        Assert.False(Server.Connected)
        Assert.False(Connections.ContainsValue(Server))
    End Sub
End Class
