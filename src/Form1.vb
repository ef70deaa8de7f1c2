' Lets a user pick an article category and set the VAT rate of every article in it to one of two
' rates read from the database, logging each change. On load, Form1_Load reads the two rates into
' MWST1 and MWST2, then fills ComboBox1 with category names. Picking a category runs artikelladen,
' which loads that category's articles into DataGrid1 and decides which rate buttons are enabled.
' Each button confirms, updates the whole category, writes an event row, and calls artikelladen
' again. All queries share the single DBconn, which each step leaves closed when it finishes.
Imports System.Environment
Imports System.Data
Imports System.Data.SqlClient
Imports Microsoft.VisualBasic.FileIO
Imports System.Globalization
Imports System.Management


''' <summary>
''' Main window; every database call goes through the DBconn field, which the constructor replaces
''' after the designer controls exist.
''' </summary>
Public Class Form1
    Inherits System.Windows.Forms.Form

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        Class_Einstellungen.SQL_Connection_Server_Name = If(GetEnvironmentVariable("SQL_Connection_Server_Name"), strConnection)
        DBconn = New SQL_DB_Connection().DBconn

    End Sub

    ''' <summary>
    ''' Default server instance, used only when the environment variable is absent.
    ''' </summary>
    Dim strConnection As String = System.Environment.MachineName.Trim & "\MSDE"
    ''' <summary>
    ''' Initial connection, built from strConnection; the constructor overwrites it with the
    ''' connection supplied by SQL_DB_Connection.
    ''' </summary>
    Dim DBconn As New System.Data.SqlClient.SqlConnection("Data Source=" & strConnection & ";Database=Bistro_Cash;uid=sa;pwd=YOUR_PASSWORD")

    Dim DBds_Prüfung As DataSet
    Dim DBadp As SqlDataAdapter
    Dim DBcmd As SqlCommand

    Dim DBds_Menue_Button_Name As DataSet

    Dim DBds_Artikelliste As DataSet

    ''' <summary>
    ''' The two selectable rates, taken in MWST_ID order; they drive the button captions, the UPDATE
    ''' values, and the enable checks in artikelladen.
    ''' </summary>
    Dim MWST1 As Decimal
    Dim MWST2 As Decimal

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Rates load first, because a failure there ends the process before the category list is
        ' filled.
        DB_Mehrwertsteuer_laden_Start()
        Menue_Button_Name_laden()
        Me.Refresh()

        MessageBox.Show("Bitte beachten Sie, dass wegen der gesetzlichen Corona-Anpassung der volle MwSt.-Satz für Speisen in Restaurants und Gaststätten erst ab dem 1. Juli 2020 auf den ermäßigten MwSt.-Satz geändert werden darf." & vbNewLine & vbNewLine & "Zudem ist diese befristete Sonderreglung aktuell nur bis zum 30. Juni 2021 gültig." & vbNewLine & vbNewLine & "Und für Getränke gilt aktuell weiterhin die volle Mehrwertsteuer." & vbNewLine & vbNewLine & "Eventuell gibt es von Seiten der Politik aber auch noch Anpassungen. Deshalb im Zweifel immer bei Ihrem Steuerberater nachfragen, bevor Sie den falschen MwSt.-Satz nutzen.", "Bistro-Cash MwSt. Anpassung für ganze Kategorien", MessageBoxButtons.OK, MessageBoxIcon.Information)

    End Sub

    ''' <summary>
    ''' Fills ComboBox1 with button names ordered by Button_ID; the loop reads rows 0 to 8, so the
    ''' table must hold at least nine rows.
    ''' </summary>
    Sub Menue_Button_Name_laden()

        Dim DBstring As String
        DBstring = "Select Button_Name from Tabelle_Button_Name order by Button_ID"

        Dim DBcmd As New SqlCommand(DBstring, DBconn)
        Dim DBadp As New SqlDataAdapter(DBcmd)

        Try
            DBds_Menue_Button_Name = New DataSet
            ' Fill opens the connection itself when it is closed and closes it again, so the Close
            ' checks only matter when DBconn was already open.
            DBadp.Fill(DBds_Menue_Button_Name, "Tabelle_Button_Name")
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            If DBconn.State = ConnectionState.Open Then
                DBconn.Close()
            End If
        End Try
        If DBconn.State = ConnectionState.Open Then
            DBconn.Close()
        End If

        Dim pCount As Integer

        ' pCount runs from 1 to 9 and reads row pCount - 1, so only the first nine names are
        ' added.
        For pCount = 1 To 9
            ComboBox1.Items.Add(DBds_Menue_Button_Name.Tables(0).Rows(pCount - 1).Item("Button_Name"))
        Next

        DBadp.Dispose()
        DBcmd.Dispose()


    End Sub

    ''' <summary>
    ''' Reads the rate table ordered by MWST_ID and keeps rows 0 and 1 as MWST1 and MWST2.
    ''' </summary>
    Sub DB_Mehrwertsteuer_laden_Start()

        Dim sql As String
        sql = "Select * from Tabelle_Mehrwertsteuersatz order by MWST_ID"

        Dim DBcmd As New SqlCommand(sql, DBconn)
        Dim DBadp As New SqlDataAdapter(DBcmd)
        Dim ds_cash_netto As DataSet

        ds_cash_netto = New DataSet
        Try
            DBadp.Fill(ds_cash_netto, "Tabelle_Mehrwertsteuersatz")
            MWST1 = ds_cash_netto.Tables(0).Rows(0).Item("MWST")
            MWST2 = ds_cash_netto.Tables(0).Rows(1).Item("MWST")
            ' The caption uses the current culture's decimal separator; a rate of 7 reads "7.00
            ' Prozent" or "7,00 Prozent".
            Button1.Text = Format(MWST1, "#0.00") & " Prozent"
            Button2.Text = Format(MWST2, "#0.00") & " Prozent"
        Catch ex As Exception
            If DBconn.State = ConnectionState.Open Then
                DBconn.Close()
            End If
            MessageBox.Show("Dieses Programm bitte auf der Master-Station – also dort wo die Bistro-Cash Datenbank installiert ist – ausführen. Nur dort lässt sich das Programm starten.", "Fehlende Datenbank", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End
        End Try
        If DBconn.State = ConnectionState.Open Then
            DBconn.Close()
        End If

        DBadp.Dispose()
        DBcmd.Dispose()

    End Sub

    Private Sub ComboBox1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboBox1.SelectedIndexChanged

        artikelladen()

    End Sub

    ''' <summary>
    ''' Reloads the grid for the selected category and recomputes which rate buttons make sense; the
    ''' button handlers also call it after a change.
    ''' </summary>
    Sub artikelladen()

        Cursor.Current = Cursors.WaitCursor

        Dim sql As String

        ' SelectedIndex is -1 when nothing is selected; in that case no query runs.
        If ComboBox1.SelectedIndex > -1 Then

            sql = "Select Artikelbezeichnung, Artikelkategorie, MWST from Tabelle_Artikelliste where Artikelkategorie = @Artikelkategorie order by Artikelkategorie"

        Else

            Exit Sub

        End If

        Dim DBcmd As New SqlCommand(sql, DBconn)
        ' The category is passed as a parameter, not concatenated into the SQL.
        DBcmd.Parameters.AddWithValue("@Artikelkategorie", ComboBox1.Text)
        Dim DBadp As New SqlDataAdapter(DBcmd)
        Dim DBds_Artikel As New DataSet

        Try
            DBadp.Fill(DBds_Artikel, "Tabelle_Artikelliste")
        Catch ex As Exception
            If DBconn.State = ConnectionState.Open Then
                DBconn.Close()
            End If
            MessageBox.Show(ex.ToString)
            Exit Sub
        End Try
        If DBconn.State = ConnectionState.Open Then
            DBconn.Close()
        End If

        ' Binding happens before the empty check, so an empty result still clears the grid of the
        ' previous category.
        DataGrid1.DataSource = DBds_Artikel.Tables(0)

        If DBds_Artikel.Tables(0).Rows.Count > 0 Then
            DataGrid1.CaptionText = "Es wurden " & DBds_Artikel.Tables(0).Rows.Count & " Produkte gefunden"
        Else
            DataGrid1.CaptionText = "Es wurden keine Produkte in dieser Kategorie gefunden"
            ' With no rows, the method leaves before styling and before the button logic, so the
            ' buttons keep their previous state.
            Exit Sub
        End If

        Dim myGridTableStyle As New DataGridTableStyle()
        ' MappingName must equal the table name given to Fill ("Tabelle_Artikelliste"), otherwise
        ' the grid ignores this style.
        myGridTableStyle.MappingName = "Tabelle_Artikelliste"
        myGridTableStyle.RowHeadersVisible = False
        myGridTableStyle.GridLineStyle = DataGridLineStyle.None
        myGridTableStyle.SelectionBackColor = Color.White


        Dim ArtikelbezeichnungCol As New DataGridTextBoxColumn()
        ArtikelbezeichnungCol.MappingName = "Artikelbezeichnung"
        ArtikelbezeichnungCol.HeaderText = "Artikelbezeichnung"
        ArtikelbezeichnungCol.Alignment = HorizontalAlignment.Center
        ArtikelbezeichnungCol.Width = 280
        ArtikelbezeichnungCol.ReadOnly = True
        myGridTableStyle.GridColumnStyles.Add(ArtikelbezeichnungCol)

        Dim ArtikelkategorieCol As New DataGridTextBoxColumn()
        ArtikelkategorieCol.MappingName = "Artikelkategorie"
        ArtikelkategorieCol.HeaderText = "Artikelkategorie"
        ArtikelkategorieCol.Alignment = HorizontalAlignment.Center
        ArtikelkategorieCol.Width = 150
        ArtikelkategorieCol.ReadOnly = True
        myGridTableStyle.GridColumnStyles.Add(ArtikelkategorieCol)

        Dim MWSTCol As New DataGridTextBoxColumn()
        MWSTCol.MappingName = "MWST"
        MWSTCol.HeaderText = "MWST ."
        MWSTCol.Alignment = HorizontalAlignment.Right
        MWSTCol.Width = 90
        ' Only the rate column is left editable; the name and category columns are read-only.
        MWSTCol.ReadOnly = False
        MWSTCol.Format = "#0.00"
        myGridTableStyle.GridColumnStyles.Add(MWSTCol)

        DataGrid1.TableStyles.Clear()
        DataGrid1.TableStyles.Add(myGridTableStyle)

        DataGrid1.Refresh()

        Dim intZähler As Integer

        System.Threading.Thread.Sleep(1)

        Dim check_MWST1 As Boolean
        Dim check_MWST2 As Boolean

        ' Sets a flag for each rate that at least one article already uses; the flags then decide
        ' which button is enabled.
        For intZähler = 1 To DBds_Artikel.Tables(0).Rows.Count

            If DBds_Artikel.Tables(0).Rows(intZähler - 1).Item("MWST") = MWST1 Then
                check_MWST1 = True
            End If

            If DBds_Artikel.Tables(0).Rows(intZähler - 1).Item("MWST") = MWST2 Then
                check_MWST2 = True
            End If

        Next

        ' A rate already in use gets its button disabled. For example, if MWST2 = 7 and every
        ' article has 7, Button2 is off and Button1 is on.
        If check_MWST1 = True Then
            Button1.Enabled = False
        Else
            Button1.Enabled = True
        End If

        If check_MWST2 = True Then
            Button2.Enabled = False
        Else
            Button2.Enabled = True
        End If

        ' A category that mixes both rates gets both buttons back, so either rate can still be
        ' applied to all its articles.
        If check_MWST1 = True And check_MWST2 = True Then
            Button1.Enabled = True
            Button2.Enabled = True
        End If

        Cursor.Current = Cursors.Default


    End Sub

    ''' <summary>
    ''' Sets the whole category to MWST1 after a Yes/No prompt whose default is No.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click

        If (MessageBox.Show("Möchten Sie jetzt alle Artikel aus der Kategorie" & vbNewLine & vbNewLine & ComboBox1.Text.Trim & vbNewLine & vbNewLine & "auf " & vbNewLine & vbNewLine & Format(MWST1, "#0.00") & " Prozent MwSt. ändern?", "Automatische MwSt. Änderung", MessageBoxButtons.YesNo, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button2) = DialogResult.No) Then
            Exit Sub
        End If

        Cursor.Current = Cursors.WaitCursor

        ' Both buttons and GroupBox2 stay disabled until the update finishes; artikelladen later
        ' recomputes the button states.
        Button1.Enabled = False
        Button2.Enabled = False
        GroupBox2.Enabled = False

        Dim sql As String
        ' The rate is rounded to two places by Format, parsed back with CDec, then written with
        ' en-US formatting so the SQL literal always has a dot. For example, 7 becomes "7,00"
        ' under a comma culture, then 7.00, then "7.00". MWST_ID = 1 links each article to the
        ' first rate row.
        sql = "UPDATE Tabelle_Artikelliste SET MWST = " & CDec(Format(MWST1, "#0.00")).ToString(New CultureInfo("en-US")) & ", MWST_ID = 1 where Artikelkategorie = @Artikelkategorie"

        Dim pcmd As New SqlCommand(sql, DBconn)
        ' The filter uses the trimmed category text, while the grid query passes ComboBox1.Text
        ' untrimmed.
        pcmd.Parameters.AddWithValue("@Artikelkategorie", ComboBox1.Text.Trim)
        Try
            If DBconn.State = ConnectionState.Closed Then
                DBconn.Open()
            End If

            pcmd.ExecuteNonQuery()
            DBconn.Close()
        Catch ex As Exception
            If DBconn.State = ConnectionState.Open Then
                DBconn.Close()
            End If
            MessageBox.Show(ex.ToString)
            ' After a failed update the grid is reloaded and the group re-enabled, so the form
            ' stays usable; the event row is not written.
            artikelladen()
            GroupBox2.Enabled = True
            Exit Sub
        End Try

        sql = "INSERT INTO Tabelle_Ereignisse (Datum, Zeit, Mitarbeiter, Ereignis, Beschreibung) VALUES (@Datum, @Zeit, 'BC-MWST-Programm', 'MwSt.-Änderung' , @Beschreibung)"
        pcmd = New SqlCommand(sql, DBconn)
        ' Date and time are stored as short strings in the current culture's format, not as date
        ' values.
        pcmd.Parameters.AddWithValue("@Datum", System.DateTime.Now.ToShortDateString)
        pcmd.Parameters.AddWithValue("@Zeit", System.DateTime.Now.ToShortTimeString)
        pcmd.Parameters.AddWithValue("@Beschreibung", "Gesamte Kategorie " & ComboBox1.Text & " auf " & Format(MWST1, "#0.00") & " Prozent MwSt. geändert")
        Try
            If DBconn.State = ConnectionState.Closed Then
                DBconn.Open()
            End If
            pcmd.ExecuteNonQuery()
            DBconn.Close()
        Catch ex As Exception
            If DBconn.State = ConnectionState.Open Then
                DBconn.Close()
            End If
            ' A failed log insert is only shown; the category update has already run and the
            ' success message still follows.
            MessageBox.Show(ex.ToString)
        End Try

        Cursor.Current = Cursors.Default

        MessageBox.Show("Die MwSt. wurde erfolgreich auf " & Format(MWST1, "#0.00") & " Prozent angepasst!", "Automatische MwSt. Änderung", MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)

        ' The reload shows the new rates and recomputes the buttons; usually the applied rate's
        ' button ends up disabled.
        artikelladen()

        GroupBox2.Enabled = True

    End Sub

    ''' <summary>
    ''' Runs the given SQL with an explicit Open, closes DBconn on both success and failure, then
    ''' disposes the command.
    ''' </summary>
    Sub DB_Connection_Preisänderung_speichern(ByVal sql As String)

        Dim DBcmd As New SqlCommand(sql, DBconn)

        Try
            ' Open is called without a state check, so it fails if DBconn is already open; the
            ' catch closes it and shows the error.
            DBconn.Open()
            DBcmd.ExecuteNonQuery()
            DBconn.Close()
        Catch ex As Exception
            If DBconn.State = ConnectionState.Open Then
                DBconn.Close()
            End If
            MessageBox.Show(ex.ToString)
        End Try
        If DBconn.State = ConnectionState.Open Then
            DBconn.Close()
        End If

        DBcmd.Dispose()

    End Sub

    ''' <summary>
    ''' Same flow as Button1_Click, using MWST2 and MWST_ID = 2.
    ''' </summary>
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click

        If (MessageBox.Show("Möchten Sie jetzt alle Artikel aus der Kategorie" & vbNewLine & vbNewLine & ComboBox1.Text.Trim & vbNewLine & vbNewLine & "auf " & vbNewLine & vbNewLine & Format(MWST2, "#0.00") & " Prozent MwSt. ändern?", "Automatische MwSt. Änderung", MessageBoxButtons.YesNo, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button2) = DialogResult.No) Then
            Exit Sub
        End If

        Cursor.Current = Cursors.WaitCursor

        Button1.Enabled = False
        Button2.Enabled = False
        GroupBox2.Enabled = False

        Dim sql As String
        ' Same rounding and en-US formatting as for MWST1; MWST_ID = 2 links the articles to the
        ' second rate row.
        sql = "UPDATE Tabelle_Artikelliste SET MWST = " & CDec(Format(MWST2, "#0.00")).ToString(New CultureInfo("en-US")) & ", MWST_ID = 2 where Artikelkategorie = @Artikelkategorie"

        Dim pcmd As New SqlCommand(sql, DBconn)
        pcmd.Parameters.AddWithValue("@Artikelkategorie", ComboBox1.Text.Trim)
        Try
            If DBconn.State = ConnectionState.Closed Then
                DBconn.Open()
            End If

            pcmd.ExecuteNonQuery()
            DBconn.Close()
        Catch ex As Exception
            If DBconn.State = ConnectionState.Open Then
                DBconn.Close()
            End If
            MessageBox.Show(ex.ToString)
            ' On failure the list is reloaded and the group re-enabled, and the event log insert
            ' is skipped.
            artikelladen()
            GroupBox2.Enabled = True
            Exit Sub
        End Try

        sql = "INSERT INTO Tabelle_Ereignisse (Datum, Zeit, Mitarbeiter, Ereignis, Beschreibung) VALUES (@Datum, @Zeit, 'BC-MWST-Programm', 'MwSt.-Änderung' , @Beschreibung)"
        pcmd = New SqlCommand(sql, DBconn)
        pcmd.Parameters.AddWithValue("@Datum", System.DateTime.Now.ToShortDateString)
        pcmd.Parameters.AddWithValue("@Zeit", System.DateTime.Now.ToShortTimeString)
        pcmd.Parameters.AddWithValue("@Beschreibung", "Gesamte Kategorie " & ComboBox1.Text & " auf " & Format(MWST2, "#0.00") & " Prozent MwSt. geändert")
        Try
            If DBconn.State = ConnectionState.Closed Then
                DBconn.Open()
            End If
            pcmd.ExecuteNonQuery()
            DBconn.Close()
        Catch ex As Exception
            If DBconn.State = ConnectionState.Open Then
                DBconn.Close()
            End If
            ' An error in the log insert does not undo the rate update that already ran.
            MessageBox.Show(ex.ToString)
        End Try

        Cursor.Current = Cursors.Default

        MessageBox.Show("Die MwSt. wurde erfolgreich auf " & Format(MWST2, "#0.00") & " Prozent angepasst!", "Automatische MwSt. Änderung", MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)

        artikelladen()

        GroupBox2.Enabled = True

    End Sub

End Class
