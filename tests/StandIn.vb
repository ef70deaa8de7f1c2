Imports System.Data
Imports System.Data.SqlClient
Imports System.IO
Imports System.Windows.Forms

''' <summary>
''' Starts the stand-in from stubs/ on a fresh SQLite file with the schema from src/ and the sample
''' rows, points the program at it, and stops it at the end.
''' </summary>
Public Class StandIn
    Implements IDisposable

    ReadOnly Server As Process
    ReadOnly Datei As String = Path.GetTempFileName()

    Public Sub New()
        Dim ordner As String = AppDomain.CurrentDomain.BaseDirectory
        Dim argumente As String = String.Join(""" """, Path.Combine(ordner, "MsdeStandIn.exe"), Datei, Path.Combine(ordner, "Schema.sql"), Path.Combine(ordner, "SampleRows.sql"))
        Server = Process.Start(New ProcessStartInfo("mono", """" & argumente & """") With {.UseShellExecute = False, .RedirectStandardOutput = True})
        If Server.StandardOutput.ReadLine() Is Nothing Then Throw New InvalidOperationException("The stand-in did not start.")
        Environment.SetEnvironmentVariable("SQL_Connection_Server_Name", "localhost\MSDE")
    End Sub

    ''' <summary>
    ''' Reads rows back from the database through the program's own connection.
    ''' </summary>
    Public Function Abfragen(ByVal sql As String) As DataTable
        Dim tabelle As New DataTable
        Call New SqlDataAdapter(sql, New SQL_DB_Connection().DBconn).Fill(tabelle)
        Return tabelle
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Server.Kill()
        Server.WaitForExit()
        File.Delete(Datei)
    End Sub

End Class

''' <summary>
''' Shows Form1 as the program does and answers its message boxes while they are open: OK, and the
''' given answer ("Yes" or "No") to the question. Keeps the text of each box.
''' </summary>
Public Class Bedienung
    Implements IDisposable

    Public ReadOnly Formular As New Form1
    Public ReadOnly Meldungen As New List(Of String)
    Public Antwort As String = "Yes"
    ReadOnly Uhr As New Timer With {.Interval = 50}

    Public Sub New()
        AddHandler Uhr.Tick, AddressOf Beantworten
        Uhr.Start()
        Formular.Show()
    End Sub

    Sub Beantworten(ByVal sender As Object, ByVal e As EventArgs)
        For Each box As Form In Application.OpenForms.Cast(Of Form)().Where(Function(f) f IsNot Formular).ToList()
            Meldungen.Add(box.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(box))
            box.Controls.OfType(Of Button)().First(Function(b) b.Text = "OK" OrElse b.Text = Antwort).PerformClick()
        Next
    End Sub

    Public Function Steuerelement(Of T As Control)(ByVal name As String) As T
        Return Formular.Controls.Find(name, True).Single()
    End Function

    Public Sub Kategorie_waehlen(ByVal name As String)
        Dim liste As ComboBox = Steuerelement(Of ComboBox)("ComboBox1")
        liste.SelectedIndex = liste.Items.IndexOf(name)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Uhr.Dispose()
        Formular.Close()
    End Sub

End Class
