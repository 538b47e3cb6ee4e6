' Lets a user change when time-based access to a password list expires for one member of that
' list's permissions, with the list, ACL entry and member all taken from Session values set before
' the page opens. On the first request, Page_Load checks the session, adds styling and validates
' the list through SetPasswordListOptions. It then fills the date and time pickers from any stored
' expiry and sets their culture. The radio list decides which inputs can be edited.
' SaveButton_Click turns those inputs into an expiry string, saves it for the member type in
' Session and, if needed, writes a delta permissions report from an ACL snapshot taken before the
' change.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Security.Cryptography
Imports System.Reflection
Imports Passwordstate

Public Class passwords_Shared_edittbapasswordlist
    Inherits System.Web.UI.Page

    Protected WithEvents litHead As Global.System.Web.UI.WebControls.Literal
    Protected WithEvents RadCodeBlock1 As Global.Telerik.Web.UI.RadCodeBlock
    Protected WithEvents Head1 As Global.System.Web.UI.HtmlControls.HtmlHead
    Protected WithEvents RadScriptManager1 As Global.Telerik.Web.UI.RadScriptManager
    Protected WithEvents RadAjaxManager1 As Global.Telerik.Web.UI.RadAjaxManager
    Protected WithEvents Image2 As Global.System.Web.UI.WebControls.Image
    Protected WithEvents RadCodeBlock3 As Global.Telerik.Web.UI.RadCodeBlock
    Protected WithEvents Image1 As Global.System.Web.UI.WebControls.Image
    Protected WithEvents TimeBasedRadioList As Global.System.Web.UI.WebControls.RadioButtonList
    Protected WithEvents TBA_Expires_In_Days As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents TBA_Expires_In_Hours As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents TBA_Expires_In_Minutes As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents Label8 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents TBA_Expires_At_Date As Global.Telerik.Web.UI.RadDatePicker
    Protected WithEvents Label10 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents TBA_Expires_At_Time As Global.Telerik.Web.UI.RadTimePicker
    Protected WithEvents SaveButton As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents CancelButton As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents MainPanel As Global.Telerik.Web.UI.RadAjaxPanel
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm


    Protected Sub Page_Load(sender As Object, e As System.EventArgs) Handles Me.Load

        ' Setup runs only on the first request, so postbacks from the radio list or Save don't
        ' overwrite the user's edits with the stored expiry.
        If IsPostBack = False Then

            Common.QuerySessionStatus(Page.Request.Url.AbsolutePath)

            litHead.Text = Environment.NewLine & Common.ReturnCSSStyling()

            SetPasswordListOptions()


            ' Check if we have a value in the Session object already
            If Session("AccessExpiresAt") <> "" Then
                ' Both pickers get the same stored value; Save later reads only the hour and
                ' minute from the time picker.
                TBA_Expires_At_Date.SelectedDate = CDate(Session("AccessExpiresAt"))
                TBA_Expires_At_Time.SelectedDate = CDate(Session("AccessExpiresAt"))
            End If

            ' The user's own culture takes priority; otherwise the session's default culture
            ' decides how the pickers show and parse dates.
            If Session("UserCultureInfo").ToString <> "" Then
                Dim Culture As New System.Globalization.CultureInfo(Session("UserCultureInfo").ToString())
                TBA_Expires_At_Date.Culture = Culture
                TBA_Expires_At_Time.Culture = Culture
            Else
                Dim Culture As New System.Globalization.CultureInfo(Session("CultureInfo").ToString())
                TBA_Expires_At_Date.Culture = Culture
                TBA_Expires_At_Time.Culture = Culture
            End If


        End If

    End Sub

    ''' <summary>
    ''' Loads the list named by Session("PasswordListID") and, when it needs time-based access,
    ''' disables the first radio item so that choice can't be made.
    ''' </summary>
    Sub SetPasswordListOptions()
        Dim data As New DataTable
        data = PasswordList.QueryPasswordLists(Session("PasswordListID"))
        If data.Rows.Count = 0 Then
            ' Records the page path and method name so the error page can report where the lookup
            ' failed.
            System.Web.HttpContext.Current.Session("FunctionCall") = "Page = " & Page.Request.Url.AbsolutePath & ", Method = " & MethodBase.GetCurrentMethod().Name
            ' Passing False doesn't end the response, so Page_Load keeps running its picker and
            ' culture steps after the redirect is queued.
            Response.Redirect("/error/recordnotfound.aspx", False)
        Else
            For Each row As DataRow In data.Rows
                If row("TimeBasedAccessRequired") = True Then
                    TimeBasedRadioList.Items(0).Enabled = False
                End If
            Next
        End If

        ' Disposal happens on both branches because it sits after the If block.
        data.Dispose()

    End Sub

    ''' <summary>
    ''' Each choice enables only its own inputs and blanks the inputs of the other mode, so values
    ''' left over from an earlier choice are not shown.
    ''' </summary>
    Protected Sub TimeBasedRadioList_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TimeBasedRadioList.SelectedIndexChanged

        Select Case TimeBasedRadioList.SelectedValue

            Case "Expires_Never"
                TBA_Expires_In_Days.Enabled = False
                TBA_Expires_In_Hours.Enabled = False
                TBA_Expires_In_Minutes.Enabled = False
                TBA_Expires_At_Date.Enabled = False
                TBA_Expires_At_Time.Enabled = False
                TBA_Expires_In_Days.Text = 0 ' reset that value
                TBA_Expires_In_Hours.Text = 0 ' reset that value
                TBA_Expires_In_Minutes.Text = 0 ' reset that value
                TBA_Expires_At_Date.Clear()
                TBA_Expires_At_Time.Clear()

            Case "Expires_In"
                TBA_Expires_In_Days.Enabled = True
                TBA_Expires_In_Hours.Enabled = True
                TBA_Expires_In_Minutes.Enabled = True
                TBA_Expires_At_Date.Enabled = False
                TBA_Expires_At_Time.Enabled = False
                TBA_Expires_At_Date.Clear()
                TBA_Expires_At_Time.Clear()

            Case "Expires_At"
                TBA_Expires_In_Days.Enabled = False
                TBA_Expires_In_Hours.Enabled = False
                TBA_Expires_In_Minutes.Enabled = False
                TBA_Expires_At_Date.Enabled = True
                TBA_Expires_At_Time.Enabled = True
                TBA_Expires_In_Days.Text = 0 ' reset that value
                TBA_Expires_In_Hours.Text = 0 ' reset that value
                TBA_Expires_In_Minutes.Text = 0 ' reset that value
        End Select


    End Sub

    Protected Sub SaveButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles SaveButton.Click


        Dim expiryDate As String = ""
        Dim perms As New DataTable

        ' The ACL is read before the change so the later report can compare the old permissions
        ' with the new ones.
        If Session("Delta Permissions Report") = True Then ' If we are generating a Delta Permissions Report
            perms = PasswordList.QueryPasswordListsACL(Session("PasswordListID"))
        End If

        Select Case TimeBasedRadioList.SelectedValue
            ' expiryDate stays an empty string, and that empty value is what gets saved.
            Case "Expires_Never"
                ' Nothing to get here

            Case "Expires_In"
                ' expiryDate is a String, so each DateAdd result is stored as text and converted
                ' back to a date for the next step; "n" means minutes. For example, at 10:00 with
                ' 1 day, 2 hours and 30 minutes, the result is 12:30 the next day.
                expiryDate = DateAdd("d", CInt(TBA_Expires_In_Days.Text), Common.GetCurrentDateTime)
                expiryDate = DateAdd("h", CInt(TBA_Expires_In_Hours.Text), expiryDate)
                expiryDate = DateAdd("n", CInt(TBA_Expires_In_Minutes.Text), expiryDate)

            Case "Expires_At"
                ' Hour and Minute return unpadded integers, so 14:05 becomes "14:5:00" before
                ' CDate parses it; seconds are always set to zero.
                expiryDate = CDate(TBA_Expires_At_Date.SelectedDate & " " & Hour(TBA_Expires_At_Time.SelectedDate) & ":" & Minute(TBA_Expires_At_Time.SelectedDate) & ":00")
        End Select

        ' The member ID is ForUserID for user accounts and SecurityGroupID for both kinds of
        ' group. Any other MemberType matches no case, so nothing is saved, but the window still
        ' closes.
        Select Case Session("MemberType")
            Case "User Account"
                PasswordList.ModifyTimeBasedAccessPasswordList(Session("PasswordListACLID"), "User Account", Session("ForUserID"), Session("PasswordListID"), Session("PasswordList"), Session("SecurityGroupName"), expiryDate)

            Case "Active Directory Security Group"
                PasswordList.ModifyTimeBasedAccessPasswordList(Session("PasswordListACLID"), "Active Directory Security Group", Session("SecurityGroupID"), Session("PasswordListID"), Session("PasswordList"), Session("SecurityGroupName"), expiryDate)

            Case "Local Security Group"
                PasswordList.ModifyTimeBasedAccessPasswordList(Session("PasswordListACLID"), "Local Security Group", Session("SecurityGroupID"), Session("PasswordListID"), Session("PasswordList"), Session("SecurityGroupName"), expiryDate)

        End Select

        If Session("Delta Permissions Report") = True Then ' If we are generating a Delta Permissions Report
            ' Uses the ACL snapshot taken before the update as the earlier state.
            Call PasswordList.GenerateDeltaPermissionsReport(Session("PasswordListID"), "", Session("PasswordList"), "", perms, True)
        End If

        perms = Nothing

        ' Close the Window
        ' The fixed key "CloseWindow" means the script is registered only once per response.
        ScriptManager.RegisterStartupScript(Page, Me.GetType(), "CloseWindow", "CloseAndRebind();", True)

    End Sub
End Class
