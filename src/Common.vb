Namespace Passwordstate

    Public Class Common

        ' With no signed-in user the session has ended.
        Public Shared Sub QuerySessionStatus(Path As String)
            ' Concatenating with "" turns a missing session key into an empty string, so an absent
            ' UserID and an empty one both count as no signed-in user.
            If HttpContext.Current.Session("UserID") & "" = "" Then
                ' The current page path is URL-encoded so that it survives intact as the page
                ' query value.
                HttpContext.Current.Response.Redirect("/error/sessiontimeout.aspx?page=" & HttpUtility.UrlEncode(Path))
            End If
        End Sub

        Public Shared Function ReturnCSSStyling() As String
            Return "<style>body{font-family:sans-serif}</style>"
        End Function

        ''' <summary>
        ''' Returns the server's local time and supplies the timestamp of every audit row.
        ''' </summary>
        Public Shared Function GetCurrentDateTime() As Date
            Return Now
        End Function

    End Class

End Namespace
