Imports Xunit
Imports Microsoft.Win32
Imports HM_Plugin
Imports PluginMGMT

' Every case that touches the registry key lives here, so none run in parallel.
Public Class RegistryTests
    ' Spelt unlike PluginEngine's path: under Mono a key that is left open stays readable
    ' through that spelling after this one deletes it.
    Const Key = "Software\HealthMonitor\Plugins"
    ''' <summary>
    ''' Nothing exists at this path, so loading it fails and pluginNotAdded reports it.
    ''' </summary>
    Const Missing = "/nowhere/Missing.dll"
    ReadOnly stub As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "CheckDisk.dll")
    ReadOnly added As New List(Of String), notAdded As New List(Of String)
    ''' <summary>
    ''' xUnit makes a new instance for each test, so every test gets a fresh engine and empty event
    ''' lists.
    ''' </summary>
    ReadOnly engine As New PluginEngine

    Public Sub New()
        ' Passing False avoids an exception when the key is absent, so each test starts without
        ' it.
        Registry.LocalMachine.DeleteSubKeyTree(Key, False)
        AddHandler engine.pluginAdded, Sub(p, t) added.Add(p & "|" & t)
        AddHandler engine.pluginNotAdded, Sub(p, t) notAdded.Add(p & "|" & t)
    End Sub

    Private Sub Register()
        Using k = Registry.LocalMachine.CreateSubKey(Key)
            ' Two names share one DLL, so the engine must give two plug-ins, each named after its
            ' own value.
            k.SetValue("DiskC", stub)
            k.SetValue("DiskD", stub)
            k.SetValue("Missing", Missing)
        End Using
    End Sub

    <Fact>
    Public Sub LoadPluginsNamesEachAfterItsValueAndReportsFailures()
        ' With no key, LoadPlugins returns False.
        Assert.False(engine.LoadPlugins())
        Register()
        Assert.True(engine.LoadPlugins())

        ' The names are sorted because the order of the registry values is not relied on.
        Assert.Equal({"DiskC", "DiskD"}, engine.plugins.toArray().Select(Function(p) p.Name).OrderBy(Function(n) n))
        ' Each successful load raises pluginAdded once, with its path and type name; the missing
        ' DLL is not reported here.
        Assert.Equal({stub & "|HM_Plugin.CheckPlugin", stub & "|HM_Plugin.CheckPlugin"}, added)
        Assert.Equal({Missing & "|HM_Plugin.CheckPlugin"}, notAdded)
        Registry.LocalMachine.DeleteSubKeyTree(Key)
        ' The key is read again on each call, so after its removal the result is False.
        Assert.False(engine.LoadPlugins())
    End Sub

    <Fact>
    Public Sub LoadPluginTableFieldsReturnsTheRegisteredPluginsFields()
        Assert.Null(engine.LoadPluginTableFields("DiskC"))
        Register()
        Assert.Null(engine.LoadPluginTableFields("Other"))
        ' A name whose DLL cannot load returns Nothing and raises pluginNotAdded once.
        Assert.Null(engine.LoadPluginTableFields("Missing"))
        Assert.Equal({Missing & "|HM_Plugin.CheckPlugin"}, notAdded)
        ' A registered name gives the same rows as that plug-in's FieldsList.
        Assert.Equal(New CheckPlugin().FieldsList, engine.LoadPluginTableFields("DiskC"))
        Registry.LocalMachine.DeleteSubKeyTree(Key)
        Assert.Null(engine.LoadPluginTableFields("DiskC"))
    End Sub

    <Fact>
    Public Sub LoadPluginsMultiInstanceNeedsCheckDiskAtItsFixedPath()
        Const fixedPath = "/HealthMonitor_3.0/Checks/CheckDisk/bin/CheckDisk.dll"
        IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(fixedPath))
        ' Deleting the file makes the first call find nothing and return False.
        IO.File.Delete(fixedPath)
        Assert.False(engine.LoadPluginsMultiInstance())

        IO.File.Copy(stub, fixedPath)
        Register()
        ' Although three values are registered, only the DLL at the fixed path is reported, under
        ' its "D:\" spelling with backslashes.
        Assert.True(engine.LoadPluginsMultiInstance())
        Assert.Equal({"D:\HealthMonitor_3.0\Checks\CheckDisk\bin\CheckDisk.dll|HM_Plugin.CheckPlugin"}, added)
        Registry.LocalMachine.DeleteSubKeyTree(Key)
        Assert.False(engine.LoadPlugins())
    End Sub
End Class
