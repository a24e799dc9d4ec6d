Option Strict Off
Option Explicit On
Imports PlcInterop.PlcNativeApi

Namespace Session
''' <summary>
''' The checks PlcClient runs before a call, and the library's trial: after a link with an SN that
''' is not the licensed one, ES_Exchange_Time successful exchanges are allowed (ES_ExchangeCount
''' counts them), then IsSever_OK refuses. ES_Exchange is set by a successful link.
''' </summary>
Public Module ConnectionState

    Public ES_Exchange As Integer
    Public ES_Exchange_Time As Integer
    Public ES_IO_Link As Boolean = True
    Public ES_ExchangeCount As Integer

    ''' <summary>True while the connection table has a free slot.</summary>
    Public Function ConnectDefined() As Boolean
        Return Array.IndexOf(ES_GS, Nothing) >= 0
    End Function

    Public Function IsValidIP(IP As String) As Boolean
        Dim Address As Net.IPAddress = Nothing
        Return IP IsNot Nothing AndAlso IP.Split("."c).Length = 4 AndAlso Net.IPAddress.TryParse(IP, Address)
    End Function

    ''' <summary>Is the device reachable: one ping within WaitTime.</summary>
    Public Function StartConnect(IP As String, WaitTime As Integer) As Boolean
        Try
            Return New Net.NetworkInformation.Ping().Send(IP, WaitTime).Status = Net.NetworkInformation.IPStatus.Success
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>True while the connection table holds an open connection.</summary>
    Public Function GetExchangeValue() As Boolean
        Return Array.Exists(ES_GS, Function(c) c IsNot Nothing)
    End Function

    Public Function IsSever_OK() As Boolean
        Return ES_Exchange <> 0 And (ES_Exchange_Time <= 0 Or ES_ExchangeCount < ES_Exchange_Time)
    End Function

    Private ReadOnly Claimed As New Dictionary(Of String, Date)

    ''' <summary>
    ''' How many windows with this caption are open. A 0 answer lets the caller open one, so until
    ''' it shows (2 s at most) the other callers hear 1: one box at a time, whatever the thread.
    ''' </summary>
    Public Function CheckMessage(Owner As Object, Caption As String) As Integer
        SyncLock Claimed
            Dim Count As Integer
            For Each Form As Windows.Forms.Form In New ArrayList(Windows.Forms.Application.OpenForms)
                If Form.Text = Caption Then Count += 1
            Next
            If Count > 0 Then Claimed.Remove(Caption) : Return Count
            If Claimed.ContainsKey(Caption) AndAlso Now < Claimed(Caption).AddSeconds(2) Then Return 1
            Claimed(Caption) = Now
            Return 0
        End SyncLock
    End Function

    Public Function PPBit_Test(Handle As IntPtr, Memory As Integer, Address As UShort, Bit As UShort, ByRef State As Boolean) As Short
        Return ReadBit(Handle, Memory, Address, Bit, 0, State)
    End Function

    Public Function PPBit_Set(Handle As IntPtr, Memory As Integer, Address As UShort, Bit As UShort) As Short
        Return WriteBit(Handle, Memory, Address, Bit, True)
    End Function

    Public Function PPBit_Reset(Handle As IntPtr, Memory As Integer, Address As UShort, Bit As UShort) As Short
        Return WriteBit(Handle, Memory, Address, Bit, False)
    End Function

    ''' <summary>A coil area's bit is the coil at Address + Bit; a register's is bit Bit of it.</summary>
    Private Function ReadBit(Handle As IntPtr, Memory As Integer, Address As UShort, Bit As UShort, ByRef Value As Integer, ByRef State As Boolean) As Short
        Dim Data() As Object = Nothing
        Dim Result As Short
        Select Case Memory
            Case 1 : Result = PPRead_DI(Handle, 2, Address + Bit, 1, Data)
            Case 2 : Result = PPRead_DQ(Handle, 2, Address + Bit, 1, Data)
            Case 3 : Result = PPRead_DR(Handle, 2, Address, 1, Data)
            Case 4 : Result = PPRead_HR(Handle, 2, Address, 1, Data)
            Case Else : Return -6
        End Select
        If Result < 0 Then Return Result
        Value = Data(0)
        State = If(Memory <= 2, Value <> 0, ((Value >> Bit) And 1) = 1)
        Return 0
    End Function

    ''' <summary>Reads, changes and writes back one bit; DI and DR can't be written (-70).</summary>
    Private Function WriteBit(Handle As IntPtr, Memory As Integer, Address As UShort, Bit As UShort, NewState As Boolean) As Short
        Dim Value As Integer, State As Boolean
        Dim Result As Short = ReadBit(Handle, Memory, Address, Bit, Value, State)
        If Result < 0 Then Return Result
        Select Case Memory
            Case 2 : Return PPWrite_DQ(Handle, 2, Address + Bit, 1, {CObj(NewState)})
            Case 4 : Return PPWrite_Register(Handle, 2, Address, If(NewState, Value Or (1 << Bit), Value And Not (1 << Bit)))
        End Select
        Return -70
    End Function

End Module
End Namespace
