Imports System.Threading.Tasks
Imports System.Windows.Forms
Imports Devart.Data.PostgreSql
Imports System.Data

Namespace Library

    Public Class Connection

        ''' <summary>
        ''' Waits in 100 ms steps while the shared Conn is connecting. If it is not open afterwards,
        ''' it is closed and reopened asynchronously, and the same shared Conn is returned.
        ''' </summary>
        Public Shared Async Function GetConnAsync() As Task(Of PgSqlConnection)
            While Conn.State = ConnectionState.Connecting
                Await Task.Delay(100)
            End While
            If Conn.State <> ConnectionState.Open Then
                Conn.Close()
                Await Conn.OpenAsync()
            End If
            Return Conn
        End Function

    End Class
End Namespace
