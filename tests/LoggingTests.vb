Imports Xunit
Imports PluginMGMT

Public Class LoggingTests
    <Fact>
    Public Sub AppendsTimeMessageAndDashedLine()
        Dim log = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "log.txt")
        ' Deleting the log first means only these two calls' lines are counted.
        IO.File.Delete(log)
        Dim engine As New PluginEngine
        engine.TextFileLogging("first")
        engine.TextFileLogging("second")

        Dim lines = IO.File.ReadAllLines(log)
        Assert.Equal(6, lines.Length)
        Assert.True(Date.TryParse(lines(3), Nothing))
        Assert.Equal({"first", New String("-"c, 72), "second", New String("-"c, 72)}, {lines(1), lines(2), lines(4), lines(5)})
    End Sub
End Class
