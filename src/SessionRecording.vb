Namespace Passwordstate
    Public Class SessionRecording

        ' Adds the recording and puts its new ID into the session, which the page passes on as p3.
        Public Shared Sub StartSessionRecording(ByVal HostName As String, ByVal UserID As String, ByVal UserName As String, ByVal RemoteConnectionType As String, ByVal SiteID As String)
            Using conn As New NpgsqlConnection(ConfigurationManager.ConnectionStrings("Database").ConnectionString)
                conn.Open()
                Using cmd As New NpgsqlCommand("INSERT INTO SessionRecordings (HostName, UserID, UserName, RemoteConnectionType, SiteID, StartTime) VALUES (@HostName, @UserID, @UserName, @RemoteConnectionType, @SiteID, now()) RETURNING SessionRecordingID", conn)
                    ' A session value that was never set arrives as Nothing and is stored as NULL.
                    cmd.Parameters.AddWithValue("HostName", HostName)
                    cmd.Parameters.AddWithValue("UserID", If(UserID, CObj(DBNull.Value)))
                    cmd.Parameters.AddWithValue("UserName", UserName)
                    cmd.Parameters.AddWithValue("RemoteConnectionType", RemoteConnectionType)
                    cmd.Parameters.AddWithValue("SiteID", If(SiteID, CObj(DBNull.Value)))
                    HttpContext.Current.Session("SessionRecordingID") = cmd.ExecuteScalar()
                End Using
            End Using
        End Sub

    End Class
End Namespace
