' Stand-in for the framework's System.Management (WMI), which Mono does not implement.
' Only what TripleDES.GetMacAdress calls: the class Win32_NetworkAdapterConfiguration, answered
' from System.Net.NetworkInformation: each adapter but loopback, IPEnabled when it is up.

Public Class ManagementClass
    ' Every path answers as Win32_NetworkAdapterConfiguration, the one class that is asked for.
    Public Sub New(ByVal path As String)
    End Sub

    Public Function GetInstances() As ManagementObjectCollection
        Dim Instances As New ManagementObjectCollection
        For Each Nic As NetworkInterface In NetworkInterface.GetAllNetworkInterfaces()
            If Nic.NetworkInterfaceType = NetworkInterfaceType.Loopback Then Continue For
            Dim Mac As String = BitConverter.ToString(Nic.GetPhysicalAddress().GetAddressBytes()).Replace("-", ":")
            Instances.Add(New ManagementObject(Nic.OperationalStatus = OperationalStatus.Up, Mac))
        Next
        Return Instances
    End Function
End Class

Public Class ManagementObjectCollection
    Inherits List(Of ManagementObject)
End Class

Public Class ManagementObject
    Private ReadOnly m_values As New Dictionary(Of String, Object)

    Public Sub New(ByVal IPEnabled As Boolean, ByVal MacAddress As String)
        m_values("IPEnabled") = IPEnabled
        m_values("MacAddress") = MacAddress
    End Sub

    Default Public ReadOnly Property Item(ByVal name As String) As Object
        Get
            Return m_values(name)
        End Get
    End Property
End Class
