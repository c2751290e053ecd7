' Refreshes a Telerik grid when the client sends an AJAX request, first dropping any sort and
' grouping the user applied, and keeps a helper that shows a status message in red or green.
Imports Telerik.Web.UI
Imports Polst.BusinessLogic

Partial Public Class Apps_Lists_RequestReason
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
            ' The first Rebind recomputes PageCount for the current data, so this lands on the
            ' last page; e.g. 23 rows at 10 per page give PageCount 3 and index 2, which the
            ' second Rebind then renders.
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


End Class
