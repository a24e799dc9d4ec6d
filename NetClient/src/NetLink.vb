Imports System.Net.Sockets
Imports System.Text

'数据服务器的网络连接: 请求 "名称;READ" 读标签, "名称;数值" 写标签, "ALL;READ" 读所有标签名称, "STOP" 结束连接
Module NetLink

    ''' <summary>
    ''' Holds the one server connection, or Nothing when unlinked; Ask sends every request over it.
    ''' </summary>
    Private Client As TcpClient

    '连接服务器
    Public Function LinkServer(ByVal IP As String, ByVal Port As Integer, ByRef strInfor As String) As Int16
        ' Any earlier link is closed first, with its STOP sent, so relinking leaves no old socket
        ' open.
        CloseLink()
        Client = New TcpClient()
        Try
            ' The connect gets 2 seconds; a timeout is thrown into the same Catch as a refused or
            ' failed connect.
            If Not Client.ConnectAsync(IP, Port).Wait(2000) Then Throw New TimeoutException()
        Catch ex As Exception
            Client.Close()
            Client = Nothing
            strInfor = "连接失败: " & IP & ":" & Port
            Return -1
        End Try
        ' A Read then waits at most 1 second, and Ask relies on that timeout to end a wait for a
        ' reply that never comes.
        Client.ReceiveTimeout = 1000
        strInfor = "已连接: " & IP & ":" & Port
        Return 0
    End Function

    '读标签数据; 标签 "TagNames" 读所有标签名称, 以 "," 分隔
    Public Function ReadTag(ByVal TagName As String, ByRef TagValue As String, ByRef strInfor As String) As Int16
        Dim Reply As String = ""
        Dim Parts() As String
        If TagName = "TagNames" Then
            If Ask("ALL;READ", Reply, strInfor) < 0 Then Return -1
            ' The last split part is left out. Example: the reply "Tag1;Tag2;" splits into Tag1,
            ' Tag2 and an empty part, giving "Tag1,Tag2" and a count of 2. An empty reply gives ""
            ' and 0.
            Parts = Split(Reply, ";")
            TagValue = String.Join(",", Parts, 0, UBound(Parts))
            strInfor = "标签个数: " & UBound(Parts)
            Return 0
        End If
        If Ask(TagName & ";READ", Reply, strInfor) < 0 Then Return -1
        Parts = Split(Reply, ";")
        ' The reply must be "value;name". Example: "12.5;Tag1" for Tag1 gives 12.5. An empty or
        ' mismatched reply gives -2.
        If UBound(Parts) < 1 OrElse Parts(1) <> TagName Then
            strInfor = "标签不存在: " & TagName
            Return -2
        End If
        TagValue = Parts(0)
        strInfor = "读标签: " & TagName
        Return 0
    End Function

    '写标签数据
    Public Function WriteTag(ByVal TagName As String, ByVal TagValue As String, ByRef strInfor As String) As Int16
        Dim Reply As String = ""
        If Ask(TagName & ";" & TagValue, Reply, strInfor) < 0 Then Return -1
        If Reply = "NULL" Then
            strInfor = "只读标签: " & TagName
            Return -2
        End If
        ' An empty reply means the server did not answer. Other text is shown as it came.
        If Not Reply.Contains(" send response to " & TagName) Then
            strInfor = If(Reply = "", "标签不存在: " & TagName, Reply)
            Return -3
        End If
        strInfor = "写标签: " & TagName & " = " & TagValue
        Return 0
    End Function

    '断开连接
    Public Function CloseLink() As Int16
        If Client Is Nothing Then Return -1
        Try
            ' Send errors are ignored so the socket is still closed.
            Client.GetStream().Write(Encoding.UTF8.GetBytes("STOP"), 0, 4)
        Catch ex As Exception
        End Try
        Client.Close()
        Client = Nothing
        Return 0
    End Function

    '发送请求并接收回答; 服务器不回答时 (不存在的标签) 回答为空
    Private Function Ask(ByVal Request As String, ByRef Reply As String, ByRef strInfor As String) As Int16
        Dim Buffer(65535) As Byte
        Dim Length As Integer
        If Client Is Nothing Then strInfor = "未连接服务器" : Return -1
        Try
            Dim Stream As NetworkStream = Client.GetStream()
            Dim Bytes() As Byte = Encoding.UTF8.GetBytes(Request)
            Stream.Write(Bytes, 0, Bytes.Length)
            Try
                Do
                    ' Each read appends at Length, and the 20 ms pause lets the rest of a reply
                    ' arrive before Available is checked.
                    Length += Stream.Read(Buffer, Length, Buffer.Length - Length)
                    Threading.Thread.Sleep(20)
                Loop While Client.Available > 0
            Catch ex As IO.IOException When Client.Connected
            End Try
        Catch ex As Exception
            strInfor = "通讯错误: " & ex.Message
            Return -1
        End Try
        Reply = Encoding.UTF8.GetString(Buffer, 0, Length)
        Return 0
    End Function

End Module
