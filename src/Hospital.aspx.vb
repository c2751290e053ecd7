' Shows hospitals in a Telerik RadGrid and lets users insert and edit them in place. Data comes
' from HospitalProvider.GetHospitals and is rebound by hand on first load, paging, sorting,
' filtering, edit, cancel and AJAX requests, because the grid is fed through its DataSource
' property. Insert and update read the edit form's controls into a Hospital object and save it
' with UpsertHospital, while ItemCommand clears the list cache for those same commands. Most
' handlers catch errors, show them in lblMessage and email them through ErrorHandler, but let a
' ThreadAbortException pass silently.
Imports System.Web.UI.WebControls
Imports Polst.Model
Imports Polst.BusinessLogic
Imports Telerik.Web.UI

Partial Public Class Apps_Lists_Hospital
    Inherits System.Web.UI.Page


#Region "PageLoad"
    ''' <summary>
    ''' The grid is bound only on the first request; postbacks depend on the event handlers below to
    ''' rebind.
    ''' </summary>
    Protected Sub Page_Load(sender As Object, e As System.EventArgs) Handles Me.Load
        Try
            If Not IsPostBack Then
                BindGrid()
            End If
        Catch oExcept As Threading.ThreadAbortException
            ' Take no action, thrown from session.redirect
        Catch ex As Exception
            ' The message is shown on the page and the same exception is also reported by email.
            lblMessage.Visible = True
            lblMessage.Text = "Error: " & ex.Message
            Dim Err As ErrorHandler = New ErrorHandler
            Err.SendErrorEmail(ex)
        End Try
    End Sub
#End Region


    ' Rebind Grid
    Private Sub BindGrid()
        Try
            ' A new provider fetches the whole hospital list on each call, and the grid then
            ' applies its own paging, sorting and filtering to that data.
            Dim oHD As HospitalProvider = New HospitalProvider
            RadGrid1.DataSource = oHD.GetHospitals()
            RadGrid1.DataBind()

        Catch oExcept As Threading.ThreadAbortException
            ' Take no action, thrown from session.redirect
        Catch ex As Exception
            lblMessage.Visible = True
            lblMessage.Text = "Error: " & ex.Message
            Dim Err As ErrorHandler = New ErrorHandler
            Err.SendErrorEmail(ex)
        End Try
    End Sub


    ''' <summary>
    ''' The order matters: sort, group and page settings must be reset before BindGrid so that the
    ''' bind uses the unsorted first page.
    ''' </summary>
    Private Sub BindAndResetGrid()
        'Clear and reset sorting
        RadGrid1.MasterTableView.SortExpressions.Clear()
        RadGrid1.MasterTableView.GroupByExpressions.Clear()
        'Reset to first page to show newly inserted record at top of grid.
        'Need to do this so gridItemInserted event has an easy time finding item.
        RadGrid1.MasterTableView.CurrentPageIndex = 0
        'Rebind

        BindGrid()
    End Sub


#Region "RadAjaxManager1_AjaxRequest"
    ''' <summary>
    ''' The argument is sent from client script through the AJAX manager, and any value other than
    ''' these two is ignored.
    ''' </summary>
    Protected Sub RadAjaxManager1_AjaxRequest(ByVal sender As Object, ByVal e As Telerik.Web.UI.AjaxRequestEventArgs) Handles RadAjaxManager1.AjaxRequest
        'If the argument is Rebind then the back-end has instructed the page
        'to rebind the grid to reflect the changes to the back-end data store
        If e.Argument = "Rebind" Then
            BindGrid()

            'A dataitem has just been inserted so we must
            ' 1) clear all sorting in grid to guarantee newly inserted item
            '    will be easy to find
            ' 2) Navigate to first page in grid to show item inserted.
        ElseIf e.Argument = "RebindAndNavigate" Then
            BindAndResetGrid()

        End If
    End Sub
#End Region

#Region "RadGrid1_ItemInserted"
    ''' <summary>
    ''' When the grid reports an inserted item, sorting, grouping and paging are reset again so the
    ''' grid shows its first page.
    ''' </summary>
    Protected Sub RadGrid1_ItemInserted(source As Object, e As Telerik.Web.UI.GridInsertedEventArgs) Handles RadGrid1.ItemInserted
        BindAndResetGrid()
    End Sub
#End Region

