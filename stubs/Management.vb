''' <summary>
''' Stand-in for the part of System.Management (WMI) that Form4.port_search calls: the
''' Win32_PnPEntity class lists one device per port of ELLAREN_COMPORTS (see Kernel32Serial).
''' </summary>
Namespace Global.System.Management
    Public Class ManagementClass
        Private ReadOnly className As String

        Public Sub New(ByVal path As String)
            className = path
        End Sub

        Public Function GetInstances() As List(Of ManagementObject)
            Dim devices As New List(Of ManagementObject)
            If className <> "Win32_PnPEntity" Then Return devices
            For Each port As String In EllaRen.Kernel32Serial.ComPorts().Keys
                devices.Add(New ManagementObject("ECU stand-in (" & port & ")", port))
            Next
            Return devices
        End Function
    End Class

    Public Class ManagementObject
        Private ReadOnly properties As New Dictionary(Of String, Object)

        Public Sub New(ByVal caption As String, ByVal deviceId As String)
            properties("Caption") = caption
            properties("DeviceID") = deviceId
        End Sub

        Public Function GetPropertyValue(ByVal propertyName As String) As Object
            Return properties(propertyName)
        End Function
    End Class
End Namespace
