Imports System.IO
Imports System.Threading

''' <summary>
''' STAND-INS for the hosts that the two programs need and that can't be had here: SQL Server,
''' the Audioboom and Twitter web services, and the launching system's registry settings.
''' Usage: HostStubs.exe [/PROFILE=Demo] [/SQLPORT=14330] [/AUDIOBOOMPORT=18080]
''' [/TWITTERPORT=18081] [/DATA=folder] [/OUT=folder]
''' </summary>
Module Program

    Sub Main(Args As String())
        Dim Settings As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase) From {
            {"PROFILE", "Demo"}, {"SQLPORT", "14330"}, {"AUDIOBOOMPORT", "18080"}, {"TWITTERPORT", "18081"},
            {"DATA", Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data")},
            {"OUT", Path.Combine(Path.GetTempPath, "HostStubs")}}
        For Each Arg As String In Args
            If Arg.StartsWith("/") AndAlso Arg.Contains("=") Then Settings(Arg.Substring(1, Arg.IndexOf("=") - 1)) = Arg.Substring(Arg.IndexOf("=") + 1)
        Next
        Dim Data As String = Path.GetFullPath(Settings("DATA"))
        Dim Output As String = Path.GetFullPath(Settings("OUT"))

        RegistrySetup.Write(Settings("PROFILE"), CInt(Settings("SQLPORT")), CInt(Settings("AUDIOBOOMPORT")), CInt(Settings("TWITTERPORT")), Data, Path.Combine(Output, "DebugFiles"))
        Try
            Call New SqlServerStub(CInt(Settings("SQLPORT")), Data).Start()
            Call New AudioboomStub(CInt(Settings("AUDIOBOOMPORT")), Path.Combine(Output, "audioboom")).Start()
            Call New TwitterStub(CInt(Settings("TWITTERPORT")), Path.Combine(Output, "twitter")).Start()
        Catch ex As Exception When TypeOf ex Is Net.Sockets.SocketException OrElse TypeOf ex Is Net.HttpListenerException
            Console.WriteLine("HostStubs: a port is taken (" & ex.Message & "); the stand-ins already running keep serving, and the settings are written.")
            Return
        End Try

        Console.WriteLine("HostStubs ready: SQL Server on 127.0.0.1:" & Settings("SQLPORT") & ", Audioboom on :" & Settings("AUDIOBOOMPORT") &
                          ", Twitter on :" & Settings("TWITTERPORT") & "; profile " & Settings("PROFILE") & ", data " & Data & "; received items and debug logs under " & Output)
        Thread.Sleep(Timeout.Infinite)
    End Sub

End Module