#Region "RadGrid1_UpdateCommand"
    Protected Sub RadGrid1_UpdateCommand(source As Object, e As Telerik.Web.UI.GridCommandEventArgs) Handles RadGrid1.UpdateCommand
        Try
            ' Nothing is saved if an earlier handler has already cancelled this command.
            If Not e.Canceled Then
                Dim editForm As GridEditFormItem = CType(e.Item, GridEditFormItem)
                Dim oHD As HospitalProvider = New HospitalProvider
                ' The stored hospital is reloaded by its Id data key, so fields that are not on
                ' the form keep their saved values; the key is turned into a string and then into
                ' an Integer.
                Dim item As Hospital = oHD.GetHospital(CType(editForm.GetDataKeyValue("Id").ToString(), Integer))

                ' Update object, any changes.
                Dim ddlState As DropDownList = DirectCast(e.Item.FindControl("ddlState"), DropDownList)
                ' Index 0 is the blank entry added by DropDownList_DataBound, so choosing it
                ' clears the state rather than keeping the old one.
                If ddlState.SelectedIndex > 0 Then
                    item.StateId = ddlState.SelectedValue
                Else
                    item.StateId = Nothing
                End If
                Dim ddlCounty As DropDownList = DirectCast(e.Item.FindControl("ddlCounty"), DropDownList)
                If ddlCounty.SelectedIndex > 0 Then
                    ' CType throws if the selected value is not numeric, and the handler's Catch
                    ' then reports the error.
                    item.CountyId = CType(ddlCounty.SelectedValue, Integer)
                Else
                    item.CountyId = Nothing
                End If
               
                item.Address = DirectCast(e.Item.FindControl("txtAddress"), TextBox).Text.Trim()

                item.Phone = DirectCast(e.Item.FindControl("txtPhoneNumber"), RadMaskedTextBox).Text.Trim()
                item.Fax = DirectCast(e.Item.FindControl("txtFaxNumber"), RadMaskedTextBox).Text.Trim()
                item.City = DirectCast(e.Item.FindControl("txtCity"), TextBox).Text.Trim()
                item.Name = DirectCast(e.Item.FindControl("txtName"), TextBox).Text.Trim()
                Dim sZip As String = DirectCast(e.Item.FindControl("txtZip"), TextBox).Text.Trim()
                ' An empty zip is stored as Nothing rather than an empty string; for example, "  "
                ' trims to "" and becomes Nothing.
                If (sZip.Length > 0) Then
                    item.Zip = DirectCast(e.Item.FindControl("txtZip"), TextBox).Text.Trim()
                Else
                    item.Zip = Nothing
                End If
                item.Active = DirectCast(e.Item.FindControl("chkActive"), CheckBox).Checked
                oHD.UpsertHospital(item)

                ' Cancelling the event after the save stops the grid's own update handling, and
                ' clearing Edit closes the form so the rebind shows the row as saved.
                e.Canceled = True
                e.Item.Edit = False
                BindGrid()

            End If
        Catch oExcept As Threading.ThreadAbortException
            ' Take no action, thrown from session.redirect
        Catch ex As Exception
            lblMessage.Visible = True
            lblMessage.Text = "Error: " & ex.Message
            Dim Err As ErrorHandler = New ErrorHandler
            Err.SendErrorEmail(ex)
        End Try
    End Sub
#End Region

#Region "RadGrid1_InsertCommand"
    Protected Sub RadGrid1_InsertCommand(source As Object, e As Telerik.Web.UI.GridCommandEventArgs) Handles RadGrid1.InsertCommand
        Try
            Dim item As Hospital = New Hospital

            Dim ddlState As DropDownList = DirectCast(e.Item.FindControl("ddlState"), DropDownList)
            ' Index 0 is the blank entry added on data binding, so it stands for no state here as
            ' well.
            If ddlState.SelectedIndex > 0 Then
                item.StateId = ddlState.SelectedValue
            Else
                item.StateId = Nothing
            End If
            Dim ddlCounty As DropDownList = DirectCast(e.Item.FindControl("ddlCounty"), DropDownList)
            If ddlCounty.SelectedIndex > 0 Then
                ' A non-numeric value throws here and is reported by the Catch below.
                item.CountyId = CType(ddlCounty.SelectedValue, Integer)
            Else
                item.CountyId = Nothing
            End If
            item.Address = DirectCast(e.Item.FindControl("txtAddress"), TextBox).Text.Trim()
            item.Phone = DirectCast(e.Item.FindControl("txtPhoneNumber"), RadMaskedTextBox).Text.Trim()
            item.Fax = DirectCast(e.Item.FindControl("txtFaxNumber"), RadMaskedTextBox).Text.Trim()
            item.City = DirectCast(e.Item.FindControl("txtCity"), TextBox).Text.Trim()
            item.Name = DirectCast(e.Item.FindControl("txtName"), TextBox).Text.Trim()
            Dim sZip As String = DirectCast(e.Item.FindControl("txtZip"), TextBox).Text.Trim()
            ' Unlike the update path, an empty zip is never assigned here, so Zip keeps the
            ' default value of a new Hospital.
            If (sZip.Length > 0) Then
                item.Zip = DirectCast(e.Item.FindControl("txtZip"), TextBox).Text.Trim()
            End If

            item.Active = DirectCast(e.Item.FindControl("chkActive"), CheckBox).Checked

            Dim oHD As HospitalProvider = New HospitalProvider
            oHD.UpsertHospital(item)

            ' The insert form is closed before the reset and rebind, so the grid redraws without
            ' it.
            RadGrid1.MasterTableView.IsItemInserted = False
            BindAndResetGrid()
        Catch oExcept As Threading.ThreadAbortException
            ' Take no action, thrown from session.redirect
        Catch ex As Exception
            lblMessage.Visible = True
            lblMessage.Text = "Error: " & ex.Message
            Dim Err As ErrorHandler = New ErrorHandler
            Err.SendErrorEmail(ex)
        End Try
    End Sub
