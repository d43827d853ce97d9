Imports System.IO
Imports MediaPortal.GUI.Library
Imports Xunit

''' <summary>
''' Das Hauptfenster 5260, bedient wie vom Host: Fenster registrieren, aktivieren, Aktionen senden.
''' </summary>
Public Class HauptfensterTests
    ''' <summary>
    ''' xUnit builds a new instance for each test, so each test gets its own data folder and
    ''' databases. u must stay declared before Bild, whose initializer reads u.Ordner.
    ''' </summary>
    Private ReadOnly u As New Umgebung
    Private ReadOnly Bild As String = Path.Combine(u.Ordner, "bild.png")
    Private Const Hoch = Action.ActionType.ACTION_MOVE_UP, Runter = Action.ActionType.ACTION_MOVE_DOWN, Auswahl = Action.ActionType.ACTION_SELECT_ITEM

    ''' <summary>
    ''' The image only needs to exist, so it is left empty. The Heizung row points at fehlt.png,
    ''' which is never created, to force the fallback image. The third and fourth values are
    ''' priority and distance, for example 1 and 7 m for Lampe.
    ''' </summary>
    Public Sub New()
        File.WriteAllText(Bild, "")
        u.Sql(False, "INSERT INTO tbl_Aktoren VALUES (1, 'Lampe', 1, 7, 'Lampe am Sofa', 'L1ein', 'L1aus', 'L1dimm', TRUE, 3, @p0, 'Wohnzimmer'), " &
              "(2, 'Heizung', 3, 2, 'Heizung im Bad', 'H2ein', 'H2aus', '', FALSE, 1, @p1, 'Bad'), (3, 'Beamer', 2, 5, 'Beamer an der Decke', 'B3ein', 'B3aus', '', FALSE, 1, @p0, 'Kino')",
              Bild, Path.Combine(u.Ordner, "fehlt.png"))
        ' Server setting 4 holds the sort code. Code 3 sorts by priority ascending, so the list
        ' starts with Lampe (1), then Beamer (2), then Heizung (3).
        u.Sql(False, "UPDATE tbl_Einstellungen SET Wert='3' WHERE ID=4")
    End Sub

    ''' <summary>
    ''' All plug-in windows must be registered before 5260 can be activated and fetched.
    ''' </summary>
    Private Function Oeffnen() As GUIWindow
        Umgebung.FensterRegistrieren()
        GUIWindowManager.ActivateWindow(5260)
        Return GUIWindowManager.GetWindow(5260)
    End Function

    Private Shared Function Eigenschaft(ByVal Name As String) As String
        Return GUIPropertyManager.Eigenschaften(Name)
    End Function

    ''' <summary>
    ''' DirectCast throws if the control is not a GUIImage, so a wrong control ID fails at once.
    ''' </summary>
    Private Shared Function Datei(ByVal Fenster As GUIWindow, ByVal ID As Integer) As String
        Return DirectCast(Fenster.Steuerelement(ID), GUIImage).FileName
    End Function

    <Fact> Public Sub HomeUndSetupStartenDenEditorUndWarten()
        Dim Plugin As ISetupForm = Umgebung.FensterRegistrieren()
        Dim Text As String = ""
        Assert.True(Plugin.GetHome(Text, "", "", ""))
        Assert.Equal("SconiControl", Text)
        Assert.Equal(5260, Plugin.GetWindowId())
        Assert.Equal("Zum Steuern der Wohnung per Sconi", Plugin.Description())
        ' Ein eigener Editor vorn im PATH, der erst nach einer Pause eine Marke schreibt.
        Dim Marke As String = Path.Combine(u.Ordner, "editor-lief")
        ' The fake notepad.exe sleeps 0.3 s before touching the marker. The check right after
        ' ShowPlugin therefore passes only if ShowPlugin waits for the editor to exit. Putting the
        ' folder first in PATH makes this script win over any other notepad.exe.
        Umgebung.Skript(Path.Combine(u.Ordner, "notepad.exe"), "sleep 0.3; touch " & Marke)
        Environment.SetEnvironmentVariable("PATH", u.Ordner & ":" & Environment.GetEnvironmentVariable("PATH"))
        Plugin.ShowPlugin()
        Assert.True(File.Exists(Marke))
    End Sub

    <Fact> Public Sub OeffnenZeigtAktorenInGespeicherterSortierungMitDetails()
        Dim Fenster As GUIWindow = Oeffnen()
        ' FindAktorItem matches names regardless of case and returns the list position, here 2 for
        ' Heizung. Text found only in a description, such as Sofa, gives -1.
        Assert.Equal({"Lampe", "Beamer", "Heizung"}, Umgebung.Eintraege(Fenster, 4))
        Assert.Equal(2, Parameter.FindAktorItem("heizung"))
        Assert.Equal(-1, Parameter.FindAktorItem("Sofa"))
        Assert.Equal("Lampe am Sofa", Eigenschaft("#description"))
        Assert.Equal("Priorität des Aktors: 1", Eigenschaft("#Priority"))
        Assert.Equal("Der Aktor ist 7 Meter vom Sender entfernt.", Eigenschaft("#Entfernung"))
        Assert.Equal("Aktor ist in Raum: Wohnzimmer", Eigenschaft("#inRoom"))
        Assert.Equal("Sconi Control - Control your Home", Eigenschaft("#header.label"))
        ' Lampe is the only row whose flag after its three codes is TRUE. It shows control 1022
        ' and hides 1023.
        Assert.True(Fenster.Steuerelement(1022).Visible)
        Assert.False(Fenster.Steuerelement(1023).Visible)
        Assert.Equal(Bild, Datei(Fenster, 51))
        Dim Sortierung As GUISortButtonControl = DirectCast(Fenster.Steuerelement(31), GUISortButtonControl)
        Assert.Equal({"Name", "Priorität", "Entfernung "}, Sortierung.SubItems)
        ' Code 3: Priorität aufsteigend, wie die Liste.
        Assert.Equal(1, Sortierung.SelectedItem)
        Assert.True(Sortierung.IsAscending)
    End Sub

    <Fact> Public Sub LeereAktorentabelleZeigtEineLeereListe()
        u.Sql(False, "DELETE FROM tbl_Aktoren")
        Dim Fenster As GUIWindow = Oeffnen()
        ' Moving and selecting on an empty list must not throw, and switch control 21 stays
        ' hidden.
        Umgebung.Aktion(Fenster, Runter)
        Umgebung.Aktion(Fenster, Auswahl)
        Assert.Empty(Umgebung.Eintraege(Fenster, 4))
        Assert.False(Fenster.Steuerelement(21).Visible)
    End Sub

    <Fact> Public Sub BlaetternZeigtDenGewaehltenAktorUndOhneBildDasErsatzbild()
        Dim Fenster As GUIWindow = Oeffnen()
        ' One step down from Lampe reaches Beamer, whose description, room and image replace
        ' Lampe's. Control 1022 hides because Beamer's flag is FALSE.
        Umgebung.Aktion(Fenster, Runter)
        Assert.Equal("Beamer an der Decke", Eigenschaft("#description"))
        Assert.Equal("Aktor ist in Raum: Kino", Eigenschaft("#inRoom"))
        Assert.False(Fenster.Steuerelement(1022).Visible)
        Assert.Equal(Bild, Datei(Fenster, 5))
        ' Heizung: ihre Bilddatei fehlt, beide Bilder zeigen die Datei aus Einstellung 1.
        Umgebung.Aktion(Fenster, Runter)
        Assert.Equal("Priorität des Aktors: 3", Eigenschaft("#Priority"))
        Assert.Equal("nopic.png", Datei(Fenster, 5))
        Assert.Equal("nopic.png", Datei(Fenster, 51))
        Umgebung.Aktion(Fenster, Hoch)
        Assert.Equal("Beamer an der Decke", Eigenschaft("#description"))
    End Sub

    <Fact> Public Sub AuswahlZeigtSchalterUndDimmerNurFuerDimmbare()
        Dim Fenster As GUIWindow = Oeffnen()
        ' Selecting an item shows switches 21, 22 and 23 and moves focus to 21. Focus is then put
        ' back on list 4 so the next move works. For Beamer, which is not dimmable, 23 stays
        ' hidden.
        Umgebung.Aktion(Fenster, Auswahl)
        Assert.True(Fenster.Steuerelement(21).Visible And Fenster.Steuerelement(22).Visible And Fenster.Steuerelement(23).Visible)
        Assert.True(Fenster.Steuerelement(21).Focus)
        GUIControl.FocusControl(5260, 4)
        Umgebung.Aktion(Fenster, Runter)
        Umgebung.Aktion(Fenster, Auswahl)
        Assert.False(Fenster.Steuerelement(23).Visible)
        Assert.True(Fenster.Steuerelement(21).Focus)
    End Sub

    <Fact> Public Sub EinAusUndDimmenSendenDieCodes()
        Dim Fenster As GUIWindow = Oeffnen()
        ' The first select opens Lampe's switches. The second triggers on-switch 21: L1ein is sent
        ' once, and focus returns to list 4.
        Umgebung.Aktion(Fenster, Auswahl)
        Umgebung.Aktion(Fenster, Auswahl)
        Assert.Equal({"L1ein"}, u.Gesendet(1))
        Assert.True(Fenster.Steuerelement(4).Focus)
        GUIControl.FocusControl(5260, 22)
        Umgebung.Aktion(Fenster, Auswahl)
        Assert.Equal({"L1ein", "L1aus"}, u.Gesendet(2))
        ' Control 23 dims by sending the on-code three times rather than L1dimm, matching the 3
        ' after Lampe's flag. The log grows from 2 to 5 lines.
        GUIControl.FocusControl(5260, 23)
        Umgebung.Aktion(Fenster, Auswahl)
        Assert.Equal({"L1ein", "L1aus", "L1ein", "L1ein", "L1ein"}, u.Gesendet(5))
    End Sub

    <Fact> Public Sub SortierschalterSpeichertCodeUndSortiertNeu()
        Dim Fenster As GUIWindow = Oeffnen()
        ' Each select on sort button 31 moves to the next sort and stores its code in server
        ' setting 4. From 3 it goes to 5, distance ascending (Heizung 2 m, Beamer 5 m, Lampe 7 m).
        ' The codes seen fit item index times two, plus one when ascending.
        GUIControl.FocusControl(5260, 31)
        Umgebung.Aktion(Fenster, Auswahl)
        Assert.Equal("5", New myDB("SELECT Wert FROM tbl_Einstellungen WHERE ID=4", 0).DatenausgabeAsString(0, 0))
        Assert.Equal({"Heizung", "Beamer", "Lampe"}, Umgebung.Eintraege(Fenster, 4))
        ' Nach dem letzten Eintrag zurück zum ersten, Richtung gewechselt: Code 0, Name absteigend.
        Umgebung.Aktion(Fenster, Auswahl)
        Assert.Equal("0", New myDB("SELECT Wert FROM tbl_Einstellungen WHERE ID=4", 0).DatenausgabeAsString(0, 0))
        Assert.Equal({"Lampe", "Heizung", "Beamer"}, Umgebung.Eintraege(Fenster, 4))
    End Sub

    <Fact> Public Sub TimerUndAmbienteOeffnenIhreFenster()
        Dim Fenster As GUIWindow = Oeffnen()
        ' Controls 32 and 33 open windows 5261 and 5262. Oeffnen is called again to return to 5260
        ' before the second button.
        GUIControl.FocusControl(5260, 32)
        Umgebung.Aktion(Fenster, Auswahl)
        Assert.Equal(5261, GUIWindowManager.ActiveWindow)
        Fenster = Oeffnen()
        GUIControl.FocusControl(5260, 33)
        Umgebung.Aktion(Fenster, Auswahl)
        Assert.Equal(5262, GUIWindowManager.ActiveWindow)
    End Sub
End Class
