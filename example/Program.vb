' The host application's part: register the plug-ins given as NAME=PATH, then run each job.
Imports Microsoft.Win32
Imports PluginMGMT

Module Program
    Sub Main(args As String())
        Using key = Registry.LocalMachine.CreateSubKey("Software\HealthMonitor\Plugins")
            For Each arg In args
                ' Splitting with a limit of 2 keeps any "=" inside the path, so "DiskC=C:\a=b.dll"
                ' gives the name "DiskC" and the path "C:\a=b.dll"; an argument with no "=" gives
                ' one part, and parts(1) then throws.
                Dim parts = arg.Split({"="c}, 2)
                ' The value name becomes the plug-in's name and the value data its DLL path;
                ' repeating a name overwrites the earlier path.
                key.SetValue(parts(0), parts(1))
            Next
        End Using

        Dim engine As New PluginEngine
        ' Both events pass the DLL path first and the created type's name second.
        AddHandler engine.pluginAdded, Sub(p, t) Console.WriteLine("pluginAdded: " & p & ", " & t)
        AddHandler engine.pluginNotAdded, Sub(p, t) Console.WriteLine("pluginNotAdded: " & p & ", " & t)
        Console.WriteLine("LoadPlugins: " & engine.LoadPlugins())

        For Each plugin As Check_Plugin In engine.plugins
            Console.WriteLine("Plug-in " & plugin.Name & ", fields:")
            Dim fields = engine.LoadPluginTableFields(plugin.Name)
            ' Each row of fields is one table field, with its name in column 0 and its type in
            ' column 1; GetUpperBound(0) is the last row index, so three rows run from 0 to 2.
            For row = 0 To fields.GetUpperBound(0)
                Console.WriteLine("  " & fields(row, 0) & " As " & fields(row, 1))
            Next
        Next

        ' Each call appends its message to log.txt in the application's base directory.
        engine.TextFileLogging("Loaded " & engine.plugins.Count & " plug-ins")
        Console.WriteLine("Logged to " & AppDomain.CurrentDomain.BaseDirectory & "log.txt")
        Console.WriteLine("LoadPluginsMultiInstance: " & engine.LoadPluginsMultiInstance())
    End Sub
End Module
