' Stand-in for a real check plug-in (CheckDisk.dll, a separate program): the type
' HM_Plugin.CheckPlugin that PluginEngine creates. It names itself, lists a disk check's table
' fields and does no checking.
Imports System.Xml
Imports System.Drawing
Imports PluginMGMT

Public Class CheckPlugin
    Implements Check_Plugin

    Public Property Name As String = "CheckDisk" Implements Check_Plugin.Name
    Public Property VerboseLogging As Boolean Implements Check_Plugin.VerboseLogging
    Public ReadOnly Property LastStatus As Integer Implements Check_Plugin.LastStatus
    Public ReadOnly Property LastStatusDetails As String Implements Check_Plugin.LastStatusDetails
    Public ReadOnly Property LastCheckTime As DateTime Implements Check_Plugin.LastCheckTime
    Public ReadOnly Property Icon As Image Implements Check_Plugin.Icon

    ' Rows of field name and type for the disk check's table.
    Public ReadOnly Property FieldsList As String(,) Implements Check_Plugin.FieldsList
        Get
            Return {{"Drive", "String"}, {"FreeSpace", "Long"}, {"TotalSize", "Long"}}
        End Get
    End Property

    Public Sub About() Implements Check_Plugin.About
    End Sub

    Public Sub Configure() Implements Check_Plugin.Configure
    End Sub

    Public Function CheckNow() As Integer Implements Check_Plugin.CheckNow
        Return LastStatus
    End Function

    Public Sub StartCheck() Implements Check_Plugin.StartCheck
    End Sub

    Public Sub StopCheck() Implements Check_Plugin.StopCheck
    End Sub

    Public Function ImportParameters(FileName As String, Optional Simulate As Boolean = False) As Boolean Implements Check_Plugin.ImportParameters
        Return False
    End Function

    Public Function ExportParameters() As XmlElement Implements Check_Plugin.ExportParameters
        Return Nothing
    End Function
End Class
