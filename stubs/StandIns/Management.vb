' Stand-in for System.Management (WMI), whose Mono build throws NotImplementedException. It answers
' the Win32_PnPEntity query with one entry per paired device, as Windows lists a Bluetooth serial
' port: its PnP device id holds the device's address and its caption ends with the port.
Namespace System.Management
    Public Class ManagementObjectSearcher
        Private ReadOnly query As String

        Public Sub New(query As String)
            Me.query = query
        End Sub

        Public Function [Get]() As List(Of ManagementObject)
            If Not query.Contains("Win32_PnPEntity") Then Return New List(Of ManagementObject)
            Return (From device In PairedDevice.All() Select New ManagementObject(device)).ToList()
        End Function
    End Class

    Public Class ManagementObject
        Private ReadOnly properties As New Dictionary(Of String, Object)

        Friend Sub New(device As PairedDevice)
            properties("PNPDeviceID") = "BTHENUM\{00001101-0000-1000-8000-00805F9B34FB}_LOCALMFG&0002\7&0&" + device.Address + "_C00000000"
            properties("Caption") = "Standard Serial over Bluetooth link (" + device.Port + ")"
        End Sub

        Public Function GetPropertyValue(propertyName As String) As Object
            Return properties(propertyName)
        End Function
    End Class
End Namespace
