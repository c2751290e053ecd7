Imports System.Drawing

Partial Public Class Apps_Lists_NotFoundReason
    Inherits System.Web.UI.Page

#Region "RadAjaxManager1_AjaxRequest"
    Protected Sub RadAjaxManager1_AjaxRequest(ByVal sender As Object, ByVal e As Telerik.Web.UI.AjaxRequestEventArgs) Handles RadAjaxManager1.AjaxRequest
        'If the argument is Rebind then the back-end has instructed the page
        'to rebind the grid to reflect the changes to the back-end data store
        If e.Argument = "Rebind" Then
            'Clear all sorting
            RadGrid1.MasterTableView.SortExpressions.Clear()
            ' Sorting and grouping are cleared so the rebound grid shows rows in source order.
            RadGrid1.MasterTableView.GroupByExpressions.Clear()
            Me.RadGrid1.Rebind()

            'A dataitem has just been inserted so we must
            ' 1) clear all sorting in grid to guarantee newly inserted item
            '    will be easy to find
            ' 2) Navigate to last page in grid to show item inserted (which is
            '    where gridItemInserted event will fire.
        ElseIf e.Argument = "RebindAndNavigate" Then
            'Clear all sorting
            RadGrid1.MasterTableView.SortExpressions.Clear()
            RadGrid1.MasterTableView.GroupByExpressions.Clear()
            RadGrid1.Rebind()
            ' Page indexes start at 0, so the last page is PageCount - 1. For example, 45 rows at
            ' 10 per page give PageCount 5 and index 4.
            RadGrid1.MasterTableView.CurrentPageIndex = RadGrid1.MasterTableView.PageCount - 1
            RadGrid1.Rebind()
        End If
    End Sub
#End Region

#Region "DisplayMessage"
    ''' <summary>
    ''' Shows text in lblMessage, red for errors and green otherwise.
    ''' </summary>
    Private Sub DisplayMessage(isError As Boolean, text As String)
        lblMessage.Visible = True
        If isError Then
            lblMessage.ForeColor = Color.Red

        Else
            lblMessage.ForeColor = Color.Green
        End If
        lblMessage.Text = text
    End Sub
#End Region

End Class
