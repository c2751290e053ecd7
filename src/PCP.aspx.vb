' Shows a RadGrid whose data is bound by the grid itself through Rebind, not by assigning a
' DataSource in this code. Client AJAX requests rebind the grid with sorting and grouping cleared,
' optionally jumping to the last page. ItemCommand clears the list cache on insert and update, and
' errors are shown in lblMessage and emailed through ErrorHandler.
Imports System.Web.UI
Imports System
Imports Telerik.Web.UI
Imports System.Web.UI.WebControls
Imports Polst.Model
Imports Polst.BusinessLogic

Public Class Apps_Lists_PCP
    Inherits System.Web.UI.Page

    Protected WithEvents RadAjaxManager1 As Global.Telerik.Web.UI.RadAjaxManager
    Protected WithEvents lblMessage As Global.System.Web.UI.WebControls.Label
    Protected WithEvents RadGrid1 As Global.Telerik.Web.UI.RadGrid
    Protected WithEvents pnlForm As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents ods1 As Global.System.Web.UI.WebControls.ObjectDataSource

    ''' <summary>
    ''' "Rebind" clears sorting and grouping but keeps the current page index. "RebindAndNavigate"
    ''' also moves to the last page, and any other argument does nothing.
    ''' </summary>
    Protected Sub RadAjaxManager1_AjaxRequest(sender As Object, e As AjaxRequestEventArgs) Handles RadAjaxManager1.AjaxRequest
        If e.Argument = "Rebind" Then
            RadGrid1.MasterTableView.SortExpressions.Clear()
            RadGrid1.MasterTableView.GroupByExpressions.Clear()
            RadGrid1.Rebind()
        ElseIf e.Argument = "RebindAndNavigate" Then
            RadGrid1.MasterTableView.SortExpressions.Clear()
            RadGrid1.MasterTableView.GroupByExpressions.Clear()

            ' Jump to the last page. For example, PageCount 5 gives index 4. PageCount comes from
            ' a first Rebind, so it counts rows added since the grid was last bound.
            RadGrid1.Rebind()
            RadGrid1.MasterTableView.CurrentPageIndex = RadGrid1.MasterTableView.PageCount - 1
            RadGrid1.Rebind()
        End If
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
    ''' Only insert and update commands clear the list cache. All other commands pass through
    ''' without any action here.
    ''' </summary>
    Protected Sub RadGrid1_ItemCommand(ByVal source As Object, ByVal e As Telerik.Web.UI.GridCommandEventArgs) Handles RadGrid1.ItemCommand
        Try

            Dim CacheProvider As New CacheProvider
            Select Case (e.CommandName)
                Case RadGrid.InsertCommandName
                    CacheProvider.ClearPolstDBListCache()

                Case RadGrid.UpdateCommandName
                    CacheProvider.ClearPolstDBListCache()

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
End Class
