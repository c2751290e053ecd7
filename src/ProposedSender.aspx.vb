' Lists proposed senders in a Telerik RadGrid and lets users insert and edit them. Every rebind
' fetches the full list again from ProposedSenderProvider. Paging, sorting, filtering, edit and
' cancel events rebind directly. The client can also ask for a rebind through the AJAX manager.
' Insert and update reject a name already used by another record, compared without regard to case,
' and otherwise upsert the record and reset the grid. ItemCommand clears a list cache whenever an
' insert or update command is raised.
Imports System.Web.UI
Imports Telerik.Web.UI
Imports System.Web.UI.WebControls
Imports System.Collections.Generic
Imports Polst.Model
Imports Polst.BusinessLogic

Partial Public Class Apps_Lists_ProposedSender
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Only the first request binds here; on postbacks the grid is rebound by the event
        ' handlers below.
        If Not IsPostBack Then
            BindGrid()
        End If
    End Sub


    ''' <summary>
    ''' Fetches the whole sender list on each call, so every rebind reflects the latest saved data.
    ''' </summary>
    Private Sub BindGrid()
        Dim prop As New ProposedSenderProvider
        RadGrid1.DataSource = prop.GetProposedSenders()
        RadGrid1.DataBind()
    End Sub

    ''' <summary>
    ''' Drops any sort and grouping and goes back to the first page before rebinding, so after a
    ''' save the grid starts again from its unsorted first page.
    ''' </summary>
    Private Sub BindAndResetGrid()
        RadGrid1.MasterTableView.SortExpressions.Clear()
        RadGrid1.MasterTableView.GroupByExpressions.Clear()
        RadGrid1.MasterTableView.CurrentPageIndex = 0
        BindGrid()
    End Sub

    Protected Sub RadAjaxManager1_AjaxRequest(ByVal sender As Object, ByVal e As AjaxRequestEventArgs) Handles RadAjaxManager1.AjaxRequest

        ' Accepts only these two argument strings; any other argument leaves the grid as it is.
        If e.Argument = "Rebind" Then
            BindGrid()
        ElseIf e.Argument = "RebindAndNavigate" Then
            BindAndResetGrid()
        End If


    End Sub


    ''' <summary>
    ''' After an insert, shows the refreshed list from the first page with no sort or grouping.
    ''' </summary>
    Protected Sub RadGrid1_ItemInserted(ByVal source As Object, ByVal e As GridInsertedEventArgs) Handles RadGrid1.ItemInserted

        BindAndResetGrid()

    End Sub

    Protected Sub RadGrid1_ItemCommand(ByVal source As Object, ByVal e As GridCommandEventArgs) Handles RadGrid1.ItemCommand
        'Clear Cache if there are any changes
        Dim cp As New CacheProvider
        ' Insert and update clear the cache whether or not the later duplicate-name check cancels
        ' the save.
        Select Case e.CommandName
            Case RadGrid.InitInsertCommandName
                BindGrid()
            Case RadGrid.CancelCommandName
                BindGrid()
            Case RadGrid.FilterCommandName
                BindGrid()
            Case RadGrid.InsertCommandName
                cp.ClearPolstDBListCache()
            Case RadGrid.UpdateCommandName
                cp.ClearPolstDBListCache()
            Case Else

        End Select

    End Sub

    Protected Sub RadGrid1_UpdateCommand(ByVal source As Object, ByVal e As GridCommandEventArgs) Handles RadGrid1.UpdateCommand

        ' Does nothing if the edit was already canceled or page validation failed.
        If (e.Canceled = True) OrElse Not (Page.IsValid) Then

        Else

            Dim editedItem = CType(e.Item, GridEditFormItem)

            Dim EditName = CType(e.Item.FindControl("txtName"), TextBox)
            Dim prop As New ProposedSenderProvider
            Dim lst As List(Of ProposedSender) = prop.GetProposedSenders()


            ' Leaves out the edited record's own Id, so saving a record under its unchanged name
            ' is not flagged as a duplicate. Only the input is trimmed before the compare; the
            ' stored name is only lowercased. For example, input " Acme " becomes "acme" and
            ' matches a stored "ACME".
            Dim check = (From itm In lst
                            Where itm.Id <> CType(editedItem.GetDataKeyValue("Id"), String) AndAlso (itm.Name.ToLower() = EditName.Text.Trim().ToLower())
                            ).FirstOrDefault()

            If Not IsNothing(check) Then
                ' Sender's name already exists, provide user warning 
                lblMessage.Visible = True
                lblMessage.Text = "The Sender's Name is already assigned to another record. Names must be unique."
                ' Canceling the command keeps the edit form open so the user can change the name.
                e.Canceled = True

            Else

                ' Sender's name does not exist, update the data
                Dim current As ProposedSender = (From itm In lst
                                Where (itm.Id = CType(editedItem.GetDataKeyValue("Id"), Integer))
                                ).FirstOrDefault()


                With current
                    .Name = EditName.Text.Trim()
                    .Address1 = CType(e.Item.FindControl("txtAddress1"), TextBox).Text.Trim()
                    .Address2 = CType(e.Item.FindControl("txtAddress2"), TextBox).Text.Trim()
                    .Phone = CType(e.Item.FindControl("txtPhone"), TextBox).Text.Trim()
                    .Ext = CType(e.Item.FindControl("txtExt"), TextBox).Text.Trim()
                    .Fax = CType(e.Item.FindControl("txtFax"), TextBox).Text.Trim()
                    .City = CType(e.Item.FindControl("txtCity"), TextBox).Text.Trim()
                    ' Takes the dropdown's selected value, which is empty when the blank item
                    ' added by DropDownList_DataBound is selected.
                    .StateID = CType(e.Item.FindControl("ddlState"), DropDownList).SelectedValue
                    .Zip = CType(e.Item.FindControl("txtZip"), TextBox).Text.Trim()
                    .Active = CType(e.Item.FindControl("chkActive"), CheckBox).Checked

                End With

                ' Save update details
                prop.UpsertProposedSender(current)

                ' Resets and rebinds so the saved changes appear.
                BindAndResetGrid()


            End If

        End If

    End Sub

    Protected Sub RadGrid1_EditCommand(ByVal source As Object, ByVal e As GridCommandEventArgs) Handles RadGrid1.EditCommand
        ' Rebinds so the grid has its data when it opens the edit form.
        BindGrid()
    End Sub

    Protected Sub RadGrid1_InsertCommand(ByVal source As Object, ByVal e As GridCommandEventArgs) Handles RadGrid1.InsertCommand

        ' Invalid input skips the whole insert without any message from this handler.
        If Page.IsValid Then

            Dim InsName = CType(e.Item.FindControl("txtName"), TextBox)

            Dim prop As New ProposedSenderProvider
            Dim lst As List(Of ProposedSender) = prop.GetProposedSenders()
            ' Checks every existing record, since a new record has no Id to exclude. Only the
            ' entered name is trimmed before the case-insensitive compare.
            Dim check = (From itm In lst
                            Where (itm.Name.ToLower() = InsName.Text.Trim().ToLower())
                            ).FirstOrDefault()

            If Not IsNothing(check) Then
                ' Sender's Name already exists, provide user warning 
                lblMessage.Visible = True
                lblMessage.Text = "The Sender's Name is already assigned to another record. Names must be unique."
                e.Canceled = True

            Else

                ' Sender's name does not exist, save the data
                Dim current As New ProposedSender
                ' Fills a new ProposedSender from the insert form's controls, trimming each text
                ' value. The same Upsert call as the update path then saves it.
                With current
                    .Name = InsName.Text.Trim()
                    .Address1 = CType(e.Item.FindControl("txtAddress1"), TextBox).Text.Trim()
                    .Address2 = CType(e.Item.FindControl("txtAddress2"), TextBox).Text.Trim()
                    .Phone = CType(e.Item.FindControl("txtPhone"), TextBox).Text.Trim()
                    .Ext = CType(e.Item.FindControl("txtExt"), TextBox).Text.Trim()
                    .Fax = CType(e.Item.FindControl("txtFax"), TextBox).Text.Trim()
                    .City = CType(e.Item.FindControl("txtCity"), TextBox).Text.Trim()
                    .StateID = CType(e.Item.FindControl("ddlState"), DropDownList).SelectedValue
                    .Zip = CType(e.Item.FindControl("txtZip"), TextBox).Text.Trim()
                    .Active = CType(e.Item.FindControl("chkActive"), CheckBox).Checked

                End With

                ' Save new sender
                prop.UpsertProposedSender(current)

                ' Shows the saved list from the first page with no sort or grouping.
                BindAndResetGrid()

            End If

        End If

    End Sub

    ''' <summary>
    ''' Supplies fresh data for the page the grid moved to.
    ''' </summary>
    Protected Sub RadGrid1_PageIndexChanged(ByVal source As Object, ByVal e As GridPageChangedEventArgs) Handles RadGrid1.PageIndexChanged
        BindGrid()
    End Sub

    Protected Sub RadGrid1_SortCommand(ByVal source As Object, ByVal e As GridSortCommandEventArgs) Handles RadGrid1.SortCommand
        BindGrid()
    End Sub

    ''' <summary>
    ''' Turns a null, empty or whitespace-only state value into Nothing and returns any other value
    ''' as its string. For example, "  " gives Nothing and "5" gives "5".
    ''' </summary>
    Protected Function GetAssignedState(ByVal StateID As Object) As String
        If StateID Is Nothing OrElse StateID.ToString() = String.Empty OrElse StateID.ToString().Trim().Length = 0 Then
            Return Nothing
        End If

        Return StateID.ToString()
    End Function

    Protected Sub DropDownList_DataBound(ByVal sender As Object, ByVal e As EventArgs)
        Try
            Dim drp As DropDownList = CType(sender, DropDownList)
            ' Adds an empty entry with an empty value at the top of the list, so a record with no
            ' state can be shown and saved with no selection.
            drp.Items.Insert(0, New ListItem("", ""))
        Catch ex As System.Threading.ThreadAbortException

        Catch ex As Exception

            ' Any other error is shown on the page and emailed. A ThreadAbortException is caught
            ' above and ignored, so it is neither shown nor emailed.
            lblMessage.Visible = True
            lblMessage.Text = "Error: " + ex.Message

            ' Send an email about this error
            Dim er As New ErrorHandler
            er.SendErrorEmail(ex)
        End Try
    End Sub

End Class
