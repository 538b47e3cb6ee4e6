' Stands in for sign-in and the permissions screen, which fill the session and open the
' dialog: each query-string value goes into the session under its own key.
Public Class _Default
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(sender As Object, e As System.EventArgs) Handles Me.Load
        Session.Clear()
        For Each key As String In Request.QueryString
            Session(key) = Request.QueryString(key)
        Next
        Response.Redirect("/edittbapasswordlist.aspx")
    End Sub
End Class
