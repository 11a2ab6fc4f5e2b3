' Defines what every check plugin must expose to the host: its name, last status and check time,
' icon and field list, About and Configure entry points, immediate or started/stopped checks, and
' XML parameter import/export.
Imports System.Xml
Imports System.Drawing

Public Interface Check_Plugin
    'Properties
    Property Name As String
    ReadOnly Property LastStatus As Integer
    ReadOnly Property LastStatusDetails As String
    ReadOnly Property LastCheckTime As DateTime
    ReadOnly Property Icon As Image
    ReadOnly Property FieldsList() As String(,)
    Property VerboseLogging As Boolean

    Sub About()

    Sub Configure()

    Function CheckNow() As Integer

    Sub StartCheck()

    Sub StopCheck()

    Function ImportParameters(ByVal FileName As String, Optional ByVal Simulate As Boolean = False) As Boolean

    Function ExportParameters() As XmlElement

End Interface
