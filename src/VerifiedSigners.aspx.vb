' Maintains the list of verified signers in a Telerik grid that is bound in code rather than
' through a data source control. Each grid event that needs data (first load, paging, sorting,
' filtering, editing, cancelling, AJAX refresh) calls BindGrid, which reloads the full list from
' SigningPhysProvider. Insert and update read the edit-form controls, reject a name another record
' already has (compared trimmed and case-insensitively), save through UpsertSigningPhys and
' rebind. Insert and update commands also clear the list cache, and errors are shown in lblMessage
' and passed to ErrorHandler.
Imports System.Threading
Imports System.Web.UI.WebControls
Imports Polst.BusinessLogic
Imports Polst.Model
Imports Telerik.Web.UI

Partial Public Class Apps_Lists_VerifiedSigners
    Inherits System.Web.UI.Page

#Region " Page Load"

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            ' Postbacks do not rebind here; the event handlers below call BindGrid themselves, so
            ' a new handler that changes grid state must do the same.
            If Not IsPostBack Then
                BindGrid()
            End If

        Catch ex As ThreadAbortException
            'do nothing
        Catch ex As Exception
            lblMessage.Visible = True
            lblMessage.Text = "Error: " + ex.Message
            Dim logic As New ErrorHandler
            logic.SendErrorEmail(ex)
        End Try

    End Sub

    Private Sub BindGrid()
        Try

            ' Loads the whole signer list on every call, and the grid pages, sorts and filters
            ' that list.
            Dim logic As New SigningPhysProvider
            RadGrid1.DataSource = logic.GetSigningPhyss()
            RadGrid1.DataBind()

        Catch ex As ThreadAbortException
            'do nothing
        Catch ex As Exception
            lblMessage.Visible = True
            lblMessage.Text = "Error: " + ex.Message
            Dim logic As New ErrorHandler
            logic.SendErrorEmail(ex)
        End Try
    End Sub

    'needed for inserting animation: Sys.WebForms.PageRequestManagerTimeoutException error
    Private Sub BindAndResetGrid()
        ' clear sort from grid so that it displays in the default page sort order
        RadGrid1.MasterTableView.SortExpressions.Clear()
        RadGrid1.MasterTableView.GroupByExpressions.Clear()
        ' Go back to the first page as well, like the other grids bound in code. The grids bound
        ' through ods1 jump to the last page instead.
        RadGrid1.MasterTableView.CurrentPageIndex = 0
        BindGrid()

    End Sub

    Protected Sub RadAjaxManager1_AjaxRequest(ByVal sender As Object, ByVal e As Telerik.Web.UI.AjaxRequestEventArgs) Handles RadAjaxManager1.AjaxRequest
        If e.Argument = "Rebind" Then
            BindGrid()
        ElseIf e.Argument = "RebindAndNavigate" Then
            BindAndResetGrid()
        End If
    End Sub

#End Region

