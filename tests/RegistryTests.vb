Imports Xunit
Imports Microsoft.Win32
Imports HM_Plugin
Imports PluginMGMT

' Every case that touches the registry key lives here, so none run in parallel.
Public Class RegistryTests
    ' Spelt as PluginEngine spells it: Mono caches an open key by its spelling.
    Const Key = "Software\\HealthMonitor\\Plugins\\"
    Const Missing = "/nowhere/Missing.dll"
    ReadOnly stub As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "CheckDisk.dll")
    ReadOnly added As New List(Of String), notAdded As New List(Of String)
    ReadOnly engine As New PluginEngine

    Public Sub New()
        Registry.LocalMachine.DeleteSubKeyTree(Key, False)
        AddHandler engine.pluginAdded, Sub(p, t) added.Add(p & "|" & t)
        AddHandler engine.pluginNotAdded, Sub(p, t) notAdded.Add(p & "|" & t)
    End Sub

    Private Sub Register()
        Using k = Registry.LocalMachine.CreateSubKey(Key)
            k.SetValue("DiskC", stub)
            k.SetValue("DiskD", stub)
            k.SetValue("Missing", Missing)
        End Using
    End Sub

    <Fact>
    Public Sub LoadPluginsNamesEachAfterItsValueAndReportsFailures()
        Assert.False(engine.LoadPlugins())
        Register()
        Assert.True(engine.LoadPlugins())

        Assert.Equal({"DiskC", "DiskD"}, engine.plugins.toArray().Select(Function(p) p.Name).OrderBy(Function(n) n))
        Assert.Equal({stub & "|HM_Plugin.CheckPlugin", stub & "|HM_Plugin.CheckPlugin"}, added)
        Assert.Equal({Missing & "|HM_Plugin.CheckPlugin"}, notAdded)
    End Sub

    <Fact>
    Public Sub LoadPluginTableFieldsReturnsTheRegisteredPluginsFields()
        Assert.Null(engine.LoadPluginTableFields("DiskC"))
        Register()
        Assert.Equal(New CheckPlugin().FieldsList, engine.LoadPluginTableFields("DiskC"))
        Assert.Null(engine.LoadPluginTableFields("Other"))
        Assert.Null(engine.LoadPluginTableFields("Missing"))
        Assert.Equal({Missing & "|HM_Plugin.CheckPlugin"}, notAdded)
    End Sub

    <Fact>
    Public Sub LoadPluginsMultiInstanceNeedsCheckDiskAtItsFixedPath()
        Const fixedPath = "/HealthMonitor_3.0/Checks/CheckDisk/bin/CheckDisk.dll"
        IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(fixedPath))
        IO.File.Delete(fixedPath)
        Assert.False(engine.LoadPluginsMultiInstance())

        IO.File.Copy(stub, fixedPath)
        Assert.True(engine.LoadPluginsMultiInstance())
        Assert.Equal({"D:\HealthMonitor_3.0\Checks\CheckDisk\bin\CheckDisk.dll|HM_Plugin.CheckPlugin"}, added)
    End Sub
End Class
