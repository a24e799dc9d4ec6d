Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading
Imports System.IO
''' <summary>
''' Runs a TCP server that lets remote clients list, read and write entries of the MyTag array.
''' IniSender binds the listening socket and starts Listen on its own thread; Listen accepts
''' connections, files each under an "address-port" key in SerClients and gives it a background
''' ReceiveData thread. ReceiveData answers each message with the reply built by CalReData until the
''' peer closes or sends STOP. SerRun is the shared run flag, so CloseSender clears it before
''' closing the socket. DataServer carries the status: 0 while working, -52 when the ping fails, -53
''' on setup errors, -54 on accept errors.
''' </summary>
Module Module3
    Private SerListen As Socket
    Private SerClients As SortedList = SortedList.Synchronized(New SortedList)
    Private SerThread As Thread
    Private SerRun As Boolean = False
    ''' <summary>
    ''' Returns -2 when the ping gets no answer within 1000 ms, -3 when binding or starting fails,
    ''' and 0 once the listener thread is running.
    ''' </summary>
    Public Function IniSender(ByVal IP As String, ByVal Port As UInt32) As Int16
        If NetPing(IP, 1000) = False Then DataServer = -52 : Return -2
        Try
            DataServer = 0
            Dim ipe As IPEndPoint = New IPEndPoint(System.Net.IPAddress.Parse(IP), Port)
            SerListen = New Socket(System.Net.Sockets.AddressFamily.InterNetwork, System.Net.Sockets.SocketType.Stream, System.Net.Sockets.ProtocolType.Tcp)
            ' ReuseAddress allows a restart to bind the same endpoint again soon after
            ' CloseSender.
            SerListen.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReuseAddress, True)
            SerListen.Bind(ipe)
            SerListen.Listen(10)
            SerThread = New Thread(AddressOf Listen)
            SerThread.Start()


            Return 0
        Catch ex As Exception
            Console.WriteLine("Connect error: " & ex.Message)
            DataServer = -53
            Return -3
        End Try

    End Function

    Private Sub Listen()
        Dim ConnectKey As String = ""
        Dim Client As Socket
        SerRun = True
        Do While SerRun = True
            Try
                DataServer = 0
                If SerListen IsNot Nothing Then
                    ' Accept blocks, so the loop checks SerRun again only after the next client
                    ' connects or Accept throws.
                    Client = SerListen.Accept()
                    If Client IsNot Nothing Then
                        Dim ipe As IPEndPoint = DirectCast(Client.RemoteEndPoint, IPEndPoint)
                        ConnectKey = ipe.Address.ToString() & "-" & ipe.Port.ToString()
                        ' The key matches the one ReceiveData builds, so it can remove the entry
                        ' later; Add throws on a duplicate key, which lands in the Catch with no
                        ' receive thread started.
                        SerClients.Add(ConnectKey, Client)
                        Dim threadReceive As New Thread(AddressOf ReceiveData)
                        threadReceive.IsBackground = True
                        threadReceive.Start(Client)
                    End If
                End If
            Catch ex As Exception
                Console.WriteLine("Thread error: " & ex.Message)
                DataServer = -54
            End Try
        Loop
    End Sub
    Private Sub ReceiveData(ByVal cs As Object)
        ' New Byte(1024) gives 1025 bytes, and one Receive call fills at most that many, so a
        ' longer message is handled in pieces.
        Dim bytes As Byte() = New Byte(1024) {}
        Dim LenData As Integer
        Dim Data As String = String.Empty
        Dim Client As Socket = DirectCast(cs, Socket)
        Dim ConnectKey As String = ""
        Try
            Dim ipe As IPEndPoint = DirectCast(Client.RemoteEndPoint, IPEndPoint)
            ConnectKey = ipe.Address.ToString() & "-" & ipe.Port.ToString()
            Do While SerRun = True
                DataServer = 0
                Array.Clear(bytes, 0, bytes.Length)
                LenData = Client.Receive(bytes)
                Data = Encoding.UTF8.GetString(bytes, 0, LenData)
                ' A zero-length receive means the peer closed the connection; STOP is matched
                ' after trimming and in any letter case.
                If LenData = 0 Or UCase(Trim(Data)) = "STOP" Then
                    Exit Do
                End If
                Dim sdata As String = CalReData(Data)
                Dim byteSend As Byte() = Encoding.UTF8.GetBytes(sdata)
                Client.Send(byteSend)
            Loop
        Catch ex As Exception
            Console.WriteLine("Thread error: " & ex.Message)
        End Try
        ' This runs however the loop ends, so the client leaves SerClients and its socket is
        ' closed.
        SerClients.Remove(ConnectKey)
        Client.Close()
    End Sub
    ''' <summary>
    ''' The message is "name;command". For example, "ALL;READ" with tags A and B returns "A;B;", and
    ''' "T1;READ" with value 5 returns "5;T1;". Any text other than READ is taken as a value to
    ''' write.
    ''' </summary>
    Private Function CalReData(ByVal rec As String) As String
        Dim myname As String = ""
        Dim i As UInt16
        Dim idx As Int16 = -1
        Dim Name() As String
        Name = Split(rec, ";")
        ' With no ";" in the message there is no Name(1), so this returns "NULL".
        If UBound(Name) < 1 Then
            Return "NULL"
        End If
        If UCase(Trim(Name(0))) = "ALL" And Trim(Name(1)) = "READ" Then 'request mTag list
            ' The loop covers indices 0 through MaxGrdIndex + 1.
            For i = 0 To MaxGrdIndex + 1
                If Not myname = "" Then myname = myname & ";"
                myname = myname & MyTag(i).Name
            Next
            Return myname & ";"
        Else 'request mTag data
            For i = 0 To MaxGrdIndex + 1
                If Trim(Name(0)) = MyTag(i).Name Then idx = i : Exit For
            Next
            ' An unknown tag name returns an empty string.
            If idx < 0 Then Return ""
            If Trim(Name(1)) = "READ" Then
                Return (MyTag(idx).Value.ToString & ";" & Trim(Name(0)) & ";")
            Else
                If Not Trim(Name(1)) = "READ" And Not MyTag(idx).ReadWrite > eReadWrite.ReadOnly Then Return "NULL" ' phai yeu cau dac biet
                If Not Trim(Name(1)) = "READ" And MyTag(idx).ReadWrite > eReadWrite.ReadOnly Then
                    Try
                        ' Val turns text that is not numeric into 0. For a VT_I2 tag, "12.6"
                        ' becomes 13. Other data types are not assigned, but TagToPlc still runs.
                        Select Case MyTag(i).DataType
                            Case TagField.eDataType.VT_I2
                                MyTag(idx).Value = CShort(Val(Name(1)))
                            Case TagField.eDataType.VT_UI2
                                MyTag(idx).Value = CUShort(Val(Name(1)))
                            Case TagField.eDataType.VT_I4
                                MyTag(idx).Value = CInt(Val(Name(1)))
                            Case TagField.eDataType.VT_R4
                                MyTag(idx).Value = CSng(Val(Name(1)))
                        End Select
                        TagToPlc(idx)
                    Catch ex As Exception
                        ' A failed conversion or TagToPlc call sends the exception message back as
                        ' the reply.
                        Return ex.Message
                    End Try

                    Return MyTag(idx).Value.ToString & " send response to " & Trim(Name(0)) & " value:" & MyTag(idx).Value.ToString
                End If
            End If
        End If
        Return ";"
    End Function
    Public Function CloseSender() As Int16
        ' Errors are ignored so that every step runs, even if the socket is already closed or was
        ' never created.
        On Error Resume Next
        SerRun = False
        ' The pause gives the receive loops time to see SerRun cleared before the listening socket
        ' closes.
        Thread.Sleep(200)
        SerListen.Shutdown(SocketShutdown.Both)
        SerListen.Close()
        SerListen = Nothing
        SerThread.Abort()
        Return 0
    End Function

End Module
