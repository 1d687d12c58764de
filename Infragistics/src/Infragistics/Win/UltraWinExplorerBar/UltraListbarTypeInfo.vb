' Reads properties of list bar, group and item objects through reflection, finding their types by
' full name, and is compiled only when INFRAGISTICS_NO_ULTRALISTBAR is not defined. Each shared
' Get* function goes through one lazily created instance whose properties first resolve a Type by
' scanning the loaded assemblies and then a PropertyInfo on it, caching both in fields on first
' use. The value read is cast to the .NET type the caller expects. The list bar assembly has to be
' loaded before any Get* call, because a type that is not found stays Nothing and GetProperty is
' then called on Nothing.
#If Not INFRAGISTICS_NO_ULTRALISTBAR Then


Imports Infragistics
Imports System.Reflection
Imports System.Windows.Forms

Namespace Infragistics.Win.UltraWinExplorerBar
    Friend Class UltraListbarTypeInfo

        ''' <summary>
        ''' Private, so the instance created by TypeInfo is the only one.
        ''' </summary>
        Private Sub New()
        End Sub

        ''' <summary>
        ''' Created on first access; every Get* function reaches the cached types and properties
        ''' through this one instance.
        ''' </summary>
        Private Shared ReadOnly Property TypeInfo() As UltraListbarTypeInfo
            Get
                If _typeInfo Is Nothing Then
                    _typeInfo = New UltraListbarTypeInfo
                End If
                Return _typeInfo
            End Get
        End Property

        ''' <summary>
        ''' Resolved by full name on first use. While no loaded assembly exports the type, the field
        ''' stays Nothing and the assembly scan repeats on every access.
        ''' </summary>
        Private ReadOnly Property ListbarType() As System.Type
            Get
                If _listbarType Is Nothing Then
                    _listbarType = [GetType]("Infragistics.Win.UltraWinListBar.UltraListBar")
                End If
                Return _listbarType
            End Get
        End Property

        ''' <summary>
        ''' Same lookup as ListbarType, for the group type that the Group* properties and Items are
        ''' read from.
        ''' </summary>
        Private ReadOnly Property GroupType() As System.Type
            Get
                If _groupType Is Nothing Then
                    _groupType = [GetType]("Infragistics.Win.UltraWinListBar.Group")
                End If
                Return _groupType
            End Get
        End Property

        ''' <summary>
        ''' Same lookup, for the item type behind every Item* property.
        ''' </summary>
        Private ReadOnly Property ItemType() As System.Type
            Get
                If _itemType Is Nothing Then
                    _itemType = [GetType]("Infragistics.Win.UltraWinListBar.Item")
                End If
                Return _itemType
            End Get
        End Property

        ''' <summary>
        ''' Every PropertyInfo getter follows this pattern: resolve the owning type, then look the
        ''' property up by name with Type.GetProperty, which sees public properties only and throws
        ''' AmbiguousMatchException when the name matches more than one. An absent name gives
        ''' Nothing, which is cached as not yet resolved and makes the matching Get* function throw
        ''' NullReferenceException.
        ''' </summary>
        Private ReadOnly Property GroupIndexProperty() As PropertyInfo
            Get
                If _groupIndexProperty Is Nothing Then
                    _groupIndexProperty = GroupType.GetProperty("Index")
                End If
                Return _groupIndexProperty
            End Get
        End Property

        Private ReadOnly Property GroupKeyProperty() As PropertyInfo
            Get
                If _groupKeyProperty Is Nothing Then
                    _groupKeyProperty = GroupType.GetProperty("Key")
                End If
                Return _groupKeyProperty
            End Get
        End Property

        ''' <summary>
        ''' Groups is read from the control type, while Items below is read from the group type.
        ''' </summary>
        Private ReadOnly Property GroupsProperty() As PropertyInfo
            Get
                If _groupsProperty Is Nothing Then
                    _groupsProperty = ListbarType.GetProperty("Groups")
                End If
                Return _groupsProperty
            End Get
        End Property

        ''' <summary>
        ''' Style is a group property here; GetGroupStyle returns it as an Integer.
        ''' </summary>
        Private ReadOnly Property GroupStyleProperty() As PropertyInfo
            Get
                If _groupStyleProperty Is Nothing Then
                    _groupStyleProperty = GroupType.GetProperty("Style")
                End If
                Return _groupStyleProperty
            End Get
        End Property

        Private ReadOnly Property GroupTextProperty() As PropertyInfo
            Get
                If _groupTextProperty Is Nothing Then
                    _groupTextProperty = GroupType.GetProperty("Text")
                End If
                Return _groupTextProperty
            End Get
        End Property

        Private ReadOnly Property ItemAppearanceProperty() As PropertyInfo
            Get
                If _itemAppearanceProperty Is Nothing Then
                    _itemAppearanceProperty = ItemType.GetProperty("Appearance")
                End If
                Return _itemAppearanceProperty
            End Get
        End Property

        Private ReadOnly Property ItemIndexProperty() As PropertyInfo
            Get
                If _itemIndexProperty Is Nothing Then
                    _itemIndexProperty = ItemType.GetProperty("Index")
                End If
                Return _itemIndexProperty
            End Get
        End Property

        Private ReadOnly Property ItemLargeImageIndexProperty() As PropertyInfo
            Get
                If _itemLargeImageIndexProperty Is Nothing Then
                    _itemLargeImageIndexProperty = ItemType.GetProperty("LargeImageIndex")
                End If
                Return _itemLargeImageIndexProperty
            End Get
        End Property

        Private ReadOnly Property ItemSmallImageIndexProperty() As PropertyInfo
            Get
                If _itemSmallImageIndexProperty Is Nothing Then
                    _itemSmallImageIndexProperty = ItemType.GetProperty("SmallImageIndex")
                End If
                Return _itemSmallImageIndexProperty
            End Get
        End Property

        Private ReadOnly Property ItemsProperty() As PropertyInfo
            Get
                If _itemsProperty Is Nothing Then
                    _itemsProperty = GroupType.GetProperty("Items")
                End If
                Return _itemsProperty
            End Get
        End Property

        Private ReadOnly Property ItemTextProperty() As PropertyInfo
            Get
                If _itemTextProperty Is Nothing Then
                    _itemTextProperty = ItemType.GetProperty("Text")
                End If
                Return _itemTextProperty
            End Get
        End Property

        Private ReadOnly Property ItemKeyProperty() As PropertyInfo
            Get
                If _itemKeyProperty Is Nothing Then
                    _itemKeyProperty = ItemType.GetProperty("Key")
                End If
                Return _itemKeyProperty
            End Get
        End Property

        Private ReadOnly Property ListbarLargeImageListProperty() As PropertyInfo
            Get
                If _listbarLargeImageListProperty Is Nothing Then
                    _listbarLargeImageListProperty = ListbarType.GetProperty("LargeImageList")
                End If
                Return _listbarLargeImageListProperty
            End Get
        End Property

        Private ReadOnly Property ListbarNameProperty() As PropertyInfo
            Get
                If _listbarNameProperty Is Nothing Then
                    _listbarNameProperty = ListbarType.GetProperty("Name")
                End If
                Return _listbarNameProperty
            End Get
        End Property

        Private ReadOnly Property ListbarSmallImageListProperty() As PropertyInfo
            Get
                If _listbarSmallImageListProperty Is Nothing Then
                    _listbarSmallImageListProperty = ListbarType.GetProperty("SmallImageList")
                End If
                Return _listbarSmallImageListProperty
            End Get
        End Property

        ''' <summary>
        ''' Orientation is read from the control type, not from a group.
        ''' </summary>
        Private ReadOnly Property OrientationProperty() As PropertyInfo
            Get
                If _orientationProperty Is Nothing Then
                    _orientationProperty = ListbarType.GetProperty("Orientation")
                End If
                Return _orientationProperty
            End Get
        End Property

        ''' <summary>
        ''' Each Get* function reads one property of the passed object with no index arguments. The
        ''' object must be an instance of the reflected type; a Nothing or wrong-typed object makes
        ''' PropertyInfo.GetValue throw TargetException.
        ''' </summary>
        Friend Shared Function GetGroupIndex(ByVal group As Object) As Integer
            Return DirectCast(TypeInfo.GroupIndexProperty.GetValue(group, Nothing), Integer)
        End Function

        Friend Shared Function GetGroupKey(ByVal group As Object) As String
            Return DirectCast(TypeInfo.GroupKeyProperty.GetValue(group, Nothing), String)
        End Function

        ''' <summary>
        ''' The value is cast to ICollection, so callers can count and enumerate the groups without
        ''' knowing the collection's own type.
        ''' </summary>
        Friend Shared Function GetGroups(ByVal listbar As Object) As ICollection
            Return DirectCast(TypeInfo.GroupsProperty.GetValue(listbar, Nothing), ICollection)
        End Function

        Friend Shared Function GetGroupText(ByVal group As Object) As String
            Return DirectCast(TypeInfo.GroupTextProperty.GetValue(group, Nothing), String)
        End Function

        ''' <summary>
        ''' DirectCast unboxes, so the boxed value must be an Integer or an enum whose underlying
        ''' type is Integer; any other type throws InvalidCastException.
        ''' </summary>
        Friend Shared Function GetGroupStyle(ByVal group As Object) As Integer
            Return DirectCast(TypeInfo.GroupStyleProperty.GetValue(group, Nothing), Integer)
        End Function

        ''' <summary>
        ''' DirectCast needs the returned object to derive from AppearanceBase; a Nothing appearance
        ''' passes through as Nothing.
        ''' </summary>
        Friend Shared Function GetItemAppearance(ByVal item As Object) As AppearanceBase
            Return DirectCast(TypeInfo.ItemAppearanceProperty.GetValue(item, Nothing), AppearanceBase)
        End Function

        Friend Shared Function GetItemIndex(ByVal item As Object) As Integer
            Return DirectCast(TypeInfo.ItemIndexProperty.GetValue(item, Nothing), Integer)
        End Function

        ''' <summary>
        ''' Same unboxing rule as GetGroupStyle: the property's value has to be an Integer.
        ''' </summary>
        Friend Shared Function GetItemLargeImageIndex(ByVal item As Object) As Integer
            Return DirectCast(TypeInfo.ItemLargeImageIndexProperty.GetValue(item, Nothing), Integer)
        End Function

        Friend Shared Function GetItemKey(ByVal item As Object) As String
            Return DirectCast(TypeInfo.ItemKeyProperty.GetValue(item, Nothing), String)
        End Function

        Friend Shared Function GetItems(ByVal group As Object) As ICollection
            Return DirectCast(TypeInfo.ItemsProperty.GetValue(group, Nothing), ICollection)
        End Function

        Friend Shared Function GetItemSmallImageIndex(ByVal item As Object) As Integer
            Return DirectCast(TypeInfo.ItemSmallImageIndexProperty.GetValue(item, Nothing), Integer)
        End Function

        Friend Shared Function GetItemText(ByVal item As Object) As String
            Return DirectCast(TypeInfo.ItemTextProperty.GetValue(item, Nothing), String)
        End Function

        ''' <summary>
        ''' The image list comes back as a Windows Forms ImageList, or Nothing when the control has
        ''' none assigned.
        ''' </summary>
        Friend Shared Function GetListbarLargeImageList(ByVal listbar As Object) As ImageList
            Return DirectCast(TypeInfo.ListbarLargeImageListProperty.GetValue(listbar, Nothing), ImageList)
        End Function

        Friend Shared Function GetListbarName(ByVal listbar As Object) As String
            Return DirectCast(TypeInfo.ListbarNameProperty.GetValue(listbar, Nothing), String)
        End Function

        Friend Shared Function GetListbarSmallImageList(ByVal listbar As Object) As ImageList
            Return DirectCast(TypeInfo.ListbarSmallImageListProperty.GetValue(listbar, Nothing), ImageList)
        End Function

        ''' <summary>
        ''' Same unboxing rule as GetGroupStyle, so the orientation value has to be an Integer or an
        ''' Integer-based enum.
        ''' </summary>
        Friend Shared Function GetOrientation(ByVal listbar As Object) As Integer
            Return DirectCast(TypeInfo.OrientationProperty.GetValue(listbar, Nothing), Integer)
        End Function

        ''' <summary>
        ''' Scans every assembly loaded in the current AppDomain in the order GetAssemblies lists
        ''' them and returns the first exported type whose full name matches exactly, so only public
        ''' types are found. Dynamic assemblies throw NotSupportedException from GetExportedTypes;
        ''' that exception is caught so the scan moves on, while any other exception propagates.
        ''' Nothing means no loaded assembly exports the name. Overloads keeps Object.GetType()
        ''' available beside this String version.
        ''' </summary>
        Private Overloads Function [GetType](ByVal typename As String) As System.Type
            Dim assemblies() As System.Reflection.Assembly = System.AppDomain.CurrentDomain.GetAssemblies
            Dim assm As System.Reflection.Assembly
            Dim types() As System.Type
            Dim tp As System.Type
            For Each assm In assemblies
                Try
                    types = assm.GetExportedTypes
                    For Each tp In types
                        If tp.FullName = typename Then
                            Return tp
                        End If
                    Next
                Catch ex As System.NotSupportedException
                End Try
            Next
            Return Nothing
        End Function


        ''' <summary>
        ''' Single shared instance made by TypeInfo; Nothing until the first Get* call.
        ''' </summary>
        Private Shared _typeInfo As UltraListbarTypeInfo = Nothing

        ''' <summary>
        ''' Types found by GetType; Nothing means not found yet, so the next access scans again.
        ''' </summary>
        Private _listbarType As System.Type = Nothing
        Private _groupType As System.Type = Nothing
        Private _itemType As System.Type = Nothing

        ''' <summary>
        ''' PropertyInfo caches filled by the matching getters; Nothing means the property has not
        ''' been looked up or was not found.
        ''' </summary>
        Private _listbarNameProperty As PropertyInfo = Nothing
        Private _listbarLargeImageListProperty As PropertyInfo = Nothing
        Private _listbarSmallImageListProperty As PropertyInfo = Nothing
        Private _groupsProperty As PropertyInfo = Nothing
        Private _itemsProperty As PropertyInfo = Nothing
        Private _groupIndexProperty As PropertyInfo = Nothing
        Private _groupKeyProperty As PropertyInfo = Nothing
        Private _groupTextProperty As PropertyInfo = Nothing
        Private _groupStyleProperty As PropertyInfo = Nothing
        Private _itemAppearanceProperty As PropertyInfo = Nothing
        Private _itemIndexProperty As PropertyInfo = Nothing
        Private _itemKeyProperty As PropertyInfo = Nothing
        Private _itemLargeImageIndexProperty As PropertyInfo = Nothing
        Private _itemSmallImageIndexProperty As PropertyInfo = Nothing
        Private _itemTextProperty As PropertyInfo = Nothing
        Private _orientationProperty As PropertyInfo = Nothing
    End Class
End Namespace


#End If
