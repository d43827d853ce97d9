Imports System.IO
Imports MediaPortal.GUI.Library
Imports Xunit

''' <summary>
''' Ambientes (Fenster 5262, clsAmbiente) und Timer (Fenster 5261, TimeWatch).
''' </summary>
Public Class AmbienteUndTimerTests
    ''' <summary>
    ''' xUnit builds a new instance of the test class for each Fact, so every test gets its own
    ''' Umgebung with its own folder, database and send log.
    ''' </summary>
    Private ReadOnly u As New Umgebung
    Private Const Hoch = Action.ActionType.ACTION_MOVE_UP, Runter = Action.ActionType.ACTION_MOVE_DOWN, Auswahl = Action.ActionType.ACTION_SELECT_ITEM

    <Fact> Public Sub AmbienteFensterZeigtAmbientesUndIhreAktionen()
        u.Sql(False, "INSERT INTO tbl_Ambiente VALUES (1, 'Kino'), (2, 'Nacht')")
        ' The second value of each row is the ID of its ambiente in tbl_Ambiente, so Kino owns K1
        ' and Nacht owns N1 and N2.
        u.Sql(False, "INSERT INTO tbl_AmbAktionen VALUES (1, 1, 'K1', 2, 100), (2, 2, 'N1', 2, 100), (3, 2, 'N2', 4, 100)")
        Umgebung.FensterRegistrieren()
        GUIWindowManager.ActivateWindow(5262)
        Dim Fenster As GUIWindow = GUIWindowManager.GetWindow(5262)
        Assert.Equal({"Kino", "Nacht"}, Umgebung.Eintraege(Fenster, 10))
        ' Down reaches list 10 only because activation put the focus on the window's default
        ' control. List 11 then has to follow the selection in list 10: index 1 gives Nacht's two
        ' actions, and Up goes back to Kino's one.
        Umgebung.Aktion(Fenster, Runter)
        Assert.Equal({"N1", "N2"}, Umgebung.Eintraege(Fenster, 11))
        Umgebung.Aktion(Fenster, Hoch)
        Assert.Equal({"K1"}, Umgebung.Eintraege(Fenster, 11))
    End Sub

    <Fact> Public Sub AuswahlFuehrtDieAktionenDesAmbientesAus()
        Dim Programm As String = Path.Combine(u.Ordner, "programm")
        ' The script appends the word programm to the file named by SCONI_SENDLOG, so running it
        ' shows up in u.Gesendet next to the sent signals.
        Umgebung.Skript(Programm, "echo programm >> ""$SCONI_SENDLOG""")
        u.Sql(False, "INSERT INTO tbl_Ambiente VALUES (1, 'Kino')")
        u.Sql(False, "INSERT INTO tbl_AmbAktionen VALUES (1, 1, 'Z1', 2, 300), (2, 1, 'Pause', 3, 300), (3, 1, @p0, 1, 300), (4, 1, 'Z2', 4, 300), (5, 1, @p1, 1, 300)",
              Path.Combine(u.Ordner, "fehlt"), Programm)
        Umgebung.FensterRegistrieren()
        GUIWindowManager.ActivateWindow(5262)
        Umgebung.Aktion(GUIWindowManager.GetWindow(5262), Auswahl)
        ' Five rows lead to three recorded lines, Z1, Z2 and then the script's line, in row order.
        ' The row that points at the missing file records nothing and only leaves the log message
        ' checked below.
        Assert.Equal({"Z1", "Z2", "programm"}, u.Gesendet(3))
        Assert.Contains("Die Datei in der Aktion existiert nicht", u.LogText())
    End Sub

    <Fact> Public Sub AmbienteMeldetStartFortschrittUndEndeUndLaesstSichAbbrechen()
        Dim Ambiente As New clsAmbiente("Test", "")
        Ambiente.AddAmbienteAction(New AmbAction("E1", AmbAction.ArtOfAction.SendSconi, 200))
        Ambiente.AddAmbienteAction(New AmbAction("E2", AmbAction.ArtOfAction.SendSconi, 200))
        Dim Ereignisse As New List(Of String)
        AddHandler Ambiente.AmbienteStart, Sub(s, e) Ereignisse.Add("Start")
        AddHandler Ambiente.UpdateProgress, Sub(s, e) Ereignisse.Add(e.ActualProgress & "/" & e.MaxProgress)
        AddHandler Ambiente.AmbienteFinish, Sub(s, e) Ereignisse.Add("Ende " & e.ActAmbienteName)
        Ambiente.StartAmbienteAction()
        ' The progress runs in five steps of 100 up to a maximum of 500, after one Start and
        ' before one Ende that carries the ambiente's name.
        Assert.Equal({"Start", "100/500", "200/500", "300/500", "400/500", "500/500", "Ende Test"}, Ereignisse)
        ' Abbruch beim ersten Fortschritt: keine weitere Aktion, kein Ende; das Maximum ist wieder 500.
        Ereignisse.Clear()
        ' This handler is added after the first run, so it only acts from the second run on. It
        ' sets AbortAction at the first progress event, which is why only Start and 100/500
        ' follow.
        AddHandler Ambiente.UpdateProgress, Sub(s, e) Ambiente.AbortAction = True
        Ambiente.StartAmbienteAction()
        Assert.Equal({"Start", "100/500"}, Ereignisse)
        ' Both runs are counted together here. The first run sent E1 and E2, and the aborted run
        ' still sent E1 before stopping. Sorting makes the check independent of the order in which
        ' the lines were recorded.
        Assert.Equal({"E1", "E1", "E2"}, u.Gesendet(3).OrderBy(Function(z) z))
    End Sub

    <Fact> Public Sub TimerFensterStartetTimerUndZeigtSeineMeldungen()
        u.Sql(False, "INSERT INTO tbl_Aktoren VALUES (1, 'Lampe', 1, 7, 'Lampe', 'L1ein', 'L1aus', '', FALSE, 1, '', 'Flur')")
        u.Sql(False, "INSERT INTO tbl_Timer VALUES (7, @p0, @p1, 'T7an', 2, 'T7aus', 1, FALSE), (8, @p2, @p3, 'T8an', 1, 'T8aus', 1, FALSE)",
              Now.AddSeconds(-1), Now.AddSeconds(2), Now.AddHours(-2), Now.AddHours(-1))
        Umgebung.FensterRegistrieren()
        GUIWindowManager.ActivateWindow(5260)
        GUIControl.FocusControl(5260, 32)
        ' Selecting control 32 in window 5260 is what has to open the timer window 5261 used
        ' below.
        Umgebung.Aktion(GUIWindowManager.GetWindow(5260), Auswahl)
        Dim Fenster As GUIWindow = GUIWindowManager.GetWindow(5261)
        ' Ein Timer, dessen Ende vorbei ist, sendet nichts und sagt es.
        Umgebung.Aktion(Fenster, Runter)
        Umgebung.Aktion(Fenster, Auswahl)
        Assert.StartsWith("Die Endzeit ist schon vorbei", GUIPropertyManager.Eigenschaften("#Timer.Meldung"))
        Assert.Empty(u.Gesendet())
        Umgebung.Aktion(Fenster, Hoch)
        Umgebung.Aktion(Fenster, Auswahl)
        ' Timer 7 began a second ago, so its start signal goes out at once, twice, and its end
        ' signal follows about two seconds later.
        Assert.Equal({"T7an", "T7an"}, u.Gesendet(2))
        Assert.Equal({"T7an", "T7an", "T7aus"}, u.Gesendet(3))
        ' GuiTimer adds every clicked timer to the shared Parameter.RunningTimer, including the
        ' expired timer 8, so only the last entry belongs to timer 7.
        Assert.Equal(7, Parameter.RunningTimer.Last().TimerID)
        ' The end message is expected only after the end signal has been recorded, so the property
        ' is read after a short wait.
        Threading.Thread.Sleep(200)
        Assert.StartsWith("Timer 7 beendet um", GUIPropertyManager.Eigenschaften("#Timer.Meldung"))
    End Sub

    <Fact> Public Sub TimerSendetDasStartsignalZurStartzeitUndEndetNachSeinerDauer()
        ' Beginnt in drei Sekunden: bis dahin geht nichts hinaus.
        Dim Spaeter As New TimeWatch(Now.AddSeconds(3), Now.AddSeconds(4), "V1an", "V1aus")
        Spaeter.StartTimer()
        Threading.Thread.Sleep(1000)
        Assert.Empty(u.Gesendet())
        ' The timer starts three seconds after creation, and only one second has passed at this
        ' point. This call must therefore keep waiting until the two lines are recorded.
        Assert.Equal({"V1an", "V1aus"}, u.Gesendet(2))
        ' Mit einer Dauer von zwei Sekunden: beginnt jetzt, endet danach.
        Dim Dauer As New TimeWatch(2) With {.StartSignal = "D1an", .EndSignal = "D1aus"}
        Dauer.StartTimer()
        ' The send log keeps the V1 lines, so the two D1 lines come after them as lines three and
        ' four.
        Assert.Equal({"V1an", "V1aus", "D1an", "D1aus"}, u.Gesendet(4))
    End Sub

    <Fact> Public Sub TimerMitWiederholungSendetImNeuenFensterGleicherLaengeErneut()
        Translate.AktuelleSprache()
        Dim Beginn As Date = Now.AddSeconds(-1)
        Dim Uhr As New TimeWatch(Beginn, Beginn.AddSeconds(2), "R1an", "R1aus") With {.Repeat = True}
        Dim Enden As Integer = 0
        ' With Abort set at the second end signal, exactly two windows run, and each sends R1an
        ' and R1aus once.
        AddHandler Uhr.TimeWatchEndSignalSend, Sub(s, e)
                                                   Enden += 1
                                                   e.Abort = Enden = 2
                                               End Sub
        Uhr.StartTimer()
        Assert.Equal({"R1an", "R1an", "R1aus", "R1aus"}, u.Gesendet(4).OrderBy(Function(z) z))
        ' After the first window the timer moved to a later window, past the old start plus one
        ' second, and the window is still two seconds long.
        Assert.True(Uhr.StartTime > Beginn.AddSeconds(1))
        Assert.Equal(2, Uhr.GetDurationInSeconds(Uhr.StartTime, Uhr.EndTime))
    End Sub
End Class
