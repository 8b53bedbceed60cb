' Drives the launch page through the example caller on the site that start.sh started,
' with the key and the connection string of src/web.config.
Public Class LaunchTests

    ''' <summary>
    ''' Four levels up from a build folder such as tests/bin/Debug/&lt;framework&gt; is the
    ''' repository root, so the site's own web.config is read.
    ''' </summary>
    Shared ReadOnly Config As XDocument = XDocument.Load(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "src", "web.config"))
    ''' <summary>
    ''' The XML axes take the first add element under connectionStrings; later ones are ignored.
    ''' </summary>
    Shared ReadOnly ConnectionString As String = Config...<connectionStrings>.<add>.@connectionString
    ''' <summary>
    ''' Likewise the first appSettings value; it decrypts only while that entry is the AESKey one.
    ''' </summary>
    Shared ReadOnly Key As Byte() = Convert.FromBase64String(Config...<appSettings>.<add>.@value)
    Const Site As String = "http://127.0.0.1:8080"

    ''' <summary>
    ''' The cookie container keeps the session cookie, so setsession, the page it redirects to and
    ''' later loads in a test share one session.
    ''' </summary>
    ReadOnly Client As New HttpClient(New HttpClientHandler With {.CookieContainer = New CookieContainer()})
    ''' <summary>
    ''' Eight hex characters added to names, tree paths and URLs so each test finds only its own
    ''' rows.
    ''' </summary>
    ReadOnly Unique As String = Guid.NewGuid().ToString("N").Substring(0, 8)

    Function Scalar(Sql As String, ParamArray Values As Object()) As Object
        Using conn As New NpgsqlConnection(ConnectionString)
            conn.Open()
            Using cmd As New NpgsqlCommand(Sql, conn)
                For i As Integer = 0 To Values.Length - 1
                    ' Values bind in order to @p0, @p1 and so on; Nothing is sent as NULL.
                    cmd.Parameters.AddWithValue("p" & i, If(Values(i), DBNull.Value))
                Next
                Return cmd.ExecuteScalar()
            End Using
        End Using
    End Function

    Function AddHost(Name As String, Title As String, HostType As String, ConnectionType As String) As Integer
        ' HostType fills both HostType and OperatingSystem, the port is fixed at 22, and only the
        ' name gets the suffix.
        Return Scalar("INSERT INTO Hosts (HostName, HostTitle, HostType, OperatingSystem, RemoteConnectionType, RemoteConnectionPortNumber) VALUES (@p0, @p1, @p2, @p2, @p3, 22) RETURNING HostID", Name & Unique, Title, HostType, ConnectionType)
    End Function

    Function AddCredential(HostID As Integer, UserName As String) As Integer
        ' Each credential gets its own list, so its tree path is \Servers\<Unique> as the audit
        ' text expects.
        Dim ListID = Scalar("INSERT INTO PasswordLists (PasswordList, TreePath) VALUES ('Servers', @p0) RETURNING PasswordListID", "\Servers\" & Unique)
        Return Scalar("INSERT INTO Passwords (PasswordListID, HostID, UserName, LaunchURL) VALUES (@p0, @p1, @p2, @p3) RETURNING PasswordID", ListID, HostID, UserName, "ssh://" & UserName & "@" & Unique)
    End Function

    Function Audits(HostID As Integer) As String()
        ' array_agg over no rows yields NULL, hence the empty array; ordering by AuditID keeps
        ' insertion order.
        Return Scalar("SELECT coalesce(array_agg(Description ORDER BY AuditID), '{}') FROM AuditingHosts WHERE HostID = @p0 AND ActivityType = 'Remote Session Connection'", HostID)
    End Function

    Function Load(Query As String) As String
        ' HttpClient follows setsession's redirect, so this returns the launch page's HTML.
        Return Client.GetStringAsync(Site & "/example/setsession.aspx?" & Query).Result
    End Function

    ' The seven values of the page's openRSLTab call, or Nothing when it calls none.
    Shared Function OpenRSLTab(Html As String) As String()
        ' Four separators are a comma and a space, the last two a bare comma, as the page writes
        ' them; a quote inside a value breaks the match.
        Dim m = Regex.Match(Html, "openRSLTab\('([^']*)', '([^']*)', '([^']*)', '([^']*)', '([^']*)','([^']*)','([^']*)'\);")
        If Not m.Success Then Return Nothing
        Return Enumerable.Range(1, 7).Select(Function(i) m.Groups(i).Value).ToArray()
    End Function

    Shared Function Decrypt(Hex As String) As String
        Dim Bytes = Enumerable.Range(0, Hex.Length \ 2).Select(Function(i) Convert.ToByte(Hex.Substring(i * 2, 2), 16)).ToArray()
        Using aes As Aes = Aes.Create()
            aes.Key = Key
            ' The first 16 bytes are the IV that AES_Encrypt puts at the front; the rest is
            ' ciphertext.
            aes.IV = Bytes.Take(16).ToArray()
            Return Encoding.UTF8.GetString(aes.CreateDecryptor().TransformFinalBlock(Bytes, 16, Bytes.Length - 16))
        End Using
    End Function

    <Fact>
    Sub LaunchesSshOnALinuxHostWithItsTitle()
        Dim HostID = AddHost("web", "Web server", "Linux", "SSH")
        Dim PasswordID = AddCredential(HostID, "root")
        Dim Args = OpenRSLTab(Load($"RSL_HostID={HostID}&RSL_PasswordID={PasswordID}&KeySleep=50"))
        ' Arguments 2 to 6: connection type, title, KeySleep, recording ID (empty without
        ' recording) and a flag, True here and False for VNC.
        Assert.Equal({"SSH", "Web server", "50", "", "True"}, Args.Skip(2))
        ' Argument 0 decrypts to a date and time, argument 1 to the credential's LaunchURL.
        Assert.Matches("^([0-9A-F]{2})+$", Args(0))
        Assert.Matches("^([0-9A-F]{2})+$", Args(1))
        Assert.Equal("ssh://root@" & Unique, Decrypt(Args(1)))
        Assert.True(DateTime.TryParse(Decrypt(Args(0)), Nothing))
    End Sub

    <Fact>
    Sub AuditsTheLaunchWithItsReasonOnce()
        Dim HostID = AddHost("db", "Database", "Linux", "SSH")
        Dim PasswordID = AddCredential(HostID, "postgres")
        Dim Keys = $"RSL_HostID={HostID}&RSL_PasswordID={PasswordID}"
        Load(Keys & "&UserID=jdoe&FirstName=Jane&Surname=Doe&AccessReason=patching")
        Load(Keys)
        Dim Expected = $"Jane Doe (jdoe) initiated a Remote Session connection to Host 'db{Unique}' (Database) using credential '\Servers\{Unique} -> postgres'."
        ' The name stays in the session for the second load, but the reason appears only in the
        ' first audit.
        Assert.Equal({Expected & " Reason = patching", Expected}, Audits(HostID))
    End Sub

    <Fact>
    Sub StartsARecordingOnlyWhenAsked()
        Dim HostID = AddHost("rec", "", "Windows", "RDP")
        Dim Keys = $"RSL_HostID={HostID}&RSL_PasswordID={AddCredential(HostID, "admin")}&UserID=jdoe&SiteID=0"
        Dim Recorded = OpenRSLTab(Load(Keys & "&RecordSessions=True"))
        ' UserName holds the credential's user, not the signed-in one, and SiteID is matched as
        ' text.
        Dim RecordingID = Scalar("SELECT SessionRecordingID FROM SessionRecordings WHERE HostName = @p0 AND UserID = 'jdoe' AND UserName = 'admin' AND RemoteConnectionType = 'RDP' AND SiteID = '0'", "rec" & Unique)
        Assert.Equal(RecordingID.ToString(), Recorded(5))
        Dim NotRecorded = OpenRSLTab(Load(Keys & "&RecordSessions=False"))
        Assert.Equal("", NotRecorded(5))
    End Sub

    <Fact>
    Sub ShowsTheUnsupportedPanelForOtherTypes()
        Dim HostID = AddHost("vnc", "", "Windows", "VNC")
        Dim Html = Load($"RSL_HostID={HostID}&RSL_PasswordID={AddCredential(HostID, "admin")}")
        ' An empty title shows the host name instead; VNC gets no KeySleep.
        Assert.Equal({"VNC", "vnc" & Unique, "", "", "False"}, OpenRSLTab(Html).Skip(2))
        Assert.Contains("class=""outerPageContainer"" style=""display: none;""", Html)
        Assert.Contains("Unsupported Remote Session Type", Html)
        Assert.Contains("jQuery v1.12.4", Client.GetStringAsync(Site & "/App_JScript/jquery-1.12.4.min.js").Result)
    End Sub

    <Fact>
    Sub LaunchesOnceOnlyAndNeverWithoutBothKeys()
        Dim HostID = AddHost("once", "", "Linux", "SSH")
        Dim PasswordID = AddCredential(HostID, "root")
        Assert.NotNull(OpenRSLTab(Load($"RSL_HostID={HostID}&RSL_PasswordID={PasswordID}")))
        ' Opening the page again in the same session gives no call, so the host and password keys
        ' serve one launch only.
        Assert.Null(OpenRSLTab(Client.GetStringAsync(Site & "/hosts/launchfrompasswordstab.aspx").Result))
        Assert.Null(OpenRSLTab(Load($"RSL_HostID={HostID}&RSL_PasswordID=")))
        Assert.Single(Audits(HostID))
    End Sub

    <Fact>
    Sub LaunchesOnlyTheChosenCredentialOfThatHost()
        Dim HostID = AddHost("pair", "", "Linux", "SSH")
        AddCredential(HostID, "first")
        Dim Second = AddCredential(HostID, "second")
        Dim OtherHost = AddHost("other", "", "Linux", "SSH")
        Dim OtherCredential = AddCredential(OtherHost, "other")
        Assert.Equal("ssh://second@" & Unique, Decrypt(OpenRSLTab(Load($"RSL_HostID={HostID}&RSL_PasswordID={Second}"))(1)))
        ' Another host's credential yields no call and, as checked below, no audit on either host.
        Assert.Null(OpenRSLTab(Load($"RSL_HostID={HostID}&RSL_PasswordID={OtherCredential}")))
        Dim HostAudits = Audits(HostID)
        Assert.Single(HostAudits)
        Assert.Contains("-> second'", HostAudits(0))
        Assert.Empty(Audits(OtherHost))
    End Sub

End Class
