Imports System.Data
Imports System.Windows.Forms
Imports Xunit

Public Class Form1Tests
    Implements IClassFixture(Of StandIn)

    ReadOnly Datenbank As StandIn

    Public Sub New(ByVal datenbank As StandIn)
        Me.Datenbank = datenbank
    End Sub

    <Fact>
    Public Sub Start_shows_both_rates_nine_categories_and_the_notice()
        Using bedienung As New Bedienung
            Assert.Equal(Format(19D, "#0.00") & " Prozent", bedienung.Steuerelement(Of Button)("Button1").Text)
            Assert.Equal(Format(7D, "#0.00") & " Prozent", bedienung.Steuerelement(Of Button)("Button2").Text)
            Assert.Equal({"Getränke", "Speisen", "Desserts", "Suppen", "Snacks", "Salate", "Kaffee", "Eis", "Frühstück"}, bedienung.Steuerelement(Of ComboBox)("ComboBox1").Items.Cast(Of String)())
            Assert.Contains("Corona-Anpassung", Assert.Single(bedienung.Meldungen))
        End Using
    End Sub

    <Fact>
    Public Sub Choosing_a_category_lists_its_articles()
        Using bedienung As New Bedienung
            Dim raster As DataGrid = bedienung.Steuerelement(Of DataGrid)("DataGrid1")
            bedienung.Kategorie_waehlen("Speisen")
            Assert.Equal({"Schnitzel", "Pizza"}, CType(raster.DataSource, DataTable).AsEnumerable().Select(Function(z) z("Artikelbezeichnung")))
            Assert.Equal("Es wurden 2 Produkte gefunden", raster.CaptionText)
            bedienung.Kategorie_waehlen("Snacks")
            Assert.Equal(0, CType(raster.DataSource, DataTable).Rows.Count)
            Assert.Equal("Es wurden keine Produkte in dieser Kategorie gefunden", raster.CaptionText)
        End Using
    End Sub

    <Fact>
    Public Sub A_rate_button_is_disabled_only_when_every_article_has_that_rate()
        Using bedienung As New Bedienung
            For Each fall In {Tuple.Create("Getränke", False, True), Tuple.Create("Desserts", True, False), Tuple.Create("Speisen", True, True), Tuple.Create("Suppen", True, True)}
                bedienung.Kategorie_waehlen(fall.Item1)
                Assert.Equal({fall.Item2, fall.Item3}, {bedienung.Steuerelement(Of Button)("Button1").Enabled, bedienung.Steuerelement(Of Button)("Button2").Enabled})
            Next
        End Using
    End Sub

    <Fact>
    Public Sub Button1_sets_the_category_to_rate_1_and_logs_it()
        Using bedienung As New Bedienung
            bedienung.Kategorie_waehlen("Salate")
            bedienung.Steuerelement(Of Button)("Button1").PerformClick()
        End Using
        Pruefen("Salate", 19D, 1)
        Fehlschlag_pruefen("Button1")
    End Sub

    <Fact>
    Public Sub Button1_answered_No_changes_nothing()
        Using bedienung As New Bedienung
            bedienung.Antwort = "No"
            bedienung.Kategorie_waehlen("Eis")
            bedienung.Steuerelement(Of Button)("Button1").PerformClick()
        End Using
        Assert.Equal({19D, 7D}, Datenbank.Abfragen("Select MWST from Tabelle_Artikelliste where Artikelkategorie = 'Eis' order by MWST desc").AsEnumerable().Select(Function(z) CDec(z(0))))
        Assert.Empty(Datenbank.Abfragen("Select * from Tabelle_Ereignisse where Beschreibung like '%Eis%'").Rows)
    End Sub

    <Fact>
    Public Sub Button2_sets_the_category_to_rate_2_and_logs_it()
        Using bedienung As New Bedienung
            bedienung.Kategorie_waehlen("Kaffee")
            bedienung.Steuerelement(Of Button)("Button2").PerformClick()
        End Using
        Pruefen("Kaffee", 7D, 2)
        Fehlschlag_pruefen("Button2")
    End Sub

    <Fact>
    Public Sub A_given_statement_runs_and_a_failing_one_shows_its_error()
        Using bedienung As New Bedienung
            bedienung.Formular.DB_Connection_Preisänderung_speichern("UPDATE Tabelle_Gibtsnicht SET MWST = 19")
            Assert.Contains("Tabelle_Gibtsnicht", bedienung.Meldungen.Last())
            ' The connection is left closed, so the next statement opens it again.
            bedienung.Formular.DB_Connection_Preisänderung_speichern("UPDATE Tabelle_Artikelliste SET MWST = 19 where Artikelbezeichnung = 'Croissant'")
            Assert.Equal(2, bedienung.Meldungen.Count)
        End Using
        Assert.Equal(19D, CDec(Datenbank.Abfragen("Select MWST from Tabelle_Artikelliste where Artikelbezeichnung = 'Croissant'").Rows(0)(0)))
    End Sub

    ''' <summary>
    ''' Every article of the category has the rate and its MWST_ID, and one event row tells of it.
    ''' </summary>
    Sub Pruefen(ByVal kategorie As String, ByVal satz As Decimal, ByVal id As Integer)
        For Each zeile As DataRow In Datenbank.Abfragen("Select MWST, MWST_ID from Tabelle_Artikelliste where Artikelkategorie = '" & kategorie & "'").Rows
            Assert.Equal(satz, CDec(zeile("MWST")))
            Assert.Equal(id, CInt(zeile("MWST_ID")))
        Next
        Dim ereignis As DataRow = Datenbank.Abfragen("Select * from Tabelle_Ereignisse where Beschreibung like '%" & kategorie & "%'").Rows.Cast(Of DataRow)().Single()
        Assert.Equal({"BC-MWST-Programm", "MwSt.-Änderung", "Gesamte Kategorie " & kategorie & " auf " & Format(satz, "#0.00") & " Prozent MwSt. geändert"}, {ereignis("Mitarbeiter"), ereignis("Ereignis"), ereignis("Beschreibung")})
    End Sub

    ''' <summary>
    ''' When the UPDATE fails (here a trigger in the stand-in's SQLite file refuses it), its error is
    ''' the last message, nothing is logged and the category list can be used again.
    ''' </summary>
    Sub Fehlschlag_pruefen(ByVal knopf As String)
        Datenbank.Abfragen("CREATE TRIGGER IF NOT EXISTS Sperre BEFORE UPDATE ON Tabelle_Artikelliste WHEN OLD.Artikelkategorie = 'Suppen' BEGIN SELECT RAISE(ABORT, 'gesperrt'); END")
        Using bedienung As New Bedienung
            bedienung.Kategorie_waehlen("Suppen")
            bedienung.Steuerelement(Of Button)(knopf).PerformClick()
            Assert.Contains("gesperrt", bedienung.Meldungen.Last())
            Assert.True(bedienung.Steuerelement(Of GroupBox)("GroupBox2").Enabled)
        End Using
        Assert.Empty(Datenbank.Abfragen("Select * from Tabelle_Ereignisse where Beschreibung like '%Suppen%'").Rows)
    End Sub

End Class
