''' <summary>
''' Keeps plugins in CollectionBase's inner list while typing them as Check_Plugin. Every member
''' forwards directly to InnerList, so items stay in insertion order and duplicates are allowed.
''' Because InnerList is used rather than List, CollectionBase's OnInsert/OnRemove hooks are never
''' triggered.
''' </summary>
Public Class IPlugin_Collection
    Inherits CollectionBase
#Region "Plugin_Collection Methods and Properties"
    '=================================================================== 
    Public Sub New()
        ' Create a new collection.
        MyBase.New()
    End Sub

    '=================================================================== 
    ' Property Set/Get for indexing plugins within the collection
    Default Public Property item(ByVal iIndex As Integer) As Check_Plugin
        Get
            ' Throws ArgumentOutOfRangeException for an index outside 0 to Count-1, and
            ' InvalidCastException if the stored item is not a Check_Plugin.
            item = CType(Me.InnerList(iIndex), Check_Plugin)
        End Get

        Set(ByVal Value As Check_Plugin)
            Me.InnerList(iIndex) = Value
        End Set

    End Property

    '=================================================================== 
    ' Add to collection
    Public Function add(ByVal iPluginObj As Check_Plugin) As Integer
        ' Returns the new item's zero-based index, which equals the count before the add.
        add = Me.InnerList.Add(iPluginObj)
    End Function

    Public Sub addRange(ByVal iPluginObj As Check_Plugin())
        Me.InnerList.AddRange(iPluginObj)
    End Sub

    Public Sub addRange(ByVal iPluginObjCollection As IPlugin_Collection)
        ' Works because CollectionBase implements ICollection; the other collection's plugins are
        ' appended in their existing order.
        Me.InnerList.AddRange(iPluginObjCollection)
    End Sub

    '=================================================================== 
    ' Is this plugin loaded into the collection.
    Public Function contains(ByVal iPluginObj As Check_Plugin) As Boolean
        contains = Me.InnerList.Contains(iPluginObj)
    End Function

    '=================================================================== 
    ' If this plugin loaded into the collection what is its index
    '
    Public Function indexOf(ByVal iPluginObj As Check_Plugin) As Integer
        ' Returns -1 when the plugin is absent; with duplicates, returns the first position.
        indexOf = Me.InnerList.IndexOf(iPluginObj)
    End Function

    '=================================================================== 
    ' Remove this plugin from collection
    Public Sub remove(ByVal iPluginObj As Check_Plugin)
        ' Removes only the first match and does nothing if the plugin is absent.
        Me.InnerList.Remove(iPluginObj)
    End Sub

    '=================================================================== 
    Public Function toArray() As Check_Plugin()
        ' ToArray(Type) builds a Check_Plugin() array in list order instead of an Object() array.
        toArray = CType(Me.InnerList.ToArray(GetType(Check_Plugin)), Check_Plugin())
    End Function

#End Region

End Class
