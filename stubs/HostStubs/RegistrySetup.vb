Imports Microsoft.Win32

''' <summary>
''' STAND-IN for the installer of the launching system: writes the registry values that the two
''' programs read, pointing them at the stand-ins on this machine.
''' </summary>
Public Module RegistrySetup

    Public Const C_CONSUMER_KEY As String = "stand-in-consumer-key"
    Public Const C_CONSUMER_SECRET As String = "stand-in-consumer-secret"

    ''' <summary>
    ''' The profile's FileLocations (SQLServerConnection, the way the launching system writes it,
    ''' and the Data folder), the debug log folder, and the service address and consumer key of
    ''' each program's web service.
    ''' </summary>
    Public Sub Write(Profile As String, SqlPort As Integer, AudioboomPort As Integer, TwitterPort As Integer, DataFolder As String, DebugFolder As String)
        Using Locations As RegistryKey = Registry.LocalMachine.CreateSubKey("SOFTWARE\PrinoVik\Myriad v3\Profiles\" & Profile & "\FileLocations")
            Locations.SetValue("SQLServerConnection", "Provider=SQLOLEDB;Data Source=127.0.0.1," & SqlPort & ";User ID=myriad;Password=myriad;DataTypeCompatibility=80")
            Locations.SetValue("Data", DataFolder)
        End Using
        Registry.SetValue("HKEY_LOCAL_MACHINE\SOFTWARE\PrinoVik", "DebugPath", DebugFolder)
        For Each Service In {New KeyValuePair(Of String, Integer)("HKEY_CURRENT_USER\Software\PrinoVik\Myriad News v4\Capture\Audioboo", AudioboomPort),
                             New KeyValuePair(Of String, Integer)("HKEY_CURRENT_USER\SOFTWARE\PrinoVik\Myriad News v4\Edit", TwitterPort)}
            Registry.SetValue(Service.Key, "ServiceURL", "http://127.0.0.1:" & Service.Value)
            Registry.SetValue(Service.Key, "ConsumerKey", C_CONSUMER_KEY)
            Registry.SetValue(Service.Key, "ConsumerSecret", C_CONSUMER_SECRET)
        Next
    End Sub

End Module
