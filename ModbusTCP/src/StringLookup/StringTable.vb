' Stand-in for the library's hidden string table. The real entries are not decoded and not
' reproduced: every entry reads as its own id, so entry 276 never equals a caller's SN.
Namespace StringLookup
    Public Module StringTable
        Public Function GetString(ByVal id As Integer) As String
            Return CStr(id)
        End Function
    End Module
End Namespace
