Imports System
Imports System.Net.Sockets

''' <summary>
''' Declares the exports of the native OLEPCS library so managed code can call them directly, each
''' Alias giving the decorated export name. The number after @ is the byte count of the arguments on
''' the stack, and it only matches for 4-byte pointers and Integers, so the process must run as
''' 32-bit. The five empty Subs near the end take no part in any declaration here. FileTime is the
''' one structure the declarations pass by reference.
''' </summary>
Module Module2
    Declare Function WTOPCsvrRevision Lib "OLEPCS" Alias "_WTOPCsvrRevision@0" () As Short
    Declare Function InitWTOPCsvr Lib "OLEPCS" Alias "_InitWTOPCsvr@8" (ByRef CLSID_Svr As Byte, ByVal ServerRate As Integer) As Integer
    Declare Function UninitWTOPCsvr Lib "OLEPCS" Alias "_UninitWTOPCsvr@0" () As Integer

    Declare Function ResetServerRate Lib "OLEPCS" Alias "_ResetServerRate@4" (ByVal ServerRate As Integer) As Integer
    Declare Function SetVendorInfo Lib "OLEPCS" Alias "_SetVendorInfo@4" (ByRef VendorInfo As Byte) As Integer

    Declare Function UpdateRegistry Lib "OLEPCS" Alias "_UpdateRegistry@16" (ByRef CLSID_Svr As Byte, ByRef Name As Byte, ByRef Descr As Byte, ByRef ExePath As Byte) As Integer
    Declare Function AddLocalServiceKeysToRegistry Lib "OLEPCS" Alias "_AddLocalServiceKeysToRegistry@4" (ByRef Name As Byte) As Integer
    Declare Function UnregisterServer Lib "OLEPCS" Alias "_UnregisterServer@8" (ByRef CLSID_Svr As Byte, ByRef Name As Byte) As Integer

    Declare Function CreateTag Lib "OLEPCS" Alias "_CreateTag@28" (ByRef Name As Byte, <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.Struct)> ByVal Value As Object, ByVal InitialQuality As Short, ByVal IsWritable As Integer) As Integer
    Declare Function UpdateTag Lib "OLEPCS" Alias "_UpdateTag@24" (ByVal TagHandle As Integer, <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.Struct)> ByVal Value As Object, ByVal Quality As Short) As Integer
    Declare Function UpdateTagWithTimeStamp Lib "OLEPCS" Alias "_UpdateTagWithTimeStamp@32" (ByVal TagHandle As Integer, ByVal Value As Object, ByVal Quality As Short, _
                                                                                                ByVal Timestamp As Double) As Integer
    Declare Function UpdateTagByName Lib "OLEPCS" Alias "_UpdateTagByName@24" (ByRef Name As Byte, ByVal Value As Object, ByVal Quality As Short) As Integer

    Declare Function StartUpdateTags Lib "OLEPCS" Alias "_StartUpdateTags@0" () As Integer
    Declare Function UpdateTagToList Lib "OLEPCS" Alias "_UpdateTagToList@24" (ByVal TagHandle As Integer, ByVal Value As Object, ByVal Quality As Short) As Integer
    Declare Function EndUpdateTags Lib "OLEPCS" Alias "_EndUpdateTags@0" () As Integer
    Declare Function SetTagProperties Lib "OLEPCS" Alias "_SetTagProperties@28" (ByVal TagHandle As Integer, ByVal PropertyID As Integer, ByRef Description As Byte, ByVal Value As Object) As Integer

    Declare Function ReadTag Lib "OLEPCS" Alias "_ReadTag@8" (ByVal TagHandle As Integer, ByRef Value As Object) As Integer
    Declare Function ReadTagWithTimeStamp Lib "OLEPCS" Alias "_ReadTagWithTimeStamp@16" (ByVal TagHandle As Integer, ByRef Value As Object, ByRef Quality As Short, ByRef Timestamp As FileTime) As Integer
    Declare Function SuspendTagUpdates Lib "OLEPCS" Alias "_SuspendTagUpdates@8" (ByVal TagHandle As Integer, ByVal OnOff As Integer) As Integer
    Declare Function RemoveTag Lib "OLEPCS" Alias "_RemoveTag@4" (ByVal TagHandle As Integer) As Integer

    Declare Function NumbrClientConnections Lib "OLEPCS" Alias "_NumbrClientConnections@0" () As Integer
    Declare Sub RequestDisconnect Lib "OLEPCS" Alias "_RequestDisconnect@0" ()
    Declare Function RefreshAllClients Lib "OLEPCS" Alias "_RefreshAllClients@0" () As Integer

    Declare Function ConvertVBDateToFileTime1 Lib "OLEPCS" Alias "_ConvertVBDateToFileTime1@8" (ByRef VBDate As Date, ByRef Timestamp As Double) As Integer
    Declare Function ConvertFileTimeToVBDate1 Lib "OLEPCS" Alias "_ConvertFileTimeToVBDate1@8" (ByRef Timestamp As Double, ByRef VBDate As Date) As Integer
    ''' <summary>
    ''' A Declare statement marshals a String as an ANSI character pointer by default, one 4-byte
    ''' argument.
    ''' </summary>
    Declare Function Deactivate30MinTimer Lib "OLEPCS" Alias "_Deactivate30MinTimer@4" (ByVal sn As String) As Integer


    Declare Function UserAEMessage Lib "OLEPCS" Alias "_UserAEMessage@8" (ByRef Msg As Byte, ByVal Severity As Integer) As Integer

    Declare Function SetItemLevelAlarm Lib "OLEPCS" Alias "_SetItemLevelAlarm@20" (ByVal TagHandle As Integer, ByVal LevelID As Integer, ByVal Limit As Single, ByVal Severity As Integer, ByVal Enabled As Integer) As Integer
    Declare Function GetItemLevelAlarm Lib "OLEPCS" Alias "_GetItemLevelAlarm@20" (ByVal TagHandle As Integer, ByVal LevelID As Integer, ByRef Limit As Single, ByRef Severity As Integer, ByRef Enabled As Integer) As Integer

    ''' <summary>
    ''' The delegate is turned into a native function pointer. It must stay referenced from managed
    ''' code for as long as the library may call it, or the garbage collector can reclaim it.
    ''' </summary>
    Declare Function EnableWriteNotification Lib "OLEPCS" Alias "_EnableWriteNotification@8" (ByVal Callback As WriteCallback, ByVal ConvertToNative As Integer) As Integer
    Declare Function EnableUnknownItemNotification Lib "OLEPCS" Alias "_EnableUnknownItemNotification@4" (ByVal Callback As UnknownItemCallback) As Integer
    ''' <summary>
    ''' This callback, and those of the next three declarations, is passed as a raw 32-bit Integer,
    ''' not a delegate, so no managed reference keeps any target alive.
    ''' </summary>
    Declare Function EnableItemRemovalNotification Lib "OLEPCS" Alias "_EnableItemRemovalNotification@4" (ByVal Callback As Integer) As Integer
    Declare Function EnableDisconnectNotification Lib "OLEPCS" Alias "_EnableDisconnectNotification@4" (ByVal Callback As Integer) As Integer
    Declare Function EnableEventMsgs Lib "OLEPCS" Alias "_EnableEventMsgs@4" (ByVal Callback As Integer) As Integer
    Declare Function EnableDeviceRead Lib "OLEPCS" Alias "_EnableDeviceRead@4" (ByVal Callback As Integer) As Integer

    Public Sub NotificationCallback(ByVal TagHandle As Integer, ByRef newValue As Object, ByRef DeviceError As Integer)
    End Sub

    Sub ItemremovedCallback(ByVal Itemhandle As Integer, ByRef PathName As Byte, ByRef ItemName As Byte)
    End Sub

    Sub DisconnectCallback(ByVal nConnects As Integer)
    End Sub

    Sub EventMsgCallback(ByRef Msg As Byte)
    End Sub

    Sub DeviceReadCallback(ByVal TagHandle As Integer, ByRef newValue As Object, ByRef Quality As Short, ByRef Timestamp As Date)
    End Sub

    ''' <summary>
    ''' The layout is sequential, low half first, so the two Integers form one 64-bit count the
    ''' native side can read in place.
    ''' </summary>
    Structure FileTime
        Dim dwLowDateTime As Integer
        Dim dwHighDateTime As Integer
    End Structure
End Module
