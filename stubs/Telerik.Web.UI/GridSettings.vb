' Stand-in for the Telerik RadGrid's settings classes, enums and event arguments. Settings
' that only steer client-side behaviour (resizing, selecting, animation) are kept and do nothing.

Namespace Telerik.Web.UI

    ''' <summary>
    ''' This stub has only two item types, unlike Telerik's enum, which also has header, footer,
    ''' alternating-item and other kinds. Every data row here is Item, with none marked
    ''' AlternatingItem.
    ''' </summary>
    Public Enum GridItemType
        Item
        NestedView
    End Enum

    Public Enum GridChildLoadMode
        ServerBind
        Client
    End Enum

    ''' <summary>
    ''' This stub has one pager mode, unlike Telerik's enum, which also offers other layouts such as
    ''' numeric-only or next/previous-only paging.
    ''' </summary>
    Public Enum GridPagerMode
        NextPrevAndNumeric
    End Enum

    Public Enum AnimationType
        None
        OutQuint
    End Enum

    Public Class AnimationSettings
        Public Property Type As AnimationType
        Public Property Duration As Integer
    End Class

    Public Class GridPagerStyle
        Public Property Mode As GridPagerMode
    End Class

    Public Class GridGroupingSettings
        Public Property CaseSensitive As Boolean = True
    End Class

    Public Class GridSelecting
        Public Property AllowRowSelect As Boolean
    End Class

    Public Class GridResizing
        Public Property AllowResizeToFit As Boolean
        Public Property AllowColumnResize As Boolean
        Public Property AllowRowResize As Boolean
        Public Property ResizeGridOnColumnResize As Boolean
        Public Property ClipCellContentOnResize As Boolean
        Public Property EnableRealTimeResize As Boolean
    End Class

    Public Class GridClientSettings
        Public Property AllowColumnsReorder As Boolean
        Public Property EnableRowHoverStyle As Boolean
        Public ReadOnly Property Selecting As New GridSelecting
        Public ReadOnly Property Resizing As New GridResizing
    End Class

    ''' <summary>
    ''' The header context menu of filter functions: one item per function, named by its Text.
    ''' </summary>
    Public Class GridFilterMenu
        Public Property Skin As String
        Public Property EnableTheming As Boolean
        Public ReadOnly Property CollapseAnimation As New AnimationSettings
        Public ReadOnly Property Items As New RadMenuItemCollection

        Public Sub New()
            For Each name As String In {"NoFilter", "Contains", "DoesNotContain", "StartsWith", "EndsWith", "EqualTo", "NotEqualTo",
                    "GreaterThan", "LessThan", "GreaterThanOrEqualTo", "LessThanOrEqualTo", "Between", "NotBetween",
                    "IsEmpty", "NotIsEmpty", "IsNull", "NotIsNull", "Custom"}
                Items.Add(New RadMenuItem With {.Text = name, .Value = name})
            Next
        End Sub
    End Class

    Public Class GridRelationFields
        Public Property MasterKeyField As String
        Public Property DetailKeyField As String
    End Class

    Public Class GridTableViewRelation
        Inherits List(Of GridRelationFields)
    End Class

    Public Class GridNestedViewSettings
        Public Property DataSourceID As String
        Public ReadOnly Property ParentTableRelation As New GridTableViewRelation
    End Class

    Public Class GridItemEventArgs
        Inherits EventArgs

        Public ReadOnly Property Item As GridItem

        Public Sub New(item As GridItem)
            Me.Item = item
        End Sub
    End Class

    Public Class GridNeedDataSourceEventArgs
        Inherits EventArgs
    End Class

End Namespace
