Imports Xunit

''' <summary>
''' Datenbankzugriff (myDB), Sprachen (Translate) und Sonnenzeiten.
''' </summary>
Public Class DatenTests

    ''' <summary>
    ''' The rows go into the server database, and ordering by Priorität puts Radio (1) in row 0 and
    ''' Lampe (3) in row 1. DatenausgabeAsString takes a column position and a row.
    ''' DatenausgabeAsStringWithString takes a column name and a row, so both read the same grid.
    ''' </summary>
    <Fact> Public Sub MyDBLiestNachSqlUndTabelleNachNameUndPosition()
        Dim u As New Umgebung
        u.Sql(False, "INSERT INTO tbl_Aktoren (ID, Aktorenname, Priorität) VALUES (1, 'Lampe', 3), (2, 'Radio', 1)")
        Dim Abfrage As New myDB("SELECT Aktorenname, Priorität FROM tbl_Aktoren ORDER BY Priorität", 0)
        Assert.Equal(2, Abfrage.Dcount)
        Assert.Equal("Radio", Abfrage.DatenausgabeAsString(0, 0))
        Assert.Equal("3", Abfrage.DatenausgabeAsStringWithString("Priorität", 1))
        ' Given a table name and True, myDB loads that table directly without SQL, and its columns
        ' can then be read by name.
        Dim Tabelle As New myDB("tbl_Einstellungen", True)
        Assert.Equal("True", Tabelle.DatenausgabeAsString("Wert", 0))
    End Sub

    <Fact> Public Sub MyDBAktionsabfrageZaehltDatensaetze()
        Dim u As New Umgebung
        ' Mode 1 runs an action query, and AnzQuery reports the rows it changed. Translation IDs
        ' start at 0, so ID < 3 hits 0, 1 and 2, giving 3.
        Dim Aenderung As New myDB("UPDATE tbl_Translate SET German='x' WHERE ID < 3", 1, True)
        Assert.Equal(3, Aenderung.AnzQuery)
        Assert.Equal("x", New myDB("SELECT German FROM tbl_Translate WHERE ID=2", 0, True).DatenausgabeAsString(0, 0))
    End Sub

    <Fact> Public Sub MyDBFehlerWirdGemeldetUndLiefertLeereTabelle()
        Dim u As New Umgebung
        Dim Abfrage As myDB = Nothing
        ' The failing query must not throw. The error goes to the host's OK dialog, captured here
        ' from the console, and to the log. The object keeps an empty table, so Dcount reads 0.
        Dim Dialog As String = Umgebung.Konsole(Sub() Abfrage = New myDB("SELECT * FROM tbl_Gibtsnicht", 0))
        Assert.Equal(0, Abfrage.Dcount)
        Assert.Contains("[Dialog] Error in SconiPlugin", Dialog)
        Assert.Contains("tbl_Gibtsnicht", Dialog)
        Assert.Contains("Fehler beim laden der Daten", u.LogText())
    End Sub

    <Fact> Public Sub MyLogSchreibtInsLogUndZeigtFehlerImDialog()
        Dim u As New Umgebung
        ' The second argument picks the targets: 0 logs as Info only, 1 logs as Fehler and also
        ' opens the dialog, and 2 writes nowhere.
        Dim Dialog As String = Umgebung.Konsole(Sub()
                                                    Parameter.myLog("nur im Log", 0)
                                                    Parameter.myLog("auch im Dialog", 1)
                                                    Parameter.myLog("nirgends", 2)
                                                End Sub)
        Assert.Contains(":: SconiPlugin :: Info: nur im Log", u.LogText())
        Assert.Contains(":: SconiPlugin :: Fehler: auch im Dialog", u.LogText())
        Assert.DoesNotContain("nirgends", u.LogText())
        Assert.Contains("[Dialog] auch im Dialog", Dialog)
        Assert.DoesNotContain("nur im Log", Dialog)
    End Sub

    <Fact> Public Sub TranslateDeutschEnglischZeilenumbruchUndFehler()
        Dim u As New Umgebung
        ' A # in the stored text becomes a line break, as the check on ID 0 shows.
        u.Sql(True, "UPDATE tbl_Translate SET German='erste#zweite' WHERE ID=0")
        ' AktuelleSprache reads setting 9 when it is called, so it is called again after each
        ' change. An ID without a text, such as 260, comes back as ERROR.
        Translate.AktuelleSprache()
        Assert.Equal("Priorität", Translate.c(22))
        Assert.Equal("erste" & vbNewLine & "zweite", Translate.c(0))
        Assert.Equal("ERROR", Translate.c(260))
        u.Sql(False, "UPDATE tbl_Einstellungen SET Wert='English' WHERE ID=9")
        Translate.AktuelleSprache()
        Assert.Equal("Priority", Translate.c(22))
        ' Ohne lesbare Spracheinstellung gilt Deutsch.
        u.Sql(False, "DELETE FROM tbl_Einstellungen WHERE ID=9")
        Translate.AktuelleSprache()
        Assert.Equal("Priorität", Translate.c(22))
    End Sub

    <Fact> Public Sub SonnenzeitenBerlinZurSommersonnenwende()
        Dim Aufgang, Untergang As Date
        Dim ImmerAuf, ImmerUnter As Boolean
        ' The point is 52°31'12" N, 13°24'18" E. The window of four minutes either side of 2:43
        ' and 19:33 UTC absorbs rounding, and the times are compared in UTC.
        Sonnenzeiten.SunTimes.Instance.CalculateSunRiseSetTimes(
            New Sonnenzeiten.SunTimes.LatitudeCoords(52, 31, 12, Sonnenzeiten.SunTimes.LatitudeCoords.Direction.North),
            New Sonnenzeiten.SunTimes.LongitudeCoords(13, 24, 18, Sonnenzeiten.SunTimes.LongitudeCoords.Direction.East),
            #6/21/2024#, Aufgang, Untergang, ImmerAuf, ImmerUnter)
        ' Berlin: Aufgang 4:43, Untergang 21:33 Sommerzeit (UTC+2).
        Assert.InRange(Aufgang.ToUniversalTime(), #6/21/2024 2:39:00 AM#, #6/21/2024 2:47:00 AM#)
        Assert.InRange(Untergang.ToUniversalTime(), #6/21/2024 7:29:00 PM#, #6/21/2024 7:37:00 PM#)
        Assert.False(ImmerAuf Or ImmerUnter)
    End Sub

    <Fact> Public Sub SonnenzeitenPolarnachtOhneAufgang()
        Dim Aufgang, Untergang As Date
        Dim ImmerAuf, ImmerUnter As Boolean
        ' The negative degree value with North puts the point 80° south, where 21 June has no
        ' sunrise. ImmerUnter is set, ImmerAuf is not, and both times come back equal.
        Sonnenzeiten.SunTimes.Instance.CalculateSunRiseSetTimes(
            New Sonnenzeiten.SunTimes.LatitudeCoords(-80, 0, 0, Sonnenzeiten.SunTimes.LatitudeCoords.Direction.North),
            New Sonnenzeiten.SunTimes.LongitudeCoords(15, 0, 0, Sonnenzeiten.SunTimes.LongitudeCoords.Direction.East),
            #6/21/2024#, Aufgang, Untergang, ImmerAuf, ImmerUnter)
        Assert.True(ImmerUnter)
        Assert.False(ImmerAuf)
        Assert.Equal(Aufgang, Untergang)
    End Sub
End Class
