' Stand-in for the commercial Telerik.Web.UI library (not served by any registry here): the
' ajax manager, loading panel and input boxes that the list pages use, built on System.Web.
Imports System.Globalization
Imports System.Web.UI
Imports System.Web.UI.WebControls

''' <summary>Raises AjaxRequest for a postback aimed at it (client script sends it with __doPostBack).</summary>
Public Class RadAjaxManager
    Inherits Control
    Implements IPostBackEventHandler

    Public Event AjaxRequest(sender As Object, e As AjaxRequestEventArgs)

    Protected Overrides Sub OnPreRender(e As EventArgs)
        MyBase.OnPreRender(e)
        Page.ClientScript.GetPostBackEventReference(Me, "")
    End Sub

    Public Sub RaisePostBackEvent(eventArgument As String) Implements IPostBackEventHandler.RaisePostBackEvent
        RaiseEvent AjaxRequest(Me, New AjaxRequestEventArgs(eventArgument))
    End Sub
End Class

Public Class AjaxRequestEventArgs
    Inherits EventArgs

    Public ReadOnly Property Argument As String

    Public Sub New(argument As String)
        Me.Argument = argument
    End Sub
End Class

Public Class RadAjaxLoadingPanel
    Inherits Panel
End Class

Public Class RadMaskedTextBox
    Inherits TextBox
End Class

''' <summary>A text box for a date typed as yyyy-MM-dd; SelectedDate is Nothing when it holds none.</summary>
Public Class RadDatePicker
    Inherits TextBox

    Public Property SelectedDate As Date?
        Get
            Dim value As Date
            If Date.TryParseExact(Text.Trim(), "yyyy-MM-dd", CultureInfo.InvariantCulture, DateTimeStyles.None, value) Then Return value
            Return Nothing
        End Get
        Set(value As Date?)
            Text = If(value.HasValue, value.Value.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture), "")
        End Set
    End Property
End Class
