' Runs the logout page: on its first load it applies branding, takes the user out of the
' application-wide active-user and last-activity lists, writes an audit entry, clears the session
' and its cookies, and may redirect to a SAML logout URL. DetermineSAMLLogoutURL reads UserID and
' BuildNo from the session, so Page_Load calls it before AbandonSession empties the session. When
' the session has already expired, no user is known. The audit then goes through
' AddAuditingSessionExpired with blank user fields, and no redirect follows. The page changes the
' shared lists in Application state under Application.Lock.
Imports System.Web
Imports System.Web.SessionState
Imports System.Data
Imports System.Data.OleDb
Imports System.Data.SQLite
Imports System.Configuration
Imports Telerik.Web.UI
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports Passwordstate

Partial Public Class loggedout
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' The logout work runs only on the first GET. A postback from this page, such as the login
        ' button, does not audit again or touch the session a second time.
        If Not Page.IsPostBack Then

            SystemSetting.QueryBrandedColors()

            Dim strCSS As String = Environment.NewLine & Common.ReturnCSSStyling()

            ' A custom background image from the session is appended as an extra style block after
            ' the standard CSS, stretched to cover the whole viewport.
            If Session("BackgroundFileName") IsNot Nothing AndAlso Session("BackgroundFileName") <> "" Then
                Dim BackgroundImageCSS As String = "<style type=""text/css"">body { background: url('/images/logos/" & Session("BackgroundFileName") & "') no-repeat center center fixed; -webkit-background-size: cover; -moz-background-size: cover; -o-background-size: cover; background-size: cover; }</style>"
                strCSS = strCSS & BackgroundImageCSS
            End If

            litHead.Text = strCSS

            If Request.QueryString("AuthTokenIssue") = "True" Then
                ' Don't need to do anything here as we used to in the past
            End If

            ' Under VB's late-bound comparison, a missing session value compares equal to an empty
            ' string. A page with no PageTitle therefore gets the default title.
            If Session("PageTitle") <> "" Then
                ' Session text is HTML-encoded before it reaches the page title and the dialog
                ' title label.
                Page.Title = HttpUtility.HtmlEncode(Session("PageTitle"))
            Else
                Page.Title = "Passwordstate"
            End If

            If Session("DialogTitle") <> "" Then
                DialogTitleLabel.Text = HttpUtility.HtmlEncode(Session("DialogTitle"))
            End If

            ' If several option rows come back, the last row wins. An empty DialogTitle resets all
            ' three branding labels to the default name.
            Dim dt As DataTable = SystemSetting.QueryCustomDialogOptions()
            For Each dr As DataRow In dt.Rows
                If dr("DialogTitle") <> "" Then
                    BrandingLabel1.Text = dr("DialogTitle")
                    BrandingLabel2.Text = dr("DialogTitle")
                    BrandingLabel3.Text = dr("DialogTitle")
                Else
                    BrandingLabel1.Text = "Passwordstate"
                    BrandingLabel2.Text = "Passwordstate"
                    BrandingLabel3.Text = "Passwordstate"
                End If
                ' The logo is replaced only when a file name is configured. Otherwise the image
                ' source from the markup stays in place.
                If dr("DialogLogoFileName") <> "" Then
                    Logo.Attributes("src") = "/images/logos/" & dr("DialogLogoFileName").ToString()
                End If
            Next
            dt.Dispose()

            ' Chooses which of the two logout panels is shown. Exactly one of them is visible.
            If Session("RemoteSiteLocationLogout") = "True" Then
                StandardLogout.Visible = False
                RemoteSiteLocationsLogout.Visible = True
            Else
                StandardLogout.Visible = True
                RemoteSiteLocationsLogout.Visible = False
            End If

            Dim strSAMLLogoutURL As String = ""
            ' A missing UserID counts as empty here too, so an expired session takes the
            ' automatic-logoff branch.
            If HttpContext.Current.Session("UserID") <> "" Then

                ' Add to kick user from Active User's collection, which need to be deleted if we logout, just in case the application pool is set up as a web garden, as this will cause user to not be able to login as it looks like user is already logged in.
                Dim UserList As List(Of String) = DirectCast(HttpContext.Current.Application("ActiveUsers"), List(Of String))
                If UserList IsNot Nothing Then
                    ' The list sits in Application state and is shared by all requests. Locking
                    ' serializes changes to this non-thread-safe List.
                    Application.Lock()
                    UserList.Remove(Session("UserID"))
                    Application.UnLock()
                End If

                ' Remove user for LastActiveSessionTime so they ARE pulled from the Javascript check that drives logging off Idle users
                Dim UserWithTimeStampList As List(Of String) = DirectCast(HttpContext.Current.Application("LastActiveSessionTime"), List(Of String))
                If UserWithTimeStampList IsNot Nothing Then
                    Application.Lock()
                    ' Each entry starts with its UserID, so only entries whose UserID is followed by
                    ' the end or a separator are removed, not other users' entries that contain it.
                    Dim strUserID As String = Session("UserID")
                    ' Example: for UserID "jsmith", the entries "jsmith" and "jsmith;12:00" are
                    ' removed, because the next character is missing or is not a letter or digit.
                    ' The entry "jsmith2;12:00" stays, because '2' is a digit.
                    UserWithTimeStampList.RemoveAll(Function(x) x.StartsWith(strUserID, StringComparison.Ordinal) AndAlso (x.Length = strUserID.Length OrElse Not Char.IsLetterOrDigit(x, strUserID.Length)))
                    Application.UnLock()
                End If

                ' Must run before AbandonSession, because it reads BuildNo from the session.
                strSAMLLogoutURL = DetermineSAMLLogoutURL(HttpContext.Current.Session("UserID"))
                Audit.AddAuditing("Logged Off Manually", "Manual logoff for UserID '" & HttpContext.Current.Session("UserID") & "' from the IP Address '" & Common.GetIPAddress() & "'.", 0, 0)
            Else
                ' With an empty UserID the function always returns an empty string, so an expired
                ' session never triggers the redirect below.
                strSAMLLogoutURL = DetermineSAMLLogoutURL("")
                AddAuditingSessionExpired("Logged Off Automatically", "Automatic logoff for user from the IP Address '" & HttpContext.Current.Request.UserHostAddress & "'. Reporting of the actual user is not possible, due to expired session. The Client IP Address may also not be accurate if using Proxy Servers or Load Balancers.")
            End If

            ' Called after auditing, because the manual-logoff audit text reads UserID from the
            ' session.
            AbandonSession()

            If strSAMLLogoutURL <> "" Then
                ' The user is sent to the configured logout URL only when DetermineSAMLLogoutURL
                ' kept it.
                Response.Redirect(strSAMLLogoutURL)
            End If

        End If
    End Sub


    ''' <summary>
    ''' Clears and abandons the session, then expires the session-ID and AuthToken cookies so the
    ''' browser drops them.
    ''' </summary>
    Public Sub AbandonSession()  ' Improved version

        ' Example taken from here: http://support.microsoft.com/kb/899918

        Session.Clear()    ' Added in V8.2
        Session.Abandon()
        Session.RemoveAll()    ' Added in V8.2

        ' Response.Cookies creates a cookie when it is indexed. Checking Request first means only
        ' cookies the browser actually sent are overwritten.
        If Request.Cookies("ASP.NET_SessionId") IsNot Nothing Then
            Response.Cookies("ASP.NET_SessionId").Value = String.Empty
            ' An expiry date in the past tells the browser to delete the cookie at once. The value
            ' is also blanked.
            Response.Cookies("ASP.NET_SessionId").Expires = DateTime.Now.AddMonths(-20)
        End If

        If Request.Cookies("AuthToken") IsNot Nothing Then
            Response.Cookies("AuthToken").Value = String.Empty
            Response.Cookies("AuthToken").Expires = DateTime.Now.AddMonths(-20)
        End If

    End Sub


    Public Sub LegacyAbandonSession()

    End Sub


    ''' <summary>
    ''' Returns the SAML logout URL for the user, or an empty string. A URL comes back only when the
    ''' build is 8806 or later, a URL is configured, and the user's effective authentication value
    ''' is exactly "19". The effective value comes from the user's account, or from the last
    ''' matching account policy. A value of "-1" is replaced by the system-wide option.
    ''' </summary>
    Public Shared Function DetermineSAMLLogoutURL(ByVal UserID As String) As String

        Dim strSQL As String = ""
        Dim strSAMLLogoutURL As String = ""
        Dim blnIsPassiveNode As Boolean = False

        ' CInt of a missing session value gives 0, so an empty session falls below the threshold
        ' and returns "".
        If CInt(HttpContext.Current.Session("BuildNo")) >= 8806 Then

            Dim AuthenticationOption As String = ""
            Dim AuthenticationValue As String = ""

            ' Both "true" and "active" count as a passive node. Any other value counts as the
            ' primary node.
            If ConfigurationManager.AppSettings("PassiveNode").ToString().ToLower() = "true" Then
                blnIsPassiveNode = True  ' There are only a subset of databases where Passive Node is running, so run a different check to see if the AppSetting is set or not
            ElseIf ConfigurationManager.AppSettings("PassiveNode").ToString().ToLower() = "active" Then
                blnIsPassiveNode = True
            Else
                blnIsPassiveNode = False
            End If

            ' Get the default authentication option from the system first, in case the user doesn't have one specifically set
            Using conn As OleDbConnection = New OleDbConnection("Provider=SQLNCLI11;" & ConfigurationManager.ConnectionStrings("PasswordstateConnectionString").ConnectionString)

                conn.Open()

                strSQL = "SELECT AuthenticationOption, BuildNo, SAMLLogoutURL, HASAMLLogoutURL FROM [SystemSettings] "
                Dim Command As OleDbCommand = New OleDbCommand(strSQL, conn)
                Dim Reader As OleDbDataReader = Command.ExecuteReader()

                If Reader.HasRows Then
                    ' The settings table is read row by row, so the last row's values are kept.
                    Do While Reader.Read()
                        AuthenticationOption = Reader("AuthenticationOption").ToString()
                        If blnIsPassiveNode = False Then
                            strSAMLLogoutURL = Reader("SAMLLogoutURL").ToString()
                        Else
                            ' On a passive node the HA URL takes precedence. The standard URL is
                            ' the fallback when the HA URL is blank.
                            If Reader("HASAMLLogoutURL").ToString() <> "" Then
                                strSAMLLogoutURL = Reader("HASAMLLogoutURL").ToString()
                            Else
                                strSAMLLogoutURL = Reader("SAMLLogoutURL").ToString()
                            End If
                        End If
                    Loop
                End If

                Reader.Dispose()
                Command.Dispose()

            End Using

            If strSAMLLogoutURL <> "" Then

                If UserID <> "" Then

                    Dim dtUsers As New DataTable
                    dtUsers.Columns.Add("UserID")
                    dtUsers.Columns.Add("FirstName")
                    dtUsers.Columns.Add("Surname")
                    dtUsers.Columns.Add("EmailAddress")
                    dtUsers.Columns.Add("AuthenticationValue")
                    dtUsers.Columns.Add("AuthenticationOption")
                    dtUsers.Columns.Add("Enabled").DataType = GetType(Boolean)

                    ' Determine the user's authentication option value, in case it's the default setting, which may contain different values
                    Using conn As OleDbConnection = New OleDbConnection("Provider=SQLNCLI11;" & ConfigurationManager.ConnectionStrings("PasswordstateConnectionString").ConnectionString)

                        conn.Open()

                        strSQL = "SELECT UserAccounts.UserID, UserAccounts.FirstName, UserAccounts.Surname, UserAccounts.EmailAddress, UserAccounts.AuthenticationOption, UserAccounts.Enabled "
                        strSQL = strSQL & "FROM [UserAccounts] "
                        strSQL = strSQL & "WHERE (UserAccounts.UserID = ?) "

                        Dim Command As OleDbCommand = New OleDbCommand(strSQL, conn)
                        Command.Parameters.AddWithValue("UserID", UserID)

                        Dim Reader As OleDbDataReader = Command.ExecuteReader()

                        If Reader.HasRows Then
                            Do While Reader.Read()
                                ' A user option of "-1" defers to the system default read above.
                                ' Any other value is kept as the user's own.
                                If Reader("AuthenticationOption").ToString() = "-1" Then
                                    AuthenticationValue = AuthenticationOption
                                Else
                                    AuthenticationValue = Reader("AuthenticationOption").ToString()
                                End If
                                ' The user's authentication value goes into the
                                ' AuthenticationValue column. AuthenticationOption is filled with
                                ' an empty string.
                                dtUsers.Rows.Add(Reader("UserID").ToString(), Reader("FirstName").ToString(), Reader("Surname").ToString(), Reader("EmailAddress"), AuthenticationValue, "", Reader("Enabled"))
                            Loop
                        End If

                        Reader.Dispose()
                        Command.Dispose()

                    End Using

                    Dim AccountPolicies As New DataTable
                    AccountPolicies.Columns.Add("UserID")
                    AccountPolicies.Columns.Add("AuthenticationValue")

                    Using conn As OleDbConnection = New OleDbConnection("Provider=SQLNCLI11;" & ConfigurationManager.ConnectionStrings("PasswordstateConnectionString").ConnectionString)

                        conn.Open()

                        ' The three UNION ALL branches collect enabled policies that have an
                        ' authentication option. They are: policies granted to the user directly,
                        ' policies granted through a security group the user belongs to, and
                        ' global policies (ACL UserID '0' and SecurityGroupID 0). The global
                        ' branch cross-joins every user account, which is why rows are later
                        ' matched on UserID.
                        strSQL = "SELECT UserAccounts.UserID, UserAccounts.FirstName, UserAccounts.Surname, UserAccountPolicies.AuthenticationOption, UserAccountPolicies.OrderIndex "
                        strSQL = strSQL & "FROM [UserAccountPolicies] "
                        strSQL = strSQL & "LEFT OUTER JOIN [UserAccountPoliciesACL] ON UserAccountPoliciesACL.UserAccountPolicyID = UserAccountPolicies.UserAccountPolicyID "
                        strSQL = strSQL & "INNER JOIN [UserAccounts] ON UserAccounts.UserID = UserAccountPoliciesACL.UserID "
                        strSQL = strSQL & "WHERE (UserAccountPolicies.Enabled = 1) AND (UserAccountPolicies.AuthenticationOption <> '') AND (UserAccounts.UserID = ?) "
                        strSQL = strSQL & "UNION ALL "
                        strSQL = strSQL & "SELECT UserAccounts.UserID, UserAccounts.FirstName, UserAccounts.Surname, UserAccountPolicies.AuthenticationOption, UserAccountPolicies.OrderIndex "
                        strSQL = strSQL & "FROM [UserAccountPolicies] "
                        strSQL = strSQL & "LEFT OUTER JOIN [UserAccountPoliciesACL] ON UserAccountPoliciesACL.UserAccountPolicyID = UserAccountPolicies.UserAccountPolicyID "
                        strSQL = strSQL & "LEFT OUTER JOIN SecurityGroupsMembership ON SecurityGroupsMembership.SecurityGroupID = UserAccountPoliciesACL.SecurityGroupID "
                        strSQL = strSQL & "INNER JOIN [UserAccounts] ON UserAccounts.UserID = SecurityGroupsMembership.UserID "
                        strSQL = strSQL & "WHERE (UserAccountPolicies.Enabled = 1) AND (UserAccountPolicies.AuthenticationOption <> '') AND (SecurityGroupsMembership.UserID = ?) "
                        strSQL = strSQL & "UNION ALL "
                        strSQL = strSQL & "SELECT UserAccounts.UserID, UserAccounts.FirstName, UserAccounts.Surname, UserAccountPolicies.AuthenticationOption, UserAccountPolicies.OrderIndex "
                        strSQL = strSQL & "FROM [UserAccounts], [UserAccountPolicies] "
                        strSQL = strSQL & "INNER JOIN [UserAccountPoliciesACL] ON UserAccountPoliciesACL.UserAccountPolicyID = UserAccountPolicies.UserAccountPolicyID "
                        strSQL = strSQL & "WHERE (UserAccountPolicies.Enabled = 1) AND (UserAccountPolicies.AuthenticationOption <> '') AND (UserAccountPoliciesACL.UserID = '0') AND (UserAccountPoliciesACL.SecurityGroupID = 0) "
                        strSQL = strSQL & "ORDER BY UserAccountPolicies.OrderIndex"


                        Dim Command As OleDbCommand = New OleDbCommand(strSQL, conn)
                        ' OleDb binds parameters by position, so the two identically named values
                        ' fill the two '?' placeholders in order.
                        Command.Parameters.AddWithValue("UserID", UserID)
                        Command.Parameters.AddWithValue("UserID", UserID)

                        Dim Reader As OleDbDataReader = Command.ExecuteReader()

                        If Reader.HasRows Then
                            Do While Reader.Read()
                                ' Policy options of "-1" resolve to the system default, just as in
                                ' the user query.
                                If Reader("AuthenticationOption").ToString() = "-1" Then
                                    AuthenticationValue = AuthenticationOption
                                Else
                                    AuthenticationValue = Reader("AuthenticationOption").ToString()
                                End If
                                AccountPolicies.Rows.Add(Reader("UserID").ToString(), AuthenticationValue)
                            Loop
                        End If

                        Reader.Dispose()
                        Command.Dispose()

                        dtUsers.Dispose()
                        AccountPolicies.Dispose()

                    End Using

                    ' Rows are ordered by OrderIndex and the last match is assigned, so the
                    ' highest-ordered policy wins. Example: matching policies with OrderIndex 1
                    ' and 3 leave the value from index 3. With no policy rows, the user's own
                    ' resolved value is used instead.
                    If AccountPolicies.Rows.Count <> 0 Then
                        For Each UserRow In dtUsers.Rows
                            For Each AccountPolicyRow As DataRow In AccountPolicies.Rows
                                If UserRow("UserID") = AccountPolicyRow("UserID") Then
                                    AuthenticationValue = AccountPolicyRow("AuthenticationValue")
                                End If
                            Next
                        Next
                    Else
                        For Each UserRow In dtUsers.Rows
                            AuthenticationValue = UserRow("AuthenticationValue")
                        Next
                    End If

                End If

                ' Only the value "19" keeps the URL. Any other value, including "" when no user
                ' was found, clears it.
                If AuthenticationValue <> "19" Then
                    strSAMLLogoutURL = ""
                End If

            End If

        End If

        Return strSAMLLogoutURL

    End Function

    Protected Sub LoginButton_Click(sender As Object, e As EventArgs) Handles LoginButton.Click
        ' Registers a startup script, so the client-side LogBackIn() function runs when the
        ' postback response loads.
        Dim PopupString As String = "LogBackIn();"
        ScriptManager.RegisterStartupScript(Me, Me.GetType(), "myJavaScript", PopupString, True)
    End Sub


    ''' <summary>
    ''' Writes an audit row with empty UserID, FirstName and Surname, for use when the session no
    ''' longer identifies the user. A PassiveNode setting of exactly "false" writes to the SQL
    ''' Server Auditing table. Any other value writes to the HighAvailability.db SQLite file in
    ''' App_Data. Activity is cut to 50 characters and Description to 1000. Zero IDs are stored as
    ''' DBNull, and Platform is always 0.
    ''' </summary>
    Public Shared Sub AddAuditingSessionExpired(ByVal strActivity As String, ByVal strDescription As String, Optional ByVal intPasswordListID As Integer = 0, Optional ByVal intPasswordID As Integer = 0)

        Dim strSQL As String = ""
        Dim strHASetting As String = ""

        Dim PasswordListID As Object = Nothing
        Dim PasswordID As Object = Nothing

        Dim strClientIPAddress As String = ""

        ' System.Web.HttpContext.Current.Request.UserHostAddress - (This won't correctly identify the IP Address if behind a proxy server, using a load balancer, etc - http://www.4guysfromrolla.com/webtech/011109-1.shtml
        strClientIPAddress = HttpContext.Current.Request.UserHostAddress

        strHASetting = ConfigurationManager.AppSettings("PassiveNode").ToString().ToLower()

        ' Unlike DetermineSAMLLogoutURL, this branch tests only for "false". The value "active"
        ' therefore goes to the SQLite store as well.
        If strHASetting = "false" Then

            Dim conn As OleDbConnection = New OleDbConnection("Provider=SQLNCLI11;" & ConfigurationManager.ConnectionStrings("PasswordstateConnectionString").ConnectionString)

            strSQL = "INSERT INTO [Auditing] (AuditDate, UserID, FirstName, Surname, Activity, Description, IPAddress, PasswordListID, PasswordID, Platform) "
            strSQL = strSQL & "VALUES (?, ?, ?, ?, ?, ?, ?, ?, ?, ?)"

            ' The ten positional '?' placeholders are filled in the order the parameters are added
            ' below.
            Dim cmd As New OleDbCommand(strSQL, conn)

            cmd.Parameters.AddWithValue("AuditDate", Common.GetCurrentDateTime())
            cmd.Parameters.AddWithValue("UserID", "")
            cmd.Parameters.AddWithValue("FirstName", "")
            cmd.Parameters.AddWithValue("Surname", "")
            cmd.Parameters.AddWithValue("Activity", Left(strActivity, 50))
            cmd.Parameters.AddWithValue("Description", Left(strDescription, 1000))
            cmd.Parameters.AddWithValue("IPAddress", strClientIPAddress)

            ' Zero means the entry has no password list, so the column is stored as NULL rather
            ' than 0.
            If intPasswordListID <> 0 Then
                PasswordListID = intPasswordListID
            Else
                PasswordListID = DBNull.Value
            End If

            If intPasswordID <> 0 Then
                PasswordID = intPasswordID
            Else
                PasswordID = DBNull.Value
            End If

            cmd.Parameters.AddWithValue("PasswordListID", PasswordListID)
            cmd.Parameters.AddWithValue("PasswordID", PasswordID)
            cmd.Parameters.AddWithValue("Platform", 0)

            ' Finally closes and disposes the connection and command even when the insert fails.
            ' The exception still reaches the caller.
            Try
                conn.Open()
                cmd.ExecuteNonQuery()
            Finally
                conn.Close()

                cmd.Dispose()
                conn.Dispose()
            End Try

        Else

            '  Auditing Table

            Dim conn As New SQLiteConnection("data source=" & HttpContext.Current.Server.MapPath("~/App_Data/HighAvailability.db"))

            strSQL = "INSERT INTO [Auditing] (AuditDate, UserID, FirstName, Surname, Activity, Description, IPAddress, PasswordListID, PasswordID, Platform) "
            strSQL = strSQL & "VALUES (?, ?, ?, ?, ?, ?, ?, ?, ?, ?)"

            Dim cmd As New SQLiteCommand(conn)
            cmd.CommandText = strSQL

            cmd.Parameters.AddWithValue("AuditDate", Common.GetCurrentDateTime())
            cmd.Parameters.AddWithValue("UserID", "")
            cmd.Parameters.AddWithValue("FirstName", "")
            cmd.Parameters.AddWithValue("Surname", "")
            cmd.Parameters.AddWithValue("Activity", Left(strActivity, 50))
            cmd.Parameters.AddWithValue("Description", Left(strDescription, 1000))
            cmd.Parameters.AddWithValue("IPAddress", strClientIPAddress)

            If intPasswordListID <> 0 Then
                PasswordListID = intPasswordListID
            Else
                PasswordListID = DBNull.Value
            End If

            If intPasswordID <> 0 Then
                PasswordID = intPasswordID
            Else
                PasswordID = DBNull.Value
            End If

            cmd.Parameters.AddWithValue("PasswordListID", PasswordListID)
            cmd.Parameters.AddWithValue("PasswordID", PasswordID)
            cmd.Parameters.AddWithValue("Platform", 0)

            Try
                conn.Open()
                ' ExecuteScalar runs the INSERT. Its return value is not used.
                cmd.ExecuteScalar()
            Finally
                conn.Close()

                cmd.Dispose()
                conn.Dispose()
            End Try

        End If


    End Sub

End Class
