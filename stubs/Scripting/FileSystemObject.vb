' Stand-in for the Windows script runtime's Scripting.FileSystemObject, which
' PluginEngine.TextFileLogging creates with CreateObject. Only OpenTextFile, whose text stream
' is a StreamWriter (WriteLine, Close): IOMode 8 appends, Create True makes an absent file.
Public Class FileSystemObject
    Public Function OpenTextFile(FileName As String, IOMode As Integer, Create As Boolean) As IO.StreamWriter
        If Not Create AndAlso Not IO.File.Exists(FileName) Then Throw New IO.FileNotFoundException(FileName)
        Return New IO.StreamWriter(FileName, IOMode = 8)
    End Function
End Class
