''' <summary>
''' Holds one shared SQL connection server name, reachable without an instance.
''' </summary>
Public Class Class_Einstellungen

    'Declarations
    Public Shared SQL_Connection_Server_Name As String


    Sub New()

    End Sub

End Class
