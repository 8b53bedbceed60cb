' On the first load only, this page reads a host ID and credential ID from session state and
' queries the matching host and credential rows. For each row it writes an audit entry and either
' starts session recording or clears the recording ID. It then registers a startup call to the
' client function openRSLTab, passing the current date-time and the launch URL, each AES-encrypted
' and hex-encoded. The RSL_ session keys are removed after use, so a later plain load of the page
' finds no IDs and launches nothing.
Imports System.Data.SqlClient
Imports System.Security.Principal
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Web.HttpContext
Imports Telerik.Web.UI
Imports Telerik.Web.UI.Upload
Imports VB = Microsoft.VisualBasic
Imports System.Web.SessionState
Imports System.Configuration.ConfigurationManager
Imports System.IO.File
Imports System.IO.Path
Imports System.Security.Cryptography
Imports System.Security.Cryptography.X509Certificates
Imports System.Net.Mail

Public Class hosts_launchfrompasswordstab
    Inherits System.Web.UI.Page
    Implements IRequiresSessionState

    Protected WithEvents RadCodeBlock1 As Global.Telerik.Web.UI.RadCodeBlock
    Protected WithEvents Head1 As Global.System.Web.UI.HtmlControls.HtmlHead
    Protected WithEvents RadScriptManager1 As Global.Telerik.Web.UI.RadScriptManager
    Protected WithEvents RadAjaxManager1 As Global.Telerik.Web.UI.RadAjaxManager
    Protected WithEvents Image2 As Global.System.Web.UI.WebControls.Image
    Protected WithEvents MainPanel As Global.Telerik.Web.UI.RadAjaxPanel
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        ' Postbacks skip the launch, so the startup script is registered only on the initial
        ' request.
        If Not Page.IsPostBack Then
            Dim HostID As String = Session("RSL_HostID")
            Dim PasswordID As String = Session("RSL_PasswordID")

            ' A missing session value is Nothing, which VB string comparison treats as equal to
            ' "", so a lost or expired session launches nothing.
            If HostID <> "" And PasswordID <> "" Then
                LaunchRemoteSession(HostID, PasswordID, True)
            End If
        End If
    End Sub

    Sub LaunchRemoteSession(HostID As String, PasswordID As String, BrowserBased As Boolean)
        Dim HostName As String = ""
        Dim URLForRSL As Boolean = False
        Dim HostType As String = ""
        Dim OperatingSystem As String = ""
        Dim RemoteConnectionPortNumber As String = ""
        Dim RemoteConnectionType As String = ""
        Dim RemoteConnectionParameters As String = ""
        Dim LaunchURL As String = ""

        ' Every returned row gets its own audit entry, recording decision and launch script inside
        ' the loop below.
        Dim dt As DataTable = Passwordstate.RemoteSessionCredential.QueryLocalAccountCredentialsForHost(HostID, BrowserBased, True, PasswordID, False)

        For Each dr As DataRow In dt.Rows

            HostName = dr("HostName").ToString()
            HostType = dr("HostType").ToString()
            OperatingSystem = dr("OperatingSystem").ToString()
            RemoteConnectionType = dr("RemoteConnectionType").ToString()
            RemoteConnectionPortNumber = dr("RemoteConnectionPortNumber").ToString()
            RemoteConnectionParameters = dr("RemoteConnectionParameters").ToString()
            LaunchURL = dr("LaunchURL").ToString()

            ' *** IF WE ARE CONNECTING WITH SSH TO A Linux / UNIX BOX, THEN WE NEED TO SET "URLForRSL" to TRUE, OTHERWISE IT IS LEFT FALSE
            If HostType = "Linux" Or HostType = "Unix" Then
                URLForRSL = True
            End If

            Dim CredentialAuditingText As String = ""
            Dim HostTitle As String = dr("HostTitle").ToString()

            ' A non-empty host title is added to the audit text and replaces the host name as the
            ' name passed to openRSLTab.
            If HostTitle <> "" Then
                CredentialAuditingText = HttpContext.Current.Session("FirstName") & " " & HttpContext.Current.Session("Surname") & " (" & HttpContext.Current.Session("UserID") & ") initiated a Remote Session connection to Host '" & HostName & "' (" & HostTitle & ") using credential '" & dr("TreePath").ToString() & " -> " & dr("UserName").ToString() & "'."
            Else
                CredentialAuditingText = HttpContext.Current.Session("FirstName") & " " & HttpContext.Current.Session("Surname") & " (" & HttpContext.Current.Session("UserID") & ") initiated a Remote Session connection to Host '" & HostName & "' using credential '" & dr("TreePath").ToString() & " -> " & dr("UserName").ToString() & "'."
            End If

            ' The reason is cleared right after it is read, so with several rows only the first
            ' audit entry carries it.
            If Session("AccessReason") <> "" Then
                CredentialAuditingText &= " Reason = " & Session("AccessReason")
            End If
            Session("AccessReason") = Nothing

            Call Passwordstate.Audit.AddHostAuditing("Remote Session Connection", CredentialAuditingText, CInt(dr("PasswordListID").ToString()), CInt(dr("PasswordID").ToString()), HostID)

            Dim BrowserSession As String = Passwordstate.Common.GetCurrentDateTime().ToString

            ' Encrypting and then hex-encoding gives values made only of hex digits, so they can
            ' sit inside the quoted JavaScript arguments without escaping.
            Dim ConvertedDateTime As Byte() = Passwordstate.Crypto.AES_Encrypt(BrowserSession)
            Dim ConvertedLaunchURL As Byte() = Passwordstate.Crypto.AES_Encrypt(LaunchURL)

            Dim DateTimeHex As String = Passwordstate.Crypto.ToHexString(ConvertedDateTime)
            Dim LaunchURLHex As String = Passwordstate.Crypto.ToHexString(ConvertedLaunchURL)

            ' Session.Timeout is in minutes, so 1440 keeps the session alive for 24 hours.
            Session.Timeout = 1440

            ' The flag is compared with the string "True", so any other stored value turns
            ' recording off.
            If Session("RecordSessions") = "True" Then
                Call Passwordstate.SessionRecording.StartSessionRecording(HostName, CStr(Session("UserID")), dr("UserName").ToString(), RemoteConnectionType, CStr(Session("SiteID")))
            Else
                ' Blanking the ID stops a value left from an earlier recorded launch from being
                ' passed to the script.
                Session("SessionRecordingID") = ""
            End If

            ' The type and name are JavaScript-encoded, while the Boolean URLForRSL is rendered as
            ' the text True or False.
            Dim LaunchScript As String = ""
            If HostTitle = "" Then
                LaunchScript = "openRSLTab('" & DateTimeHex & "', '" & LaunchURLHex & "', '" & HttpUtility.JavaScriptStringEncode(RemoteConnectionType) & "', '" & HttpUtility.JavaScriptStringEncode(HostName) & "', '" & Session("KeySleep") & "','" & Session("SessionRecordingID") & "','" & URLForRSL & "');"
            Else
                LaunchScript = "openRSLTab('" & DateTimeHex & "', '" & LaunchURLHex & "', '" & HttpUtility.JavaScriptStringEncode(RemoteConnectionType) & "', '" & HttpUtility.JavaScriptStringEncode(HostTitle) & "', '" & Session("KeySleep") & "','" & Session("SessionRecordingID") & "','" & URLForRSL & "');"
            End If

            ' Removing these keys stops a reload from launching the same session again.
            Session.Remove("RSL_PasswordID")
            Session.Remove("RSL_HostID")
            Session.Remove("RSL_SiteID")
            Session.Remove("RSL_AccountType")

            ' Every row uses the same type and key "OpenWindow", and ScriptManager ignores a
            ' second registration with a key already used, so only the first row's script reaches
            ' the page.
            ScriptManager.RegisterStartupScript(Me, Me.GetType(), "OpenWindow", LaunchScript, True)
        Next

        dt.Dispose()
    End Sub
End Class