#Region "RadGrid Events"

    ''' <summary>
    ''' Runs once the grid reports a completed insert and returns it to its first page with no sort
    ''' or grouping.
    ''' </summary>
    Protected Sub RadGrid1_ItemInserted(ByVal source As Object, ByVal e As Telerik.Web.UI.GridInsertedEventArgs) Handles RadGrid1.ItemInserted
        'needed for inserting animation: Sys.WebForms.PageRequestManagerTimeoutException error
        BindAndResetGrid()
    End Sub
    Protected Sub RadGrid1_ItemCommand(ByVal source As Object, ByVal e As Telerik.Web.UI.GridCommandEventArgs) Handles RadGrid1.ItemCommand

        Try
            Dim logic As New CacheProvider()

            ' The grid is bound in code, so opening the insert form, cancelling and filtering all
            ' need the data source set again; insert and update clear the list cache instead.
            Select Case e.CommandName
                Case "InitInsert"
                    BindGrid()

                Case "Cancel"
                    BindGrid()

                Case "Filter"
                    BindGrid()

                Case RadGrid.InsertCommandName
                    logic.ClearPolstDBListCache()

                Case "Update"
                    logic.ClearPolstDBListCache()

            End Select
        Catch ex As ThreadAbortException
            'do nothing
        Catch ex As Exception
            lblMessage.Visible = True
            lblMessage.Text = "Error: " + ex.Message
            Dim logic As New ErrorHandler
            logic.SendErrorEmail(ex)
        End Try
    End Sub

    Protected Sub RadGrid1_UpdateCommand(ByVal source As Object, ByVal e As Telerik.Web.UI.GridCommandEventArgs) Handles RadGrid1.UpdateCommand
        Try
            ' Does nothing if the command was already cancelled or a validator on the page failed.
            If Not e.Canceled Then
                If Page.IsValid Then
                    Dim editedItem As GridEditFormItem = e.Item
                    Dim txtName As TextBox = TryCast(editedItem.FindControl("txtName"), TextBox)
                    ' full refresh of grid objects
                    Dim logic As New SigningPhysProvider
                    Dim physList = logic.GetSigningPhyss
                    ' The check skips the record being edited, so saving a signer under its
                    ' unchanged name is allowed; e.g. renaming to "smith " matches another
                    ' record's "Smith" and is rejected. If several other records share the name,
                    ' SingleOrDefault throws and the error path below runs.
                    Dim phys = physList.SingleOrDefault(Function(s) s.Id <> editedItem.GetDataKeyValue("Id").ToString() And s.Name.ToLower() = txtName.Text.Trim().ToLower())
                    If Not IsNothing(phys) Then
                        lblMessage.Visible = True
                        lblMessage.Text = "The Signer's Name is already assigned to another record. Names must be unique."
                        ' Cancelling keeps the edit form open with the user's input so the name
                        ' can be corrected.
                        e.Canceled = True
                    Else
                        ' Changes the object taken from the freshly loaded list, so fields not set
                        ' below keep their loaded values when it is upserted.
                        Dim current = physList.Where(Function(s) s.Id = editedItem.GetDataKeyValue("Id").ToString()).FirstOrDefault
                        current.Name = txtName.Text.Trim
                        ' An empty or non-numeric selected value makes CInt throw, which ends in
                        ' the error message below.
                        current.CertID = CInt(CType(editedItem.FindControl("ddlCert"), DropDownList).SelectedValue)
                        ' Saving through this page always marks the signer verified.
                        current.Verified = True
                        current.Active = DirectCast(editedItem.FindControl("chkActive"), CheckBox).Checked
                        current.Licenses = DirectCast(editedItem.FindControl("txtLicense"), TextBox).Text.Trim()
                        Dim dateExpire As RadDatePicker = CType(editedItem.FindControl("dtLicenseExpireDate"), RadDatePicker)
                        ' SelectedDate is a nullable date and is Nothing when the picker is empty.
                        current.LicenseExpireDate = dateExpire.SelectedDate

                        ' update SigningPhys
                        logic.UpsertSigningPhys(current)
                        ' The record is already saved, so the command is cancelled to stop the
                        ' grid's own update step, the edit form is closed and the list is
                        ' reloaded.
                        e.Canceled = True
                        e.Item.Edit = False
                        BindGrid()
                    End If

                End If
            End If
        Catch ex As ThreadAbortException
            'do nothing
        Catch ex As Exception
            lblMessage.Visible = True
            lblMessage.Text = "Error: " + ex.Message
            Dim logic As New ErrorHandler
            logic.SendErrorEmail(ex)
        End Try

    End Sub

    Protected Sub RadGrid1_EditCommand(ByVal source As Object, ByVal e As Telerik.Web.UI.GridCommandEventArgs) Handles RadGrid1.EditCommand
        ' Rebinding on edit gives the grid the data it builds the edit form from.
        BindGrid()
    End Sub

    Protected Sub RadGrid1_InsertCommand(ByVal source As Object, ByVal e As Telerik.Web.UI.GridCommandEventArgs) Handles RadGrid1.InsertCommand
        Try
            If Page.IsValid Then
                Dim txtName As TextBox = TryCast(e.Item.FindControl("txtName"), TextBox)
                ' full refresh of grid objects
                Dim logic As New SigningPhysProvider
                Dim physList = logic.GetSigningPhyss
                ' Same name rule as the update, but with no record to exclude, so any existing
                ' match blocks the insert.
                Dim phys = physList.Where(Function(s) s.Name.ToLower = txtName.Text.Trim.ToLower).FirstOrDefault
                If Not IsNothing(phys) Then
                    lblMessage.Visible = True
                    lblMessage.Text = "The Signer's Name is already assigned to another record. Names must be unique."
                    ' Cancelling keeps the insert form open with what was entered.
                    e.Canceled = True
                Else
                    Dim newphys As New SigningPhys
                    newphys.Name = txtName.Text.Trim
                    newphys.CertID = CInt(CType(e.Item.FindControl("ddlCert"), DropDownList).SelectedValue)
                    newphys.Verified = True
                    newphys.Active = DirectCast(e.Item.FindControl("chkActive"), CheckBox).Checked
                    newphys.Licenses = DirectCast(e.Item.FindControl("txtLicense"), TextBox).Text.Trim()
                    Dim dateExpire As RadDatePicker = CType(e.Item.FindControl("dtLicenseExpireDate"), RadDatePicker)
                    newphys.LicenseExpireDate = dateExpire.SelectedDate

                    ' add SigningPhys
                    logic.UpsertSigningPhys(newphys)

                    BindAndResetGrid()
                End If

            End If

        Catch ex As ThreadAbortException
            'do nothing
        Catch ex As Exception
            lblMessage.Visible = True
            lblMessage.Text = "Error: " + ex.Message
            Dim logic As New ErrorHandler
            logic.SendErrorEmail(ex)
        End Try
    End Sub

    Protected Sub RadGrid1_PageIndexChanged(ByVal source As Object, ByVal e As Telerik.Web.UI.GridPageChangedEventArgs) Handles RadGrid1.PageIndexChanged
        ' Paging and sorting only change grid state; the data must be supplied again because the
        ' grid is bound in code.
        BindGrid()
    End Sub

    Protected Sub RadGrid1_SortCommand(ByVal source As Object, ByVal e As Telerik.Web.UI.GridSortCommandEventArgs) Handles RadGrid1.SortCommand
        BindGrid()
    End Sub

    Protected Function GetSelectedValue(ByVal CertID As Object) As String
        ' Turns null or empty into Nothing so a bound list gets no selected value; DBNull.Value
        ' also gives an empty string and so returns Nothing, while 3 returns "3".
        If CertID Is Nothing OrElse CertID.ToString() = String.Empty Then
            Return Nothing
        Else
            Return CertID.ToString()
        End If
    End Function

#End Region

End Class
