' Stand-in for the program's hidden string table. The real strings are not decoded and not
' reproduced: every entry reads as its own id.
Namespace Global.ResourceStrings
    Public Module StringTable
        Public Function GetString(ByVal id As Integer) As String
            Return CStr(id)
        End Function

        Public Function LangRef(ByVal id As Integer) As String
            Return GetString(id)
        End Function
    End Module
End Namespace
