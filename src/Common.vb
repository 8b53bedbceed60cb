Namespace Passwordstate
    Public Class Common

        ''' <summary>
        ''' The web server's local time, not UTC and not the database's now().
        ''' </summary>
        Public Shared Function GetCurrentDateTime() As DateTime
            Return DateTime.Now
        End Function

    End Class
End Namespace
