Imports Xunit
Imports HM_Plugin
Imports PluginMGMT

Public Class CollectionTests
    <Fact>
    Public Sub KeepsAndQueriesPlugins()
        ' Reusing a later checks that the collection keeps duplicates.
        Dim a As New CheckPlugin, b As New CheckPlugin, c As New CheckPlugin, absent As New CheckPlugin
        Dim list As New IPlugin_Collection
        ' add returns the index the new item lands at.
        Assert.Equal(0, list.add(a))
        Assert.Equal(1, list.add(b))
        ' addRange appends in the given order and keeps the second a.
        list.addRange({c, a})
        Assert.Equal(New Check_Plugin() {a, b, c, a}, list.toArray())
        Assert.Equal(4, list.Count)

        Assert.Same(b, list(1))
        list(1) = absent
        Assert.Same(absent, list(1))
        ' Putting b back restores the original order for the checks below.
        list(1) = b

        ' indexOf finds the first match, so it returns 0 and not 3.
        Assert.Equal(0, list.indexOf(a))
        Assert.Equal(-1, list.indexOf(absent))
        Assert.True(list.contains(c))
        Assert.False(list.contains(absent))

        ' remove drops only the first a; removing an absent item changes nothing and does not
        ' throw.
        list.remove(a)
        list.remove(absent)
        Assert.Equal(New Check_Plugin() {b, c, a}, list.toArray())

        Dim other As New IPlugin_Collection
        other.addRange(list)
        Assert.Equal(list.toArray(), other.toArray())

        ' After the removal, Count is 3, so index 3 is one past the end.
        Assert.Throws(Of ArgumentOutOfRangeException)(Function() list(3))
        Assert.Throws(Of ArgumentOutOfRangeException)(Sub() list(-1) = a)
    End Sub
End Class
