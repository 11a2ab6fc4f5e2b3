' Finds check plugins through value entries under one registry key in HKEY_LOCAL_MACHINE. Each
' value name is a plugin name, and its data is the path of an assembly containing type
' HM_Plugin.CheckPlugin. LoadPlugins creates one instance per entry, names it after the value, and
' adds it to the shared plugins collection. It raises pluginAdded or pluginNotAdded for each entry
' so listeners can report the outcome. LoadPluginTableFields creates a separate instance only to
' read its FieldsList. TextFileLogging appends timestamped messages to log.txt.
Imports System
Imports System.Data
Imports Microsoft.Win32
Imports System.Reflection
Imports System.Runtime.Remoting

Public Class PluginEngine

    ''' <summary>
    ''' Nothing clears this collection, so each call to LoadPlugins appends another instance for
    ''' every registry entry.
    ''' </summary>
    Private cPicPlugins As New IPlugin_Collection

    Public Delegate Sub pluginAddedEventHandler(ByVal oPath As String, ByVal oType As String)
    Public Event pluginAdded As pluginAddedEventHandler

    Public Delegate Sub pluginNotAddedEventHandler(ByVal oPath As String, ByVal oType As String)
    Public Event pluginNotAdded As pluginNotAddedEventHandler

    Public ReadOnly Property plugins() As IPlugin_Collection
        Get
            ' Hands out the engine's own collection, so changes made by callers affect the
            ' engine's set.
            plugins = cPicPlugins
        End Get
    End Property

    Public Function LoadPlugins() As Boolean
        Try
            Dim oPluginFullFileName As String
            Dim oTypeName As String = "HM_Plugin.CheckPlugin"
            Dim rkMyCompany As RegistryKey
            ' When the key is absent, OpenSubKey returns Nothing; the loop then throws, the outer
            ' Catch handles it, and the method returns False.
            rkMyCompany = Registry.LocalMachine.OpenSubKey("Software\\HealthMonitor\\Plugins\\")

            ' Loop to retrieve keys/values.
            For Each sPlugName As String In rkMyCompany.GetValueNames
                ' The Object returned by GetValue is implicitly converted to the assembly path
                ' string.
                oPluginFullFileName = rkMyCompany.GetValue(sPlugName)

                Try
                    ' Create an instance of the plugin using the interface. 
                    ' The cast fails, and is caught, when the loaded type does not implement
                    ' Check_Plugin.
                    Dim objPlugin As Check_Plugin =
                    CType(Activator.CreateInstanceFrom(oPluginFullFileName,
                    oTypeName).Unwrap, Check_Plugin)

                    ' The plugin takes its Name from the registry value name, not from anything in
                    ' the assembly.
                    objPlugin.Name = sPlugName
                    cPicPlugins.add(objPlugin)

                    RaiseEvent pluginAdded(oPluginFullFileName, oTypeName)
                Catch ex As Exception
                    ' A failure only skips this entry; the loop continues, and the method still
                    ' returns True.
                    RaiseEvent pluginNotAdded(oPluginFullFileName, oTypeName)
                End Try
            Next
            rkMyCompany.Close()
            LoadPlugins = True
        Catch ex As Exception
            LoadPlugins = False
        End Try
    End Function

    Public Function LoadPluginTableFields(ByVal pluginName As String) As String(,)
        Try
            Dim oPluginFullFileName As String
            Dim oTypeName As String = "HM_Plugin.CheckPlugin"
            Dim rkMyCompany As RegistryKey
            rkMyCompany = Registry.LocalMachine.OpenSubKey("Software\\HealthMonitor\\Plugins\\")

            ' Loop to retrieve keys/values.
            For Each sPlugName As String In rkMyCompany.GetValueNames
                ' Only the value whose name equals pluginName is instantiated; other entries are
                ' ignored.
                If sPlugName = pluginName Then
                    oPluginFullFileName = rkMyCompany.GetValue(sPlugName)

                    Try
                        ' Create an instance of the plugin using the interface. 
                        Dim objPlugin As Check_Plugin =
                        CType(Activator.CreateInstanceFrom(oPluginFullFileName,
                        oTypeName).Unwrap, Check_Plugin)

                        ' The key is closed here because the Return bypasses the Close after the
                        ' loop.
                        rkMyCompany.Close()
                        Return objPlugin.FieldsList
                    Catch ex As Exception
                        RaiseEvent pluginNotAdded(oPluginFullFileName, oTypeName)
                    End Try
                End If
            Next
            ' If no value matches or creation fails, control reaches the end and the function
            ' returns Nothing.
            rkMyCompany.Close()

        Catch ex As Exception

        End Try
    End Function

    Public Function TextFileLogging(ByVal MessageString As String)
        Try
            Dim fso = CreateObject("Scripting.FileSystemObject")
            ' IO mode 8 opens the file for appending, and True creates it if it is missing, so
            ' each call adds an entry.
            Dim f = fso.OpenTextFile(AppDomain.CurrentDomain.BaseDirectory + "\log.txt", 8, True)
            f.writeline(Now & vbNewLine & MessageString & vbNewLine & "------------------------------------------------------------------------")
            f.Close()
        Catch ex As Exception

        End Try
    End Function

    Public Function LoadPluginsMultiInstance() As Boolean

        Try
            Dim oPluginFullFileName As String = "D:\HealthMonitor_3.0\Checks\CheckDisk\bin\CheckDisk.dll"

            Dim oTypeName As String = "HM_Plugin.CheckPlugin"
            Dim rkMyCompany As RegistryKey
            rkMyCompany = Registry.LocalMachine.OpenSubKey("Software\\HealthMonitor\\Plugins\\")
            If rkMyCompany IsNot Nothing Then rkMyCompany.Close()

            ' The same path is loaded twice to create two separate instances; only the second one
            ' is given a Name, and neither is added to the plugins collection.
            Dim myAssembly As Assembly = Assembly.LoadFrom(oPluginFullFileName)
            Dim o1 As Object = myAssembly.CreateInstance(oTypeName)

            Dim oPlugin As Check_Plugin = DirectCast(o1, Check_Plugin)

            Dim myAssembly2 As Assembly = Assembly.LoadFrom(oPluginFullFileName)
            Dim o2 As Object = myAssembly2.CreateInstance(oTypeName)

            Dim oPlugin2 As Check_Plugin = DirectCast(o2, Check_Plugin)
            oPlugin2.Name = "222"

            RaiseEvent pluginAdded(oPluginFullFileName, oTypeName)
            LoadPluginsMultiInstance = True
        Catch ex As Exception
            LoadPluginsMultiInstance = False
        End Try
    End Function

End Class
