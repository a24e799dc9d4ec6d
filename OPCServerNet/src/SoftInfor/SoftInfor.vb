Imports System.Net.NetworkInformation

Namespace Global.SoftInfor
    ''' <summary>Machine information for the licence dialog.</summary>
    Public Class SoftInfor
        ''' <summary>
        ''' 404: the physical address of the first network adapter that has one of six bytes; an empty
        ''' array when there is none.
        ''' </summary>
        Public Function GetSoftID(ByVal ID As Integer) As Object
            For Each Adapter As NetworkInterface In NetworkInterface.GetAllNetworkInterfaces()
                Dim Mac() As Byte = Adapter.GetPhysicalAddress().GetAddressBytes()
                If Mac.Length = 6 AndAlso Adapter.NetworkInterfaceType <> NetworkInterfaceType.Loopback Then Return Mac
            Next
            Return New Byte() {}
        End Function
    End Class
End Namespace
