Namespace Passwordstate
    Public Class RemoteSessionCredential

        ' The host's local account credentials, a row each; with ForPasswordID, that credential alone.
        ' BrowserBased and OtherOption set no rule here.
        Public Shared Function QueryLocalAccountCredentialsForHost(ByVal HostID As String, ByVal BrowserBased As Boolean, ByVal ForPasswordID As Boolean, ByVal PasswordID As String, ByVal OtherOption As Boolean) As DataTable
            Dim dt As New DataTable
            Using conn As New NpgsqlConnection(ConfigurationManager.ConnectionStrings("Database").ConnectionString)
                ' The inner joins keep only passwords whose host and list rows both exist. When
                ' @ForPasswordID is False the bracketed test is true for every row, so all the
                ' host's credentials come back in PasswordID order. When it is True only
                ' @PasswordID passes, and a PasswordID of another host gives no row.
                Using cmd As New NpgsqlCommand("SELECT h.HostName, h.HostType, h.OperatingSystem, h.RemoteConnectionType, h.RemoteConnectionPortNumber, h.RemoteConnectionParameters, p.LaunchURL, h.HostTitle, pl.TreePath, p.UserName, p.PasswordListID, p.PasswordID " &
                                                "FROM Hosts h JOIN Passwords p ON p.HostID = h.HostID JOIN PasswordLists pl ON pl.PasswordListID = p.PasswordListID " &
                                                "WHERE h.HostID = @HostID AND (NOT @ForPasswordID OR p.PasswordID = @PasswordID) ORDER BY p.PasswordID", conn)
                    cmd.Parameters.AddWithValue("HostID", CInt(HostID))
                    cmd.Parameters.AddWithValue("ForPasswordID", ForPasswordID)
                    ' CInt runs even when ForPasswordID is False, so PasswordID must hold a number
                    ' in both cases.
                    cmd.Parameters.AddWithValue("PasswordID", CInt(PasswordID))
                    Using da As New NpgsqlDataAdapter(cmd)
                        da.Fill(dt)
                    End Using
                End Using
            End Using
            Return dt
        End Function

    End Class
End Namespace