#End Region

#Region "RadGrid1_PageIndexChanged"
    ''' <summary>
    ''' A grid fed through DataSource has no data after a postback, so each page change has to
    ''' rebind it.
    ''' </summary>
    Protected Sub RadGrid1_PageIndexChanged(source As Object, e As Telerik.Web.UI.GridPageChangedEventArgs) Handles RadGrid1.PageIndexChanged
        BindGrid()
    End Sub
#End Region

#Region "RadGrid1_SortCommand"
    ''' <summary>
    ''' A sort change also needs fresh data before the grid can apply the new order.
    ''' </summary>
    Protected Sub RadGrid1_SortCommand(source As Object, e As Telerik.Web.UI.GridSortCommandEventArgs) Handles RadGrid1.SortCommand
        BindGrid()
    End Sub
#End Region

#Region "DropDownList_DataBound"
    Protected Sub DropDownList_DataBound(ByVal sender As Object, ByVal e As EventArgs)
        Try
            ' ADD blank, first row value for DropDown in Row or Insert template
            Dim combo As DropDownList = DirectCast(sender, DropDownList)
            ' The blank item is put at index 0 after the list is bound, and insert and update
            ' treat index 0 as no selection through their SelectedIndex > 0 checks.
            combo.Items.Insert(0, New ListItem("", ""))
        Catch oExcept As Threading.ThreadAbortException
            ' Take no action, thrown from session.redirect
        Catch ex As Exception
            lblMessage.Visible = True
            lblMessage.Text = "Error: " & ex.Message
            Dim Err As ErrorHandler = New ErrorHandler
            Err.SendErrorEmail(ex)
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Errors are shown in red and other messages in green in the same label used by the Catch
    ''' blocks.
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

    ' Clear the cache on insert and update
    Protected Sub RadGrid1_ItemCommand(source As Object, e As Telerik.Web.UI.GridCommandEventArgs) Handles RadGrid1.ItemCommand
        Try
            Dim cache As CacheProvider = New CacheProvider
            ' Insert and Update clear the list cache so that later reads of the lists reflect the
            ' change; InitInsert, Filter, Edit and Cancel rebind because the grid keeps no data
            ' between postbacks.
            Select Case e.CommandName
                Case "InitInsert"
                    BindGrid()
                Case RadGrid.InsertCommandName
                    cache.ClearPolstDBListCache()
                Case "Update"
                    cache.ClearPolstDBListCache()
                Case "Filter"
                    BindGrid()
                Case "Edit"
                    BindGrid()
                Case "Cancel"
                    BindGrid()

            End Select
        Catch oExcept As Threading.ThreadAbortException
            ' Take no action, thrown from session.redirect
        Catch ex As Exception
            lblMessage.Visible = True
            lblMessage.Text = "Error: " & ex.Message
            Dim Err As ErrorHandler = New ErrorHandler
            Err.SendErrorEmail(ex)
        End Try
    End Sub


#Region "GetDDLStateSelectedItem"
    ''' <summary>
    ''' Returns Nothing for a null or empty value and otherwise its text; for example, 5 gives "5"
    ''' and "" gives Nothing.
    ''' </summary>
    Protected Function GetDDLStateSelectedItem(ByVal Item As Object) As String
        If Item Is Nothing OrElse Item.ToString = String.Empty Then
            Return Nothing
        Else
            Return Item.ToString
        End If
    End Function
#End Region

#Region "GetDDLCountySelectedItem"
    ''' <summary>
    ''' Follows the same rule as the state version, but errors are caught and reported, and in that
    ''' case Nothing is returned.
    ''' </summary>
    Protected Function GetDDLCountySelectedItem(ByVal Item As Object) As String
        Dim sReturn As String = Nothing
        Try
            If Item IsNot Nothing AndAlso Item.ToString <> String.Empty Then
                sReturn = Item.ToString
            End If
        Catch oExcept As Threading.ThreadAbortException
            ' Take no action, thrown from session.redirect
        Catch ex As Exception
            lblMessage.Visible = True
            lblMessage.Text = "Error: " & ex.Message
            Dim Err As ErrorHandler = New ErrorHandler
            Err.SendErrorEmail(ex)
        End Try
        Return sReturn


    End Function
#End Region

End Class
