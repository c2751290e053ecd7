' Stand-in for the commercial Telerik.Web.UI library (not served by any registry here): the grid's
' rows, columns and event arguments.
Imports System.ComponentModel
Imports System.Web.UI
Imports System.Web.UI.WebControls

Public Class GridBoundColumn
    Public Property DataField As String
    Public Property HeaderText As String
End Class

''' <summary>The settings of the grid's table, and its page, sort and form state.</summary>
Public Class GridTableView
    <TypeConverter(GetType(StringArrayConverter))>
    Public Property DataKeyNames As String() = New String() {}
    <PersistenceMode(PersistenceMode.InnerProperty)>
    Public ReadOnly Property Columns As New List(Of GridBoundColumn)
    <PersistenceMode(PersistenceMode.InnerProperty), TemplateContainer(GetType(GridEditFormItem), BindingDirection.TwoWay)>
    Public Property FormTemplate As ITemplate
    Public ReadOnly Property SortExpressions As New List(Of String)
    Public ReadOnly Property GroupByExpressions As New List(Of String)
    Public Property CurrentPageIndex As Integer
    Public Property PageCount As Integer = 1
    Public Property IsItemInserted As Boolean
End Class

''' <summary>A row of the grid; the naming container and data item of what it holds.</summary>
Public Class GridItem
    Inherits TableRow
    Implements INamingContainer, IDataItemContainer

    Protected ReadOnly Owner As RadGrid

    Public ReadOnly Property ItemIndex As Integer
    Public Property DataItem As Object Implements IDataItemContainer.DataItem

    Friend Sub New(owner As RadGrid, index As Integer)
        Me.Owner = owner
        ItemIndex = index
    End Sub

    Public ReadOnly Property DataItemIndex As Integer Implements IDataItemContainer.DataItemIndex
        Get
            Return ItemIndex
        End Get
    End Property

    Public ReadOnly Property DisplayIndex As Integer Implements IDataItemContainer.DisplayIndex
        Get
            Return ItemIndex
        End Get
    End Property

    ''' <summary>Whether this row's edit form is open; False closes it.</summary>
    Public Property Edit As Boolean
        Get
            Return Owner.EditIndex = ItemIndex
        End Get
        Set(value As Boolean)
            Owner.EditIndex = If(value, ItemIndex, -1)
        End Set
    End Property

    Protected Overrides Function OnBubbleEvent(source As Object, args As EventArgs) As Boolean
        Dim command = TryCast(args, CommandEventArgs)
        If command Is Nothing Then Return False
        Owner.Command(command.CommandName, CStr(command.CommandArgument), Me)
        Return True
    End Function
End Class

Public Class GridEditableItem
    Inherits GridItem

    Friend ReadOnly Keys As Object()

    Friend Sub New(owner As RadGrid, index As Integer, keys As Object())
        MyBase.New(owner, index)
        Me.Keys = keys
    End Sub

    Public Function GetDataKeyValue(keyName As String) As Object
        Return Keys(Array.IndexOf(Owner.MasterTableView.DataKeyNames, keyName))
    End Function
End Class

''' <summary>The edit or insert form: the grid's FormTemplate instantiated in one row.</summary>
Public Class GridEditFormItem
    Inherits GridEditableItem

    Friend Sub New(owner As RadGrid, index As Integer, keys As Object())
        MyBase.New(owner, index, keys)
    End Sub
End Class

Public Class GridCommandEventArgs
    Inherits CommandEventArgs

    Public ReadOnly Property Item As GridItem
    Public Property Canceled As Boolean

    Public Sub New(item As GridItem, commandName As String, argument As Object)
        MyBase.New(commandName, argument)
        Me.Item = item
    End Sub
End Class

''' <summary>
''' Empty here; Telerik's GridInsertedEventArgs carries the affected row count and any exception of
''' the insert.
''' </summary>
Public Class GridInsertedEventArgs
    Inherits EventArgs
End Class

''' <summary>
''' Empty here; Telerik's version carries the new page index, while this stub has already set
''' CurrentPageIndex before raising the event.
''' </summary>
Public Class GridPageChangedEventArgs
    Inherits EventArgs
End Class

''' <summary>
''' Empty here, unlike Telerik's, which carries the sort expression and the old and new sort order.
''' </summary>
Public Class GridSortCommandEventArgs
    Inherits EventArgs
End Class
