Namespace Passwordstate
    Public Class Audit

        ''' <summary>
        ''' Adds one AuditingHosts row per call, timed by the database server's now() rather than
        ''' the web server's clock, so it can differ from Common.GetCurrentDateTime.
        ''' </summary>
        Public Shared Sub AddHostAuditing(ByVal ActivityType As String, ByVal Description As String, ByVal PasswordListID As Integer, ByVal PasswordID As Integer, ByVal HostID As String)
            Using conn As New NpgsqlConnection(ConfigurationManager.ConnectionStrings("Database").ConnectionString)
                conn.Open()
                Using cmd As New NpgsqlCommand("INSERT INTO AuditingHosts (DateTime, ActivityType, Description, PasswordListID, PasswordID, HostID) VALUES (now(), @ActivityType, @Description, @PasswordListID, @PasswordID, @HostID)", conn)
                    cmd.Parameters.AddWithValue("ActivityType", ActivityType)
                    cmd.Parameters.AddWithValue("Description", Description)
                    cmd.Parameters.AddWithValue("PasswordListID", PasswordListID)
                    cmd.Parameters.AddWithValue("PasswordID", PasswordID)
                    ' HostID comes in as text and CInt turns it into an integer: "12" gives 12,
                    ' and a non-numeric value throws before the insert runs.
                    cmd.Parameters.AddWithValue("HostID", CInt(HostID))
                    cmd.ExecuteNonQuery()
                End Using
            End Using
        End Sub

    End Class
End Namespace
