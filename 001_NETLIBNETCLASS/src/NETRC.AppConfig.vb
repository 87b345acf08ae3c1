Imports System.Configuration

Partial Public Class NETRC

    ''' <summary>
    ''' Reads the application's .config file: appSettings values and the SQL Server
    ''' connection string (connectionStrings "SQL_CONNECTION").
    ''' </summary>
    Public Class AppConfig

        ''' <summary>
        ''' The appSettings value of KEY; Nothing when the key is not there.
        ''' </summary>
        Public Shared Function REF_READ_APPCONFIG(ByVal KEY As String) As String
            Return ConfigurationManager.AppSettings(KEY)
        End Function

        ''' <summary>
        ''' The local SQL Server connection string.
        ''' </summary>
        Public Shared ReadOnly Property _SQL_CONNECTION_STRING As String
            Get
                Return ConfigurationManager.ConnectionStrings("SQL_CONNECTION").ConnectionString
            End Get
        End Property

        ''' <summary>
        ''' Waits about SLEEP_MILLISECONDS while still handling the calling thread's window
        ''' messages, so that callbacks posted to a form on this thread run during the wait.
        ''' </summary>
        Public Shared Sub REF_SLEEP(ByVal SLEEP_MILLISECONDS As Long)
            Dim SLEEP_WATCH As Stopwatch = Stopwatch.StartNew()
            Do
                Application.DoEvents()
                Threading.Thread.Sleep(CInt(Math.Max(0, Math.Min(10, SLEEP_MILLISECONDS - SLEEP_WATCH.ElapsedMilliseconds))))
            Loop While SLEEP_WATCH.ElapsedMilliseconds < SLEEP_MILLISECONDS
        End Sub

    End Class

End Class
