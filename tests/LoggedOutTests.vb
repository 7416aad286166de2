Imports System.Net
Imports System.Net.Http
Imports System.Text.RegularExpressions
Imports Xunit

''' <summary>
''' xUnit makes a new instance per test, but the collection shares one Sites fixture, so the three
''' servers start only once for the whole class.
''' </summary>
<Collection("Sites")>
Public Class LoggedOutTests

    Private Const LogoutURL As String = "https://idp.example/logout"
    Private ReadOnly Sites As Sites

    Public Sub New(sites As Sites)
        Me.Sites = sites
        ' Every test starts with both database files of all three sites rebuilt from the schema,
        ' which the exact audit counts below depend on.
        sites.Reset()
    End Sub

    Private Shared Function Audits(site As Site, db As String) As List(Of Object())
        ' The asserts compare whole rows by position, so this column order must match the expected
        ' arrays.
        Return site.Query(db, "SELECT Activity, UserID, FirstName, Surname, IPAddress, PasswordListID, PasswordID FROM [Auditing]")
    End Function

    ''' <summary>Gives the user jsmith the account option and the system the SAML logout addresses.</summary>
    Private Shared Sub SetUpSAML(site As Site, accountOption As String, Optional systemOption As String = "0", Optional haLogoutURL As String = "")
        ' The values bind to the "?" marks in order; the update has no WHERE, so it sets every
        ' settings row.
        site.Query("Database.db", "UPDATE [SystemSettings] SET AuthenticationOption = ?, SAMLLogoutURL = ?, HASAMLLogoutURL = ?", systemOption, LogoutURL, haLogoutURL)
        site.Query("Database.db", "INSERT INTO [UserAccounts] (UserID, AuthenticationOption) VALUES ('jsmith', ?)", accountOption)
    End Sub

    ''' <summary>Signs jsmith out and returns where the page sends the browser, or "".</summary>
    Private Shared Function SignOutLocation(site As Site, Optional buildNo As String = "8806") As String
        ' Signs in with build 8806 unless told otherwise, then loads the page with that session's
        ' cookie.
        Dim response As HttpResponseMessage = site.GetPage("/loggedout.aspx", site.SignIn("UserID=jsmith&BuildNo=" & buildNo))
        ' The client never follows redirects, so a redirect shows here as the Location header; no
        ' header means the page rendered.
        Return If(response.Headers.Location Is Nothing, "", response.Headers.Location.ToString())
    End Function

    ''' <summary>
    ''' Names the cookies the response deletes: an empty value and an expiry already past. For
    ''' "AuthToken=; expires=&lt;past&gt;; path=/" the first segment "AuthToken=" ends with "=", so
    ''' "AuthToken" is returned; "a=b; expires=..." is skipped.
    ''' </summary>
    Private Shared Function ExpiredCookies(response As HttpResponseMessage) As List(Of String)
        Dim names As New List(Of String)
        Dim setCookies As IEnumerable(Of String) = Nothing
        If response.Headers.TryGetValues("Set-Cookie", setCookies) Then
            For Each setCookie As String In setCookies
                Dim expiry As Match = Regex.Match(setCookie, "expires=([^;]+)", RegexOptions.IgnoreCase)
                If setCookie.Split(";"c)(0).EndsWith("=") AndAlso expiry.Success AndAlso DateTime.Parse(expiry.Groups(1).Value) < DateTime.Now Then
                    names.Add(setCookie.Split("="c)(0))
                End If
            Next
        End If
        Return names
    End Function

    <Fact>
    Public Sub ExpiredSessionShowsTheStandardPanelWithTheDefaultTitleAndAuditsTheAutomaticLogoff()
        Dim site As Site = Sites("false")
        Dim response As HttpResponseMessage = site.GetPage("/loggedout.aspx")
        ' No cookie is sent, so the page sees a session with no signed-in user.
        Dim html As String = Site.Body(response)

        Assert.Equal(HttpStatusCode.OK, response.StatusCode)
        Assert.Contains("Session Logged Out", html)
        Assert.Contains("id=""StandardLogout""", html)
        Assert.DoesNotContain("id=""RemoteSiteLocationsLogout""", html)
        ' The default title is also the default name in the three branding labels.
        Dim title As String = Regex.Match(html, "<title>\s*(\S+)\s*</title>").Groups(1).Value
        ' Without this guard a missed title match would make the label checks look for empty
        ' spans.
        Assert.NotEqual("", title)
        For Each label As String In {"BrandingLabel1", "BrandingLabel2", "BrandingLabel3"}
            Assert.Contains("<span id=""" & label & """>" & title & "</span>", html)
        Next
        Dim rows As List(Of Object()) = Audits(site, "Database.db")
        Assert.Single(rows)
        ' The user fields are empty as no one signed in, the address is loopback as the client
        ' connects directly, and both IDs are NULL because Audit stores NULL for zero IDs.
        Assert.Equal({"Logged Off Automatically", "", "", "", "127.0.0.1", DBNull.Value, DBNull.Value}, rows(0))
        ' PassiveNode "false" sends audits to the main database only.
        Assert.Empty(Audits(site, "HighAvailability.db"))
    End Sub

    <Fact>
    Public Sub SignOutRemovesTheUserFromTheApplicationAuditsAbandonsTheSessionAndExpiresItsCookies()
        Dim site As Site = Sites("false")
        ' The ActiveUsers and LastActiveSessionTime values become application lists; the jsmith2
        ' entry checks that removal matches the whole user name before "|", not a prefix of it.
        Dim cookie As String = site.SignIn("UserID=jsmith&FirstName=John&Surname=Smith&ActiveUsers=jsmith,adoe&LastActiveSessionTime=jsmith|10:00,adoe|10:05,jsmith2|10:07")
        Dim request As New HttpRequestMessage(HttpMethod.Get, "/loggedout.aspx")
        request.Headers.Add("Cookie", cookie & "; AuthToken=token")
        ' GetIPAddress takes the first address of this header, so that one is audited.
        request.Headers.Add("X-Forwarded-For", "198.51.100.7, 10.1.1.1")
        Dim response As HttpResponseMessage = site.Send(request)

        Assert.Equal(HttpStatusCode.OK, response.StatusCode)
        ' Sorted, as the order of Set-Cookie headers is not fixed.
        Assert.Equal({"ASP.NET_SessionId", "AuthToken"}, ExpiredCookies(response).OrderBy(Function(name) name))
        ' Reusing the old cookie shows the session was abandoned (empty UserID) and that only
        ' jsmith's entries left both lists.
        Assert.Equal("UserID=;ActiveUsers=adoe;LastActiveSessionTime=adoe|10:05,jsmith2|10:07", Site.Body(site.GetPage("/session.axd", cookie)))
        Dim rows As List(Of Object()) = Audits(site, "Database.db")
        Assert.Single(rows)
        Assert.Equal({"Logged Off Manually", "jsmith", "John", "Smith", "198.51.100.7", DBNull.Value, DBNull.Value}, rows(0))
    End Sub

    <Fact>
    Public Sub CookiesAreExpiredOnlyWhenTheBrowserSentThem()
        Dim site As Site = Sites("false")
        ' A signed-in request sends the session cookie, so only that cookie is expired; the
        ' request below sends none and nothing is expired.
        Assert.Equal({"ASP.NET_SessionId"}, ExpiredCookies(site.GetPage("/loggedout.aspx", site.SignIn("UserID=jsmith"))))
        Assert.Empty(ExpiredCookies(site.GetPage("/loggedout.aspx")))
    End Sub

    <Fact>
    Public Sub SignOutOfASAMLUserRedirectsToTheLogoutURL()
        Dim site As Site = Sites("false")
        SetUpSAML(site, "19")
        ' Account option "19" with build 8806 and a logout URL set makes the page redirect to that
        ' URL.
        Assert.Equal(LogoutURL, SignOutLocation(site))
        ' The redirect still writes its one audit row.
        Assert.Single(Audits(site, "Database.db"))
    End Sub

    <Fact>
    Public Sub NoRedirectBelowBuild8806OrWithoutALogoutURL()
        Dim site As Site = Sites("false")
        SetUpSAML(site, "19")
        ' Build 8805 gives no redirect even with the SAML setup in place.
        Assert.Equal("", SignOutLocation(site, "8805"))
        site.Query("Database.db", "UPDATE [SystemSettings] SET SAMLLogoutURL = ''")
        ' An empty SAMLLogoutURL also gives no redirect at build 8806.
        Assert.Equal("", SignOutLocation(site))
    End Sub

    ''' <summary>
    ''' Each policy is "kind:option:OrderIndex", kind being direct, group, everyone or disabled (a
    ''' direct one that is not enabled). The system option is "19".
    ''' </summary>
    <Theory>
    <InlineData("-1", "", True)>
    <InlineData("0", "", False)>
    <InlineData("0", "direct:19:1", True)>
    <InlineData("0", "group:19:1", True)>
    <InlineData("0", "everyone:19:1", True)>
    <InlineData("0", "disabled:19:1", False)>
    <InlineData("19", "direct:5:1", False)>
    <InlineData("0", "direct:-1:1", True)>
    <InlineData("0", "direct:19:2,group:5:1", True)>
    <InlineData("0", "direct:19:1,group:5:2", False)>
    Public Sub TheAuthenticationOptionResolvesFromTheAccountTheDefaultAndTheHighestPolicy(accountOption As String, policies As String, redirects As Boolean)
        Dim site As Site = Sites("false")
        ' System option "19" is what an account or policy of "-1" falls back to in the cases
        ' above.
        SetUpSAML(site, accountOption, "19")
        ' A second account with option "0" checks that the page picks jsmith's row, not any row.
        site.Query("Database.db", "INSERT INTO [UserAccounts] (UserID, AuthenticationOption) VALUES ('adoe', '0')")
        ' jsmith is in group 7, so "group" policies reach him through membership.
        site.Query("Database.db", "INSERT INTO [SecurityGroupsMembership] (SecurityGroupID, UserID) VALUES (7, 'jsmith')")
        Dim id As Integer = 0
        For Each policy As String In policies.Split({","c}, StringSplitOptions.RemoveEmptyEntries)
            Dim parts As String() = policy.Split(":"c)
            id += 1
            ' Each policy gets its own ID, which its ACL row below refers to; only "disabled"
            ' stores Enabled false.
            site.Query("Database.db", "INSERT INTO [UserAccountPolicies] (UserAccountPolicyID, AuthenticationOption, OrderIndex, Enabled) VALUES (?, ?, ?, ?)", id, parts(1), CInt(parts(2)), parts(0) <> "disabled")
            ' Group policies match by SecurityGroupID 7 with an empty user, "everyone" uses user
            ' "0", and direct or disabled ones name jsmith.
            Dim aclUser As String = If(parts(0) = "group", "", If(parts(0) = "everyone", "0", "jsmith"))
            site.Query("Database.db", "INSERT INTO [UserAccountPoliciesACL] (UserAccountPolicyID, UserID, SecurityGroupID) VALUES (?, ?, ?)", id, aclUser, If(parts(0) = "group", 7, 0))
        Next
        ' The higher OrderIndex wins: "direct:19:2,group:5:1" redirects while
        ' "direct:19:1,group:5:2" does not, and a policy of 5 overrides account option "19".
        Assert.Equal(If(redirects, LogoutURL, ""), SignOutLocation(site))
    End Sub

    <Theory>
    <InlineData("true", "https://ha.example/logout", "https://ha.example/logout")>
    <InlineData("active", "", LogoutURL)>
    Public Sub APassiveNodePrefersTheHALogoutURL(passiveNode As String, haLogoutURL As String, expected As String)
        ' "true" with an HA URL expects the HA URL; "active" with none expects the main logout
        ' URL.
        Dim site As Site = Sites(passiveNode)
        SetUpSAML(site, "19", haLogoutURL:=haLogoutURL)
        Assert.Equal(expected, SignOutLocation(site))
    End Sub

    <Fact>
    Public Sub APassiveNodeAuditsToTheHighAvailabilityFile()
        ' The passive site gets no cookie, so it audits an automatic logoff, and only to
        ' HighAvailability.db.
        Dim passive As Site = Sites("true")
        passive.GetPage("/loggedout.aspx")
        Assert.Equal("Logged Off Automatically", Audits(passive, "HighAvailability.db").Single()(0))
        Assert.Empty(Audits(passive, "Database.db"))

        ' Audit compares PassiveNode to "false" alone, so "active" also writes to
        ' HighAvailability.db.
        Dim active As Site = Sites("active")
        active.GetPage("/loggedout.aspx", active.SignIn("UserID=jsmith&FirstName=John&Surname=Smith"))
        Assert.Equal({"Logged Off Manually", "jsmith", "John", "Smith", "127.0.0.1", DBNull.Value, DBNull.Value}, Audits(active, "HighAvailability.db").Single())
        Assert.Empty(Audits(active, "Database.db"))
    End Sub

    <Fact>
    Public Sub BrandingReachesTheHeadTitlesLabelsAndLogo()
        Dim site As Site = Sites("false")
        ' Branding taken from the database, as opposed to the session values set below.
        site.Query("Database.db", "UPDATE [SystemSettings] SET BaseColor = '#123456', DialogTitle = 'Vault', DialogLogoFileName = 'vault.png'")
        ' The session titles hold markup so the asserts can check that the page encodes them.
        Dim html As String = Site.Body(site.GetPage("/loggedout.aspx", site.SignIn("BackgroundFileName=bg.jpg&PageTitle=<b>Page</b>&DialogTitle=<i>Dialog</i>")))

        ' This block is the one built by Common.ReturnCSSStyling.
        Assert.Contains(".BaseColor { background-color: #123456; }", html)
        Assert.Contains("body { background: url('/images/logos/bg.jpg')", html)
        ' The page title comes from the session and is HTML-encoded.
        Assert.Matches("<title>\s*&lt;b&gt;Page&lt;/b&gt;\s*</title>", html)
        Assert.Contains("<span id=""DialogTitleLabel"">&lt;i&gt;Dialog&lt;/i&gt;</span>", html)
        For Each label As String In {"BrandingLabel1", "BrandingLabel2", "BrandingLabel3"}
            ' The branding labels use DialogTitle from the settings table, not the session's
            ' DialogTitle.
            Assert.Contains("<span id=""" & label & """>Vault</span>", html)
        Next
        Assert.Contains("<img src=""/images/logos/vault.png"" id=""Logo""", html)
    End Sub

    <Fact>
    Public Sub RemoteSiteLocationsLogoutShowsTheLicencePanelInstead()
        Dim site As Site = Sites("false")
        ' This session flag switches the page from the standard panel to the licence panel.
        Dim html As String = Site.Body(site.GetPage("/loggedout.aspx", site.SignIn("RemoteSiteLocationLogout=True")))
        Assert.Contains("id=""RemoteSiteLocationsLogout""", html)
        Assert.DoesNotContain("id=""StandardLogout""", html)
    End Sub

    <Fact>
    Public Sub LogBackInRegistersTheScriptWithoutAuditingOrRedirectingAgain()
        Dim site As Site = Sites("false")
        Dim form As New Dictionary(Of String, String)
        ' A first GET supplies the hidden fields (view state and the like), so the POST below is a
        ' valid postback; values are HTML-decoded because they come from attributes.
        For Each hidden As Match In Regex.Matches(Site.Body(site.GetPage("/loggedout.aspx")), "<input type=""hidden"" name=""([^""]+)"" id=""[^""]*"" value=""([^""]*)""")
            form(hidden.Groups(1).Value) = WebUtility.HtmlDecode(hidden.Groups(2).Value)
        Next
        ' Naming LoginButton as the event target raises its click on the postback.
        form("__EVENTTARGET") = "LoginButton"
        ' A signed-in SAML session that a first visit would audit and redirect.
        SetUpSAML(site, "19")
        Dim request As New HttpRequestMessage(HttpMethod.Post, "/loggedout.aspx") With {.Content = New FormUrlEncodedContent(form)}
        ' A SAML user at build 8806 would be redirected on a first visit.
        request.Headers.Add("Cookie", site.SignIn("UserID=jsmith&BuildNo=8806"))
        Dim response As HttpResponseMessage = site.Send(request)

        ' OK instead of a redirect shows the postback skips the sign-out path.
        Assert.Equal(HttpStatusCode.OK, response.StatusCode)
        Assert.Contains("LogBackIn();", Site.Body(response))
        ' The single row comes from the first GET; the postback added none.
        Assert.Single(Audits(site, "Database.db"))
    End Sub

End Class
