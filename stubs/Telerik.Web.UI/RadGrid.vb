' Stand-in for the commercial Telerik.Web.UI library (not served by any registry here): a grid
' that lists, pages, sorts, filters, adds and edits records, built on System.Web's own controls.
Imports System.Collections
Imports System.Collections.Specialized
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

<ParseChildren(True), PersistChildren(False)>
Public Class RadGrid
    Inherits WebControl
    Implements INamingContainer, IPostBackEventHandler

    Public Const InitInsertCommandName As String = "InitInsert"
    Public Const InsertCommandName As String = "PerformInsert"
    Public Const UpdateCommandName As String = "Update"
    Public Const EditCommandName As String = "Edit"
    Public Const CancelCommandName As String = "Cancel"
    Public Const FilterCommandName As String = "Filter"

    Public Event ItemCommand(source As Object, e As GridCommandEventArgs)
    Public Event EditCommand(source As Object, e As GridCommandEventArgs)
    Public Event InsertCommand(source As Object, e As GridCommandEventArgs)
    Public Event UpdateCommand(source As Object, e As GridCommandEventArgs)
    Public Event ItemInserted(source As Object, e As GridInsertedEventArgs)
    Public Event PageIndexChanged(source As Object, e As GridPageChangedEventArgs)
    Public Event SortCommand(source As Object, e As GridSortCommandEventArgs)

    <PersistenceMode(PersistenceMode.InnerProperty)>
    Public ReadOnly Property MasterTableView As New GridTableView
    Public Property DataSource As Object
    Public Property DataSourceID As String = ""
    Public Property PageSize As Integer = 10
    Public Property AllowPaging As Boolean
    Public Property AllowSorting As Boolean
    Public Property AllowFilteringByColumn As Boolean

    Friend EditIndex As Integer = -1
    ' The current page's rows as shown: data key values, then the columns' texts.
    Private _rows As ArrayList
    Private _filters As String()
    ' The data given in this request, unfiltered and unsorted.
    Private _data As IList
    Private _items As New List(Of GridEditableItem)

    Protected Overrides ReadOnly Property TagKey As HtmlTextWriterTag
        Get
            Return HtmlTextWriterTag.Div
        End Get
    End Property

    ''' <summary>Filters, sorts and pages the DataSource, then shows it.</summary>
    Public Overrides Sub DataBind()
        _data = New ArrayList()
        For Each record In CType(DataSource, IEnumerable)
            _data.Add(record)
        Next
        Dim shown As IEnumerable(Of Object) = _data.Cast(Of Object)()
        Dim columns = MasterTableView.Columns
        For i = 0 To columns.Count - 1
            Dim field = columns(i).DataField, filter = FilterValue(i)
            ' Each column's filter keeps the rows whose text contains the entry, ignoring case.
            ' Telerik's RadGrid instead applies the filter function chosen for each column.
            If filter <> "" Then shown = shown.Where(Function(r) Text(r, field).IndexOf(filter, StringComparison.OrdinalIgnoreCase) >= 0)
        Next
        If MasterTableView.SortExpressions.Count > 0 Then
            Dim sort = MasterTableView.SortExpressions(0).Split(" "c)
            Dim key As Func(Of Object, Object) = Function(r) DataBinder.Eval(r, sort(0))
            shown = If(sort.Length > 1, shown.OrderByDescending(key, Comparer(Of Object).Default), shown.OrderBy(key, Comparer(Of Object).Default))
        End If
        Dim list = shown.ToList()
        Dim size = If(AllowPaging, PageSize, Math.Max(list.Count, 1))
        MasterTableView.PageCount = Math.Max(1, (list.Count + size - 1) \ size)
        MasterTableView.CurrentPageIndex = Math.Min(Math.Max(MasterTableView.CurrentPageIndex, 0), MasterTableView.PageCount - 1)
        Dim page = list.Skip(MasterTableView.CurrentPageIndex * size).Take(size).ToList()
        _rows = New ArrayList()
        For Each record In page
            Dim row As New List(Of Object)
            For Each keyName In MasterTableView.DataKeyNames
                row.Add(DataBinder.Eval(record, keyName))
            Next
            row.AddRange(columns.Select(Function(c) Text(record, c.DataField)))
            _rows.Add(row.ToArray())
        Next
        ClearChildViewState()
        Build(page)
    End Sub

    ''' <summary>Selects the records from the data source named by DataSourceID and shows them.</summary>
    Public Sub Rebind()
        DataSourceView.Select(DataSourceSelectArguments.Empty, Sub(data) DataSource = data)
        DataBind()
    End Sub

    Private ReadOnly Property DataSourceView As DataSourceView
        Get
            Return CType(NamingContainer.FindControl(DataSourceID), IDataSource).GetView("")
        End Get
    End Property

    Private Shared Function Text(record As Object, field As String) As String
        Return Convert.ToString(DataBinder.Eval(record, field))
    End Function

    Private Function FilterValue(column As Integer) As String
        If _filters Is Nothing OrElse column >= _filters.Length Then Return ""
        Return _filters(column)
    End Function

    Protected Overrides Sub CreateChildControls()
        If _rows IsNot Nothing Then Build(Nothing)
    End Sub

    ''' <summary>Lays out the rows kept in _rows; page holds their data items where the grid was bound in this request.</summary>
    Private Sub Build(page As IList)
        Controls.Clear()
        _items.Clear()
        Dim table As New Table With {.CellPadding = 3}
        Controls.Add(table)
        Dim columns = MasterTableView.Columns
        Dim header As New TableRow
        For Each column In columns
            Dim title = HttpUtility.HtmlEncode(column.HeaderText)
            header.Cells.Add(New TableHeaderCell With {.Text = If(AllowSorting, Link("Sort$" & column.DataField, title), title)})
        Next
        header.Cells.Add(New TableHeaderCell)
        table.Rows.Add(header)
        If AllowFilteringByColumn Then
            Dim filterRow As New TableRow
            For i = 0 To columns.Count - 1
                filterRow.Cells.Add(New TableCell With {.Text = String.Format("<input type=""text"" name=""{0}$filter{1}"" value=""{2}"" />", UniqueID, i, HttpUtility.HtmlAttributeEncode(FilterValue(i)))})
            Next
            filterRow.Cells.Add(New TableCell With {.Text = Link(FilterCommandName, "Filter")})
            table.Rows.Add(filterRow)
        End If
        Dim addRow As New TableRow
        ' Shown always here. Telerik's RadGrid shows an add-record link only when a command item
        ' is displayed, which by default it is not.
        addRow.Cells.Add(New TableCell With {.ColumnSpan = columns.Count + 1, .Text = Link(InitInsertCommandName, "Add new record")})
        table.Rows.Add(addRow)
        If MasterTableView.IsItemInserted Then AddForm(table, -1, Nothing, page)
        Dim keyCount = MasterTableView.DataKeyNames.Length
        For i = 0 To _rows.Count - 1
            Dim values = CType(_rows(i), Object())
            Dim item As New GridEditableItem(Me, i, values.Take(keyCount).ToArray()) With {.ID = "row" & i}
            For Each value In values.Skip(keyCount)
                item.Cells.Add(New TableCell With {.Text = HttpUtility.HtmlEncode(value)})
            Next
            item.Cells.Add(New TableCell With {.Text = Link(EditCommandName & "$" & i, "Edit")})
            table.Rows.Add(item)
            _items.Add(item)
            If i = EditIndex Then AddForm(table, i, item.Keys, page)
        Next
        If AllowPaging AndAlso MasterTableView.PageCount > 1 Then
            Dim links As New List(Of String)
            For p = 0 To MasterTableView.PageCount - 1
                links.Add(If(p = MasterTableView.CurrentPageIndex, CStr(p + 1), Link("Page$" & p, CStr(p + 1))))
            Next
            Dim pager As New TableRow
            pager.Cells.Add(New TableCell With {.ColumnSpan = columns.Count + 1, .Text = String.Join(" ", links)})
            table.Rows.Add(pager)
        End If
        ChildControlsCreated = True
    End Sub

    ''' <summary>Adds the form for the row at index (-1: a new record), bound to its record where page holds the records of this request, else keeping the entries posted.</summary>
    Private Sub AddForm(table As Table, index As Integer, keys As Object(), page As IList)
        Dim form As New GridEditFormItem(Me, index, keys) With {.ID = If(index < 0, "insertForm", "editForm")}
        If page IsNot Nothing AndAlso index >= 0 Then form.DataItem = page(index)
        Dim cell As New TableCell With {.ColumnSpan = MasterTableView.Columns.Count + 1}
        form.Cells.Add(cell)
        MasterTableView.FormTemplate.InstantiateIn(cell)
        HideButton(cell, If(index < 0, UpdateCommandName, InsertCommandName))
        table.Rows.Add(form)
        If page IsNot Nothing Then form.DataBind()
    End Sub

    Private Shared Sub HideButton(parent As Control, commandName As String)
        For Each child As Control In parent.Controls
            Dim button = TryCast(child, IButtonControl)
            If button IsNot Nothing AndAlso button.CommandName = commandName Then child.Visible = False
            HideButton(child, commandName)
        Next
    End Sub

    Private Function Link(argument As String, text As String) As String
        Return String.Format("<a href=""javascript:__doPostBack('{0}','{1}')"">{2}</a>", UniqueID, argument, text)
    End Function

    Public Sub RaisePostBackEvent(eventArgument As String) Implements IPostBackEventHandler.RaisePostBackEvent
        EnsureChildControls()
        Dim parts = eventArgument.Split("$"c)
        Dim argument = If(parts.Length > 1, parts(1), "")
        Command(parts(0), argument, If(parts(0) = EditCommandName, _items(CInt(argument)), Nothing))
    End Sub

    ''' <summary>Runs a command: ItemCommand first, then the command's own event, then, unless a handler canceled it, the grid's own part.</summary>
    Friend Sub Command(name As String, argument As String, item As GridItem)
        Dim view = MasterTableView
        Select Case name
            Case "Page"
                view.CurrentPageIndex = CInt(argument)
            Case "Sort"
                ' Sorting only toggles between ascending and descending: a second click on Name
                ' stores Name DESC, and a third stores Name again. Telerik's RadGrid, with its
                ' default natural sort, clears the sort on the third click.
                Dim descending = view.SortExpressions.Contains(argument)
                view.SortExpressions.Clear()
                view.SortExpressions.Add(If(descending, argument & " DESC", argument))
            Case FilterCommandName
                _filters = view.Columns.Select(Function(c, i) If(Page.Request.Form(UniqueID & "$filter" & i), "").Trim()).ToArray()
        End Select
        Dim e As New GridCommandEventArgs(item, name, argument)
        RaiseEvent ItemCommand(Me, e)
        Select Case name
            Case EditCommandName
                RaiseEvent EditCommand(Me, e)
            Case InsertCommandName
                RaiseEvent InsertCommand(Me, e)
            Case UpdateCommandName
                RaiseEvent UpdateCommand(Me, e)
            Case "Page"
                RaiseEvent PageIndexChanged(Me, New GridPageChangedEventArgs)
            Case "Sort"
                RaiseEvent SortCommand(Me, New GridSortCommandEventArgs)
        End Select
        ' Canceled: the form stays as the handler left it, with the entries posted.
        If e.Canceled Then Return
        Select Case name
            Case EditCommandName
                EditIndex = item.ItemIndex
                view.IsItemInserted = False
            Case InitInsertCommandName
                view.IsItemInserted = True
                EditIndex = -1
            Case CancelCommandName
                view.IsItemInserted = False
                EditIndex = -1
            Case InsertCommandName
                ' Inserts and updates go to the data source whenever DataSourceID is set.
                ' Telerik's RadGrid does so only when AllowAutomaticInserts or
                ' AllowAutomaticUpdates is on, and both are off by default.
                If DataSourceID <> "" Then
                    DataSourceView.Insert(FormValues(item), AddressOf Done)
                    RaiseEvent ItemInserted(Me, New GridInsertedEventArgs)
                End If
                view.IsItemInserted = False
            Case UpdateCommandName
                If DataSourceID <> "" Then
                    Dim keys As New OrderedDictionary
                    For Each keyName In view.DataKeyNames
                        keys(keyName) = CType(item, GridEditableItem).GetDataKeyValue(keyName)
                    Next
                    DataSourceView.Update(keys, FormValues(item), Nothing, AddressOf Done)
                End If
                EditIndex = -1
        End Select
        Refresh()
    End Sub

    Private Function FormValues(item As GridItem) As IOrderedDictionary
        Return CType(MasterTableView.FormTemplate, IBindableTemplate).ExtractValues(item)
    End Function

    Private Shared Function Done(affectedRecords As Integer, ex As Exception) As Boolean
        Return ex Is Nothing
    End Function

    ''' <summary>Shows the rows again: from the data source, from the data given in this request, or as kept in view state.</summary>
    Private Sub Refresh()
        If DataSourceID <> "" Then
            Rebind()
        ElseIf _data IsNot Nothing Then
            DataSource = _data
            DataBind()
        Else
            ClearChildViewState()
            Build(Nothing)
        End If
    End Sub

    Protected Overrides Sub OnPreRender(e As EventArgs)
        If DataSourceID <> "" AndAlso _rows Is Nothing Then Rebind()
        MyBase.OnPreRender(e)
        Page.ClientScript.GetPostBackEventReference(Me, "")
    End Sub

    Protected Overrides Function SaveViewState() As Object
        Dim view = MasterTableView
        Return New Object() {MyBase.SaveViewState(), _rows, _filters, EditIndex, view.IsItemInserted, view.CurrentPageIndex, view.PageCount, view.SortExpressions.ToArray()}
    End Function

    Protected Overrides Sub LoadViewState(savedState As Object)
        Dim state = CType(savedState, Object())
        Dim view = MasterTableView
        MyBase.LoadViewState(state(0))
        _rows = CType(state(1), ArrayList)
        _filters = CType(state(2), String())
        EditIndex = CInt(state(3))
        view.IsItemInserted = CBool(state(4))
        view.CurrentPageIndex = CInt(state(5))
        view.PageCount = CInt(state(6))
        view.SortExpressions.AddRange(CType(state(7), String()))
    End Sub
End Class
