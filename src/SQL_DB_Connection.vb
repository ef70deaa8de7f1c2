' Provides a SQL Server connection whose server name comes from Class_Einstellungen.
Imports System.Data.SqlClient

Public Class SQL_DB_Connection
    ''' <summary>
    ''' Each instance gets its own unopened connection.
    ''' </summary>
    Public DBconn As New SqlConnection("Data Source=" & Class_Einstellungen.SQL_Connection_Server_Name & ";Database=Bistro_Cash;uid=sa;pwd=<DB_PASSWORD>")


End Class
