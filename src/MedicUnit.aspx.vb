' Lists medical units in a RadGrid and lets the user insert and edit them inline. Rows come from
' MedicUnitProvider.GetMedicUnits each time the grid is bound. The insert and update handlers read
' the edit form's controls into a MedicUnit and save it through UpsertMedicUnit. ItemCommand
' clears the list cache on insert and update commands, and rebinds for commands that change the
' grid's mode. Every handler that can fail shows the exception message in lblMessage and reports
' it by email through ErrorHandler.
Imports System.Web.UI
Imports System
Imports Telerik.Web.UI
Imports System.Web.UI.WebControls
Imports Polst.Model
Imports Polst.BusinessLogic

''' <summary>
''' Code-behind for the medical unit list. The grid is bound in code rather than through a data
''' source event, so every handler that changes grid state calls BindGrid or BindAndResetGrid
''' itself.
''' </summary>
Public Class Apps_Lists_MedicUnit
    Inherits System.Web.UI.Page

    Protected WithEvents RadAjaxManager1 As Global.Telerik.Web.UI.RadAjaxManager
    Protected WithEvents lblMessage As Global.System.Web.UI.WebControls.Label
    Protected WithEvents RadGrid1 As Global.Telerik.Web.UI.RadGrid
    Protected WithEvents pnlForm As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents ods1 As Global.System.Web.UI.WebControls.ObjectDataSource
    Protected WithEvents odsCounty As Global.System.Web.UI.WebControls.ObjectDataSource
    Protected WithEvents odsState As Global.System.Web.UI.WebControls.ObjectDataSource

    ''' <summary>
    ''' Binds only on the first request. On postbacks, the handler that processes the event does the
    ''' binding.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            If Not IsPostBack Then

                BindGrid()
            End If

        Catch thread As System.Threading.ThreadAbortException
            'Ignore Response.End
        Catch ex As Exception
            ' Shows the raw exception message to the user and emails the exception through
            ' ErrorHandler. The same pattern repeats in the handlers below.
            lblMessage.Visible = True
            lblMessage.Text = "Error: " + ex.Message
            Dim err As ErrorHandler = New ErrorHandler
            err.SendErrorEmail(ex)
        End Try
    End Sub


    ''' <summary>
    ''' Fetches the whole unit list from MedicUnitProvider on each call and assigns it as
    ''' DataSource. DataBind then applies the grid's current page, sort and filter state to that
    ''' list.
    ''' </summary>
    Private Sub BindGrid()
        Try
            Dim MedicUnitProvider As MedicUnitProvider = New MedicUnitProvider
            RadGrid1.DataSource = MedicUnitProvider.GetMedicUnits
            RadGrid1.DataBind()
        Catch thread As System.Threading.ThreadAbortException
            'Ignore Response.End
        Catch ex As Exception
            lblMessage.Visible = True
            lblMessage.Text = "Error: " + ex.Message
            Dim err As ErrorHandler = New ErrorHandler
            err.SendErrorEmail(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Drops sorting and grouping and returns to the first page before binding. For example, a grid
    ''' on page 3 sorted by name comes back on page 1 in the provider's order.
    ''' </summary>
    Private Sub BindAndResetGrid()
        RadGrid1.MasterTableView.SortExpressions.Clear()
        RadGrid1.MasterTableView.GroupByExpressions.Clear()
        RadGrid1.MasterTableView.CurrentPageIndex = 0
        BindGrid()
    End Sub
    ''' <summary>
    ''' Called from client script: "Rebind" keeps the current page and sort, while
    ''' "RebindAndNavigate" resets them. Any other argument does nothing.
    ''' </summary>
    Protected Sub RadAjaxManager1_AjaxRequest(sender As Object, e As AjaxRequestEventArgs) Handles RadAjaxManager1.AjaxRequest
        If e.Argument = "Rebind" Then
            BindGrid()

        ElseIf e.Argument = "RebindAndNavigate" Then
            BindAndResetGrid()

        End If
    End Sub
    Protected Sub RadGrid1_ItemInserted(source As Object, e As GridInsertedEventArgs) Handles RadGrid1.ItemInserted

        BindAndResetGrid()

    End Sub
    ''' <summary>
    ''' Reloads the stored unit by the row's Id data key and overwrites only the fields shown on the
    ''' form. Other stored fields keep their values.
    ''' </summary>
    Protected Sub RadGrid1_UpdateCommand(ByVal source As Object, ByVal e As Telerik.Web.UI.GridCommandEventArgs) Handles RadGrid1.UpdateCommand
        Try

            If Not e.Canceled Then

                Dim editedItem As Telerik.Web.UI.GridEditFormItem = CType(e.Item, Telerik.Web.UI.GridEditFormItem)
                Dim MedicUnitProvider As MedicUnitProvider = New MedicUnitProvider
                ' The key is turned into a string and then into Int32. A missing or non-numeric
                ' key throws, and the catch below reports it.
                Dim MedicUnit As MedicUnit = MedicUnitProvider.GetMedicUnit(CType(CStr(editedItem.GetDataKeyValue("Id")), Int32))

                Dim ddlState As DropDownList = CType(e.Item.FindControl("ddlState"), DropDownList)
                ' Index 0 is the blank item that DropDownList_DataBound inserts, so choosing it
                ' clears the state.
                If (ddlState.SelectedIndex > 0) Then
                    MedicUnit.StateId = ddlState.SelectedValue
                Else
                    MedicUnit.StateId = Nothing
                End If


                Dim ddlCounty As DropDownList = CType(e.Item.FindControl("ddlCounty"), DropDownList)
                ' Same rule as the state list: index 0 stores Nothing. Any other selection must
                ' convert to Int32 or the update fails.
                If (ddlCounty.SelectedIndex > 0) Then
                    MedicUnit.CountyId = CType(ddlCounty.SelectedValue, Int32)
                Else
                    MedicUnit.CountyId = Nothing
                End If

                MedicUnit.Address = DirectCast(e.Item.FindControl("txtAddress"), TextBox).Text.Trim()
                MedicUnit.Phone = DirectCast(e.Item.FindControl("txtPhoneNumber"), RadMaskedTextBox).Text.Trim()
                MedicUnit.City = DirectCast(e.Item.FindControl("txtCity"), TextBox).Text.Trim()
                MedicUnit.Name = DirectCast(e.Item.FindControl("txtName"), TextBox).Text.Trim()
                Dim zip As String = DirectCast(e.Item.FindControl("txtZip"), TextBox).Text.Trim()
                ' An empty zip is stored as Nothing rather than as an empty string.
                If (zip.Length > 0) Then
                    MedicUnit.Zip = DirectCast(e.Item.FindControl("txtZip"), TextBox).Text.Trim()
                Else
                    MedicUnit.Zip = Nothing
                End If
                MedicUnit.Active = DirectCast(e.Item.FindControl("chkActive"), CheckBox).Checked

                MedicUnitProvider.UpsertMedicUnit(MedicUnit)
                ' Cancelling the event and clearing Edit closes the form in code. BindGrid then
                ' shows the saved values at the current page and sort.
                e.Canceled = True
                e.Item.Edit = False
                BindGrid()

            End If

        Catch thread As System.Threading.ThreadAbortException
            'Ignore Response.End
        Catch ex As Exception
            lblMessage.Visible = True
            lblMessage.Text = "Error: " + ex.Message
            Dim err As ErrorHandler = New ErrorHandler
            err.SendErrorEmail(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Builds a new MedicUnit from the insert form with the same control reads as the update
    ''' handler, then saves it through UpsertMedicUnit.
    ''' </summary>
    Protected Sub RadGrid1_InsertCommand(ByVal source As Object, ByVal e As Telerik.Web.UI.GridCommandEventArgs) Handles RadGrid1.InsertCommand
        Try

            Dim MedicUnit As MedicUnit = New MedicUnit

            Dim ddlState As DropDownList = CType(e.Item.FindControl("ddlState"), DropDownList)
            If (ddlState.SelectedIndex > 0) Then
                MedicUnit.StateId = ddlState.SelectedValue
            Else
                MedicUnit.StateId = Nothing
            End If


            Dim ddlCounty As DropDownList = CType(e.Item.FindControl("ddlCounty"), DropDownList)
            If (ddlCounty.SelectedIndex > 0) Then
                MedicUnit.CountyId = CType(ddlCounty.SelectedValue, Int32)
            Else
                MedicUnit.CountyId = Nothing
            End If

            MedicUnit.Address = DirectCast(e.Item.FindControl("txtAddress"), TextBox).Text.Trim()
            MedicUnit.Phone = DirectCast(e.Item.FindControl("txtPhoneNumber"), RadMaskedTextBox).Text.Trim()
            MedicUnit.City = DirectCast(e.Item.FindControl("txtCity"), TextBox).Text.Trim()
            MedicUnit.Name = DirectCast(e.Item.FindControl("txtName"), TextBox).Text.Trim()
            Dim zip As String = DirectCast(e.Item.FindControl("txtZip"), TextBox).Text.Trim()
            ' Zip is set only when it is non-empty. Otherwise it keeps whatever value a new
            ' MedicUnit starts with.
            If (zip.Length > 0) Then
                MedicUnit.Zip = DirectCast(e.Item.FindControl("txtZip"), TextBox).Text.Trim()
            End If
            MedicUnit.Active = DirectCast(e.Item.FindControl("chkActive"), CheckBox).Checked

            Dim MedicUnitProvider As MedicUnitProvider = New MedicUnitProvider
            MedicUnitProvider.UpsertMedicUnit(MedicUnit)
            ' Closes the insert form before BindAndResetGrid returns the grid to page 1 in the
            ' provider's order.
            RadGrid1.MasterTableView.IsItemInserted = False
            BindAndResetGrid()
        Catch thread As System.Threading.ThreadAbortException
            'Ignore Response.End
        Catch ex As Exception
            lblMessage.Visible = True
            lblMessage.Text = "Error: " + ex.Message
            Dim err As ErrorHandler = New ErrorHandler
            err.SendErrorEmail(ex)
        End Try
    End Sub

    ''' <summary>
    ''' The data source is assigned only in BindGrid, so each page change must rebind for the new
    ''' page index to take effect.
    ''' </summary>
    Protected Sub RadGrid1_PageIndexChanged(source As Object, e As Telerik.Web.UI.GridPageChangedEventArgs) Handles RadGrid1.PageIndexChanged
        BindGrid()
    End Sub
    ''' <summary>
    ''' Rebinds so the new sort expression is applied to freshly fetched rows.
    ''' </summary>
    Protected Sub RadGrid1_SortCommand(ByVal source As Object, ByVal e As GridSortCommandEventArgs) Handles RadGrid1.SortCommand
        BindGrid()
    End Sub

    ''' <summary>
    ''' Has no Handles clause, so it runs only for drop-downs that name it as their DataBound
    ''' handler. It puts a blank item at index 0, which the insert and update handlers read as no
    ''' selection.
    ''' </summary>
    Protected Sub DropDownList_DataBound(sender As Object, e As EventArgs)
        Try

            Dim ddl As DropDownList = CType(sender, DropDownList)
            ddl.Items.Insert(0, New ListItem("", ""))
        Catch thread As System.Threading.ThreadAbortException
            'Ignore Response.End
        Catch ex As Exception
            lblMessage.Visible = True
            lblMessage.Text = "Error: " + ex.Message
            Dim err As ErrorHandler = New ErrorHandler
            err.SendErrorEmail(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Makes the label visible and colors it red for errors and green otherwise.
    ''' </summary>
    Private Sub DisplayMessage(isError As Boolean, text As String)
        lblMessage.Visible = True
        If isError Then
            lblMessage.ForeColor = System.Drawing.Color.Red
        Else
            lblMessage.ForeColor = System.Drawing.Color.Green
        End If
        lblMessage.Text = text
    End Sub

    ''' <summary>
    ''' Init-insert, filter, edit and cancel each rebind so the grid has data for its new mode.
    ''' Insert and update only clear the list cache, because their own handlers save the record and
    ''' rebind.
    ''' </summary>
    Protected Sub RadGrid1_ItemCommand(ByVal source As Object, ByVal e As Telerik.Web.UI.GridCommandEventArgs) Handles RadGrid1.ItemCommand
        Try

            Dim CacheProvider As New CacheProvider
            Select Case (e.CommandName)
                Case RadGrid.InitInsertCommandName
                    BindGrid()

                Case RadGrid.InsertCommandName
                    CacheProvider.ClearPolstDBListCache()

                Case RadGrid.UpdateCommandName
                    CacheProvider.ClearPolstDBListCache()

                Case RadGrid.FilterCommandName
                    BindGrid()

                Case RadGrid.EditCommandName
                    BindGrid()

                Case RadGrid.CancelCommandName
                    BindGrid()

            End Select

        Catch thread As System.Threading.ThreadAbortException
            'Ignore Response.End
        Catch ex As Exception
            lblMessage.Visible = True
            lblMessage.Text = "Error: " + ex.Message
            Dim err As ErrorHandler = New ErrorHandler
            err.SendErrorEmail(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Maps Nothing or an empty value to Nothing and anything else to its text. For example, an
    ''' Item of 12 gives "12".
    ''' </summary>
    Protected Function GetDDLStateSelectedItem(ByVal Item As Object) As String
        If (Item Is Nothing) OrElse (Item.ToString = String.Empty) Then
            Return Nothing
        Else
            Return Item.ToString
        End If
    End Function
    ''' <summary>
    ''' Uses the same mapping as GetDDLStateSelectedItem, but inside the page's error handling. If
    ''' ToString throws, it returns Nothing.
    ''' </summary>
    Protected Function GetDDLCountySelectedItem(ByVal Item As Object) As String
        Dim returnVal As String = Nothing
        Try
            If (Not Item Is Nothing) AndAlso (Not Item.ToString = String.Empty) Then
                returnVal = Item.ToString
            End If

        Catch thread As System.Threading.ThreadAbortException
            'Ignore Response.End
        Catch ex As Exception
            lblMessage.Visible = True
            lblMessage.Text = "Error: " + ex.Message
            Dim err As ErrorHandler = New ErrorHandler
            err.SendErrorEmail(ex)
        End Try
        Return returnVal
    End Function
End Class
