' Refreshes a Telerik grid on client AJAX requests the same way as the request-reason page, and
' clears the list cache held by CacheProvider whenever the grid issues an insert or update
' command.
Imports Telerik.Web.UI
Imports System.Threading
Imports Polst.BusinessLogic

Partial Public Class Apps_Lists_SignatureRelationship
    Inherits System.Web.UI.Page

    Protected Sub RadAjaxManager1_AjaxRequest(ByVal sender As Object, ByVal e As Telerik.Web.UI.AjaxRequestEventArgs) Handles RadAjaxManager1.AjaxRequest
        If e.Argument = "Rebind" Then
            RadGrid1.MasterTableView.SortExpressions.Clear()
            RadGrid1.MasterTableView.GroupByExpressions.Clear()
            RadGrid1.Rebind()
        ElseIf e.Argument = "RebindAndNavigate" Then
            RadGrid1.MasterTableView.SortExpressions.Clear()
            RadGrid1.MasterTableView.GroupByExpressions.Clear()
            RadGrid1.Rebind()
            ' Relies on the PageCount computed by the preceding Rebind, then rebinds again so the
            ' last page is what gets rendered.
            RadGrid1.MasterTableView.CurrentPageIndex = RadGrid1.MasterTableView.PageCount - 1
            RadGrid1.Rebind()
        End If
    End Sub

    Private Sub DisplayMessage(ByVal isError As Boolean, ByVal text As String)
        lblMessage.Visible = True
        If (isError) Then
            lblMessage.ForeColor = Drawing.Color.Red
        Else
            lblMessage.ForeColor = Drawing.Color.Green
        End If
        lblMessage.Text = text
    End Sub

    Protected Sub RadGrid1_ItemCommand(ByVal source As Object, ByVal e As Telerik.Web.UI.GridCommandEventArgs) Handles RadGrid1.ItemCommand
        Try
            Dim logic As New CacheProvider()

            ' Only insert and update clear the cache; every other command name falls through with
            ' no effect here.
            Select Case e.CommandName
                Case RadGrid.InsertCommandName
                    logic.ClearPolstDBListCache()

                Case "Update"
                    logic.ClearPolstDBListCache()

            End Select
        Catch ex As ThreadAbortException
            'do nothing
        Catch ex As Exception
            ' A ThreadAbortException is swallowed above; any other exception is shown in the page
            ' label and handed to ErrorHandler, and the command is not retried.
            lblMessage.Visible = True
            lblMessage.Text = "Error: " + ex.Message
            Dim logic As New ErrorHandler
            logic.SendErrorEmail(ex)
        End Try
    End Sub


End Class
