Imports System.Threading
Imports Xunit

''' <summary>
''' Die vier Bedingungsarten, jede einmal erfüllt und einmal nicht.
''' </summary>
Public Class BedingungenTests
    Private ReadOnly u As New Umgebung

    Private Function Bedingung(ByVal AktionID As Integer, ByVal Art As Integer, ByVal Text1 As String, Optional ByVal Text2 As String = "") As Boolean
        u.Sql(True, "INSERT INTO tbl_Bedingungen (AktionID, Aktive, Bedingungsart, Bed_Text1, Bed_Text2) VALUES (@p0, TRUE, @p1, @p2, @p3)", AktionID, Art, Text1, Text2)
        Return Bedingungen.b(AktionID)
    End Function

    <Fact> Public Sub SonnenzeitenModus1SperrtBeiTagModus0BeiNacht()
        ' Am Pol, an dem die Sonne heute nicht untergeht, ist den ganzen Tag Tag.
        Dim Auf, Unter As Date
        Dim ImmerAuf, ImmerUnter As Boolean
        Sonnenzeiten.SunTimes.Instance.CalculateSunRiseSetTimes(New Sonnenzeiten.SunTimes.LatitudeCoords(90, 0, 0, Sonnenzeiten.SunTimes.LatitudeCoords.Direction.North),
            New Sonnenzeiten.SunTimes.LongitudeCoords(0, 0, 0, Sonnenzeiten.SunTimes.LongitudeCoords.Direction.East), Now.Date, Auf, Unter, ImmerAuf, ImmerUnter)
        u.Sql(True, "UPDATE tbl_Einstellungen SET Wert=@p0 WHERE ID=7", If(ImmerAuf, "90", "-90"))
        u.Sql(True, "UPDATE tbl_Einstellungen SET Wert='0' WHERE ID=8")
        Assert.False(Bedingung(1, 1, "1"))
        Assert.True(Bedingung(2, 1, "0"))
        ' Am Äquator auf der Länge, deren heutiger Tag mindestens 6 Stunden vor oder nach jetzt liegt.
        Dim StundenSeitMitternachtUtc As Double = (Now.ToUniversalTime() - Date.SpecifyKind(Now.Date, DateTimeKind.Utc)).TotalHours
        u.Sql(True, "UPDATE tbl_Einstellungen SET Wert=@p0 WHERE ID=8", If(StundenSeitMitternachtUtc >= 12, "180", "-180"))
        u.Sql(True, "UPDATE tbl_Einstellungen SET Wert='0' WHERE ID=7")
        Assert.False(Bedingung(3, 1, "0"))
        Assert.True(Bedingung(4, 1, "1"))
    End Sub

    <Fact> Public Sub DateiMussExistieren()
        Assert.True(Bedingung(1, 2, u.Ordner & "/SconiPlugin.mdb"))
        Assert.False(Bedingung(2, 2, u.Ordner & "/fehlt.txt"))
    End Sub

    <Fact> Public Sub JetztZwischenZweiZeiten()
        ' Das Fenster von vier Minuten um jetzt darf nicht über Mitternacht reichen.
        Do While Now.TimeOfDay > New TimeSpan(23, 57, 0) Or Now.TimeOfDay < New TimeSpan(0, 3, 0)
            Thread.Sleep(10000)
        Loop
        Assert.True(Bedingung(1, 3, Now.AddMinutes(-2).ToShortTimeString(), Now.AddMinutes(2).ToShortTimeString()))
        Assert.False(Bedingung(2, 3, Now.AddHours(-3).ToShortTimeString(), Now.AddHours(-2).ToShortTimeString()))
    End Sub

    <Fact> Public Sub ProzessMussLaufen()
        Assert.True(Bedingung(1, 4, Process.GetCurrentProcess().ProcessName))
        Assert.False(Bedingung(2, 4, "gibtesnicht"))
    End Sub
End Class
