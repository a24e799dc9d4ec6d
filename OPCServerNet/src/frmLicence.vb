''' <summary>
''' Activates the software for the current machine. On load, GetSN builds a serial from the
''' processor ID and a six-element array from GetMac, and shows it so the user can enter a key.
''' KeyCheck fills MacByte again from the same array and compares its sum, largest and smallest
''' values, average and XOR against numeric fields of the key. butAck accepts any non-negative
''' result, sets LicenPass and writes the key with BinKeySave. BinKeyLoad reverses that encoding so
''' the saved key can be read back.
''' </summary>
Public Class frmLicence
    ''' <summary>
    ''' The key file sits next to the executable. BinKeySave overwrites it and BinKeyLoad reads it.
    ''' </summary>
    Private BaseFile As String = Application.StartupPath & "\Aut.lic"
    Private MacByte(5) As Byte
    Private SoftID As String = "4934"
    ''' <summary>
    ''' SoftID feeds both the serial, as Hex(SoftID), and KeyCheck, where its digits are subtracted
    ''' from key fields, so changing it changes every serial and invalidates existing keys.
    ''' </summary>
    Private GetMac As New SoftInfor.SoftInfor
    '==========================================================================
    Private Sub frmLicence_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Me.CenterToScreen()
        Me.TopMost = True
        ' GetSN returns an empty string when the GetMac array is unusable, which leaves this box
        ' blank.
        txtSoftID.Text = Me.GetSN()
        txtKey.Focus()
    End Sub
    '==========================================================================
    Private Function CheckIP(ByVal IP As String) As Boolean
        ' Requires exactly four dot-separated parts, each with a Val from 0 to 255. Non-numeric
        ' parts Val to 0 and pass, so "a.1.2.3" returns True.
        Dim IPArr
        Dim I As Int16
        '分割
        IPArr = Split(IP, ".")
        If UBound(IPArr) <> 3 Then
            CheckIP = False
            Exit Function
        End If
        '检查是否为0-255之间的数
        For I = 0 To 3
            If Val(IPArr(I)) < 0 Or Val(IPArr(I)) > 255 Then
                CheckIP = False
                Exit Function
            End If
        Next
        CheckIP = True
    End Function
    '==========================================================================
    '获取CPU序列号
    '==========================================================================
    Private Function GetCpuID() As String
        ' Any WMI failure, including a ProcessorId value of Nothing whose ToString throws, returns
        ' "unknow" instead of raising an error.
        Try
            Dim mc As Management.ManagementClass
            Dim moc As Management.ManagementObjectCollection
            Dim mo As Management.ManagementObject
            Dim str As String = ""
            mc = New Management.ManagementClass("win32_Processor")
            moc = mc.GetInstances()

            ' Only the first processor instance is read. An empty collection leaves str as "".
            For Each mo In moc
                str = mo.Properties("ProcessorId").Value.ToString()
                '只取一个
                Exit For
            Next
            moc = Nothing
            mc = Nothing
            Return str
        Catch
            Return "unknow"
        Finally
        End Try
    End Function
    '===========================================================================
    '取CPUID和MAC地址
    '===========================================================================
    Public Function GetSN() As String
        ' Serial layout: three leading and three trailing CPU id characters, a 4-digit byte sum,
        ' hex of inverted bytes 0, 5 and 1, a 3-digit XOR of the inverted bytes, hex of inverted
        ' bytes 2 and 4, then Hex(SoftID).
        Dim MacByteTemp(5) As Byte
        Dim CpuId As String
        Dim MacAdress
        Dim TempStr As String
        Dim I As Int16
        Dim W1, W2 As Integer
        Dim TempByte(6) As String
        CpuId = Me.GetCpuID()
        MacAdress = GetMac.GetSoftID(404)
        ' GetSoftID must return a six-element array. Any other result makes the serial empty.
        If TypeName(MacAdress) = "Empty" Then
            GetSN = ""
            Exit Function
        End If
        If UBound(MacAdress) <> 5 Then
            GetSN = ""
            Exit Function
        End If
        '取Mac地址
        For I = 0 To 5
            MacByte(I) = MacAdress(I)
            W1 += MacAdress(I)
            ' Each byte is inverted before use, for example 0x1A gives 229, which Hex renders as
            ' "E5".
            MacByteTemp(I) = 255 - MacByte(I)
            W2 = W2 Xor MacByteTemp(I)
        Next
        ' Left-padding and then keeping the rightmost four characters fixes the width, for example
        ' a sum of 765 becomes "0765".
        TempStr = "000000" & W1
        TempByte(0) = Mid(TempStr, Len(TempStr) - 3, 4)
        TempStr = "00" & Hex(MacByteTemp(0))
        TempByte(1) = Mid(TempStr, Len(TempStr) - 1, 2)
        TempStr = "00" & Hex(MacByteTemp(5))
        TempByte(2) = Mid(TempStr, Len(TempStr) - 1, 2)
        TempStr = "00" & Hex(MacByteTemp(1))
        TempByte(3) = Mid(TempStr, Len(TempStr) - 1, 2)
        ' XOR of bytes never exceeds 255, so three digits always hold W2.
        TempStr = "00000" & W2
        TempByte(4) = Mid(TempStr, Len(TempStr) - 2, 3)
        TempStr = "00" & Hex(MacByteTemp(2))
        TempByte(5) = Mid(TempStr, Len(TempStr) - 1, 2)
        TempStr = "00" & Hex(MacByteTemp(4))
        TempByte(6) = Mid(TempStr, Len(TempStr) - 1, 2)
        '返回
        GetSN = Mid(CpuId, 1, 3) & Mid(CpuId, Len(CpuId) - 2, 3)
        For I = 0 To 6
            GetSN &= TempByte(I)
        Next
        GetSN &= Hex(SoftID)
    End Function
    '===========================================================================
    '生成密匙检查函数（使用MAC地址）
    '正常:返回>0
    '错误：数值<0
    '-901:无效的MAC地址
    '-902:密匙与MAC和不符
    '-903:第二位与最大值不符
    '-904:第三位与最小值不符
    '-905:第四位平均值不符
    '-906:第五位异或值不符
    '-907:校验和不符
    '===========================================================================
    Public Function KeyCheck(ByVal Key As String) As Int16
        Dim M As String
        Dim MacAdress
        Dim DecNent() As Int16
        Dim I As Int16
        Dim TempStr As String
        Dim W1 As Integer
        Dim Sethr As Byte
        Dim Smin As Byte
        '第四位为平均值
        Dim SAvg As Byte
        '第五位为异或值
        Dim XorByte As Integer
        ' The key is read as fixed-width decimal fields: 4 digits from position 3, then four
        ' 3-digit fields from 7, 10, 13 and 16, and a 3-digit checksum from 19. The first two
        ' characters are never examined.
        DecNent = {0, 0, 0, 0, 0}
        TempStr = ""
        M = SoftID
        Smin = 0
        Sethr = 255
        MacAdress = GetMac.GetSoftID(404)
        If TypeName(MacAdress) = "Empty" Then
            KeyCheck = -901
            Exit Function
        End If
        If UBound(MacAdress) <> 5 Then
            KeyCheck = -901
            Exit Function
        End If
        '取Mac地址
        For I = 0 To 5
            MacByte(I) = MacAdress(I)
            W1 += MacByte(I)
            ' After the loop, Smin holds the largest byte and Sethr the smallest, which is what
            ' the -903 and -904 checks compare against.
            If Smin < MacByte(I) Then Smin = MacByte(I)
            If Sethr > MacByte(I) Then Sethr = MacByte(I)
            XorByte = XorByte Xor MacByte(I)
        Next
        ' Integer division truncates, for example a sum of 765 gives 127.
        SAvg = W1 \ 6
        TempStr = Trim(Key)
        DecNent(0) = Val(Mid(TempStr, 3, 4)) - Val(Mid(M, 1, 1))
        ' 1530 equals 6 × 255, so the field must equal the sum of the inverted bytes plus SoftID's
        ' first digit. For six bytes of 0x10, that is 1434 + 4 = 1438.
        If DecNent(0) <> 1530 - W1 Then Return -902
        DecNent(1) = Val(Mid(TempStr, 7, 3)) - Val(Mid(M, 2, 1))
        If DecNent(1) <> 255 - Smin Then Return -903
        DecNent(2) = Val(Mid(TempStr, 10, 3)) - Val(Mid(M, 3, 1))
        If DecNent(2) <> 255 - Sethr Then Return -904
        DecNent(3) = Val(Mid(TempStr, 13, 3)) - Val(Mid(M, 4, 1))
        If DecNent(3) <> 255 - SAvg Then Return -905
        DecNent(4) = Val(Mid(TempStr, 16, 3)) - Val(Mid(M, 5, 1))
        If DecNent(4) <> 255 - XorByte Then Return -906
        ' Adding each SoftID digit back makes W1 the sum of the raw field values, which the
        ' "48"-prefixed checksum digits must equal.
        W1 = 0
        For I = 0 To 4
            W1 += DecNent(I)
            W1 += Val(Mid(M, I + 1, 1))
        Next
        If Val("48" & Mid(TempStr, 19, 3)) <> W1 Then Return -907
        '验证正确
        Return 6688
    End Function
    '===========================================================================
    'OK
    '===========================================================================
    Private Sub butAck_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butAck.Click
        Dim MyKey As String, I As Int16
        MyKey = Trim(txtKey.Text)
        ' An empty key is ignored without a message.
        If MyKey = "" Then Exit Sub
        I = Me.KeyCheck(MyKey)
        If I < 0 Then
            MsgBox("软件密匙错误!", 48, "软件激活")
            Exit Sub
        End If
        LicenPass = True
        ' The key is stored only after KeyCheck accepts it.
        BinKeySave(MyKey)
        MsgBox("软件已经成功激活!", 64 + 0, "软件激活")
        Me.Close()
    End Sub
    '===========================================================================
    '关闭
    '===========================================================================
    Private Sub butClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butClose.Click
        Me.Close()
    End Sub
    '===========================================================================
    '加密保存密匙
    '===========================================================================
    Private Function BinKeySave(ByVal Key As String) As Int16
        Dim TempStr As String
        Dim I As Int16
        Dim StrleN As Integer
        Dim DecNent() As Int32
        TempStr = Trim(Key)
        StrleN = Len(TempStr)
        ' Each character is written as a 4-byte Int32 of Asc plus three times its index, so "AB"
        ' writes 65 and 67. FileMode.Create replaces any earlier file.
        ReDim DecNent(StrleN - 1)
        Dim fs As New System.IO.FileStream(BaseFile, System.IO.FileMode.Create, IO.FileAccess.ReadWrite)
        Dim bw As New System.IO.BinaryWriter(fs)
        For I = 0 To StrleN - 1
            DecNent(I) = Asc(Mid(TempStr, I + 1, 1)) + I * 3
            bw.Write(DecNent(I))
        Next
        bw.Close()
        fs.Close()
        Return 6002
    End Function
    '===========================================================================
    '读取并解密密匙
    '===========================================================================
    Public Function BinKeyLoad() As String
        Dim I As Int16, J As Int16, MndNum As Int32, NumLen As Int32
        Dim ByteArr() As Int32
        Dim DecNent() As Int32
        Dim TempStr As String
        TempStr = ""
        ReDim ByteArr(5)
        ' If no key file exists, an empty string is returned rather than an error.
        If Not System.IO.File.Exists(BaseFile) Then
            Return ""
        End If
        NumLen = 0
        MndNum = 5
        J = 0
        Dim fs As New System.IO.FileStream(BaseFile, System.IO.FileMode.Open, IO.FileAccess.Read)
        Dim br As New System.IO.BinaryReader(fs)
        NumLen = fs.Length
        ' File length divided by four gives the number of stored Int32 values, and any trailing
        ' partial value is ignored. Subtracting I*3 below undoes the offset added by BinKeySave.
        ReDim DecNent(NumLen \ 4 - 1)
        For I = 0 To UBound(DecNent)
            DecNent(I) = br.ReadInt32()
            TempStr &= Chr(DecNent(I) - I * 3)
        Next
        fs.Close()
        br.Close()
        Return TempStr
    End Function
    '===========================================================================
    '软件试用
    '===========================================================================
    Private Sub butLicHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butLicHelp.Click
        ' This form is closed before frmAbort is shown modally.
        Me.Close()
        frmAbort.ShowDialog()
    End Sub
End Class
