Imports HostStubs

''' <summary>
''' The stand-ins, started once per test run on ports of their own, with the registry pointed at
''' them under the profile "Test".
''' </summary>
Public Module TestHosts

    Public Const C_PROFILE As String = "Test"
    Public ReadOnly Output As String = IO.Path.Combine(IO.Path.GetTempPath, "HostStubs-tests")
    Public ReadOnly Data As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data")
    Public ReadOnly Sql As New SqlServerStub(24330, Data)
    Public ReadOnly Audioboom As New AudioboomStub(28080, IO.Path.Combine(Output, "audioboom"))
    Public ReadOnly Twitter As New TwitterStub(28081, IO.Path.Combine(Output, "twitter"))

    Sub New()
        Sql.Start()
        Audioboom.Start()
        Twitter.Start()
        RegistrySetup.Write(C_PROFILE, 24330, 28080, 28081, Data, IO.Path.Combine(Output, "DebugFiles"))
    End Sub

End Module
