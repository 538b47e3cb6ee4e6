Namespace Passwordstate

    Public Class PasswordList

        ' Runs Sql on the site's database with Values as @p0, @p1, ...
        Private Shared Function Query(Sql As String, ParamArray Values() As Object) As DataTable
            ' The provider name stored with the "Database" connection string selects the factory,
            ' so the configuration decides which database client is used.
            Dim setting = Configuration.ConfigurationManager.ConnectionStrings("Database")
            Dim data As New DataTable
            Using conn = DbProviderFactories.GetFactory(setting.ProviderName).CreateConnection()
                conn.ConnectionString = setting.ConnectionString
                conn.Open()
                Dim cmd = conn.CreateCommand()
                cmd.CommandText = Sql
                ' Values bind by position: the value at index i becomes @p<i>, so the placeholders
                ' in Sql must count up from @p0 in the order the values are passed.
                For i = 0 To Values.Length - 1
                    Dim p = cmd.CreateParameter()
                    p.ParameterName = "@p" & i
                    p.Value = Values(i)
                    cmd.Parameters.Add(p)
                Next
                ' INSERT and UPDATE statements return no rows, so for them the table comes back
                ' empty. The Using block closes the connection once the reader has been loaded.
                data.Load(cmd.ExecuteReader())
            End Using
            Return data
        End Function

        Private Shared Sub Audit(PasswordListID As Integer, Activity As String, Description As String)
            ' There is no column list, so the values must follow the table's column order: NULL
            ' first, then time, session user, list, activity and description.
            Query("INSERT INTO Auditing VALUES (NULL, @p0, @p1, @p2, @p3, @p4)", Common.GetCurrentDateTime, HttpContext.Current.Session("UserID"), PasswordListID, Activity, Description)
        End Sub

        Public Shared Function QueryPasswordLists(PasswordListID As Integer) As DataTable
            Return Query("SELECT * FROM PasswordLists WHERE PasswordListID = @p0", PasswordListID)
        End Function

        Public Shared Function QueryPasswordListsACL(PasswordListID As Integer) As DataTable
            Return Query("SELECT * FROM PasswordListsACL WHERE PasswordListID = @p0", PasswordListID)
        End Function

        ' A User Account entry is found by its user, a group's by its SecurityGroupID.
        Public Shared Sub ModifyTimeBasedAccessPasswordList(PasswordListACLID As Integer, MemberType As String, MemberID As String, PasswordListID As Integer, PasswordList As String, SecurityGroupName As String, ExpiryDate As String)
            ' Only the exact text "User Account" matches on UserID, and every other MemberType
            ' matches on SecurityGroupID. MemberType is also a filter, so an unknown type updates
            ' no rows. An empty ExpiryDate is stored as NULL, meaning it never expires. Any other
            ' value is parsed by CDate in the current culture and throws if it cannot be parsed.
            Query("UPDATE PasswordListsACL SET ExpiryDate = @p0 WHERE PasswordListID = @p1 AND MemberType = @p2 AND " & If(MemberType = "User Account", "UserID", "SecurityGroupID") & " = @p3",
                  If(ExpiryDate = "", DBNull.Value, CDate(ExpiryDate)), PasswordListID, MemberType, MemberID)
            ' The description is the values joined with spaces, so an empty group name leaves a
            ' double space, e.g. "Desktops User Account u2  expires never". This audit row is
            ' written even when no row was updated.
            Audit(PasswordListID, "Modify Time Based Access", String.Join(" ", PasswordList, MemberType, MemberID, SecurityGroupName, "expires", If(ExpiryDate = "", "never", ExpiryDate)))
        End Sub

        ' Records each permission entry whose expiry differs from the one read before the change.
        Public Shared Sub GenerateDeltaPermissionsReport(PasswordListID As Integer, FolderID As String, PasswordList As String, FolderName As String, PermissionsBefore As DataTable, PasswordListReport As Boolean)
            Dim report As String = PasswordList & ":"
            ' PermissionsBefore must be read with QueryPasswordListsACL before the change. Rows
            ' are paired by ID, e.g. the filter "ID = 3", so an entry that exists on only one side
            ' is never reported.
            For Each row As DataRow In QueryPasswordListsACL(PasswordListID).Rows
                For Each before As DataRow In PermissionsBefore.Select("ID = " & row("ID"))
                    ' Both expiries are compared as text, and NULL becomes "", so a cleared expiry
                    ' appears as "<old> -> ".
                    Dim was As String = before("ExpiryDate").ToString(), now As String = row("ExpiryDate").ToString()
                    If was <> now Then report &= " Entry " & row("ID") & " (" & row("MemberType") & "): " & was & " -> " & now & ";"
                Next
            Next
            ' An audit row is written even when nothing changed, and then its description is just
            ' the list name and a colon.
            Audit(PasswordListID, "Delta Permissions Report", report)
        End Sub

    End Class

End Namespace
