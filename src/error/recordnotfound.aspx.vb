''' <summary>
''' Displays the session's FunctionCall text, set by the page that found no record.
''' </summary>
Public Class error_recordnotfound
    Inherits System.Web.UI.Page

    Protected FunctionCall As Literal

    Protected Sub Page_Load(sender As Object, e As System.EventArgs) Handles Me.Load
        FunctionCall.Text = Session("FunctionCall")
    End Sub
End Class
