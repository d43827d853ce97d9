Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports MediaPortal.GUI.Library
Imports Xunit

''' <summary>
''' Senden als Server und als Client, Wecken des Servers und Signale beim Fensterwechsel.
''' </summary>
Public Class SendenTests
    ''' <summary>
    ''' A fresh environment for each test points setting 2 at the stub sender, which records each
    ''' command it gets in the send log.
    ''' </summary>
    Private ReadOnly u As New Umgebung

    <Fact> Public Sub ServerStartetDasSendeprogrammAnzahlMal()
        ' In server mode, SendSconi starts the send program once per count, so a count of 2 gives
        ' two S1 lines.
        Dim Signal As New SendSconi("S1", 2)
        Assert.Equal({"S1", "S1"}, u.Gesendet(2))
        ' Ein Pfad, den es nicht gibt, wird gemeldet und nichts läuft.
        u.Sql(False, "UPDATE tbl_Einstellungen SET Wert=@p0 WHERE ID=2", Path.Combine(u.Ordner, "fehlt"))
        ' With a missing program path nothing is launched. Gesendet without a minimum still waits
        ' its short grace period, so a late third line would show up.
        Signal = New SendSconi("S2", 1)
        Assert.Equal({"S1", "S1"}, u.Gesendet())
        Assert.Contains("sconicenter.exe", u.LogText().ToLower())
    End Sub

    <Fact> Public Sub ClientSendetUeberDenServer()
        ' Binding port 0 lets the system pick a free port, which is then released for the server
        ' to take. Local setting 1 set to False makes SendSconi go through that server.
        Dim Frei As New TcpListener(IPAddress.Loopback, 0)
        Frei.Start()
        Dim Port As Integer = DirectCast(Frei.LocalEndpoint, IPEndPoint).Port
        Frei.Stop()
        u.Sql(True, "UPDATE tbl_Einstellungen SET Wert=@p0 WHERE ID=4", Port.ToString())
        u.Sql(True, "UPDATE tbl_Einstellungen SET Wert='False' WHERE ID=1")
        Dim ServerLog As String = Path.Combine(u.Ordner, "server.log")
        Dim Start As New ProcessStartInfo("mono", """" & Path.Combine(Umgebung.Ausgabe, "SconiServer.exe") & """ " & Port & " """ & ServerLog & """") With {.UseShellExecute = False, .RedirectStandardOutput = True}
        Using Server As Process = Process.Start(Start)
            Try
                ' Waiting for the server's first output line makes sure it is listening before the
                ' signal is sent. Kill in Finally stops it even when an assertion fails.
                Server.StandardOutput.ReadLine()
                Dim Signal As New SendSconi("K7", 3)
                Assert.Equal({"K7", "K7", "K7"}, File.ReadAllLines(ServerLog))
                Assert.Contains("Serverrückmeldung: Signal K7 wurde 3 mal erfolgreich gesendet", u.LogText())
            Finally
                Server.Kill()
            End Try
        End Using
    End Sub

    <Fact> Public Sub WakeOnLanSendetDasMagicPaketAnEinstellung5()
        Using Empfaenger As New UdpClient(New IPEndPoint(IPAddress.Loopback, 12287))
            ' The timeout makes a missing packet fail after five seconds instead of hanging.
            Empfaenger.Client.ReceiveTimeout = 5000
            Assert.True(Parameter.WakeOnLAN("0011AABBCCDD"))
            Dim Absender As IPEndPoint = Nothing
            Dim Paket() As Byte = Empfaenger.Receive(Absender)
            ' The expected layout is one zero byte, six 0xFF bytes, then the six given bytes 16
            ' times from offset 7, with the last copy ending at byte 102.
            Assert.Equal(0, Paket(0))
            Assert.Equal(Enumerable.Repeat(CByte(255), 6), Paket.Skip(1).Take(6))
            For Wiederholung As Integer = 0 To 15
                Assert.Equal(New Byte() {&H0, &H11, &HAA, &HBB, &HCC, &HDD}, Paket.Skip(7 + 6 * Wiederholung).Take(6))
            Next
        End Using
    End Sub

    <Fact> Public Sub FensterwechselSendetAusgangsUndEingangssignal()
        u.Sql(True, "INSERT INTO tbl_MPActions VALUES (1, 101, 'Videos', '', 'Lampe', 0, 1, 1, '', 'W1aus'), (2, 102, 'Musik', 'Radio', '', 2, 0, 2, 'W2ein', '')")
        Umgebung.FensterRegistrieren()
        GUIWindowManager.ActivateWindow(101)
        GUIWindowManager.ActivateWindow(102)
        ' Leaving 101 sends its exit code once, and entering 102 sends its entry code twice.
        ' Sorting makes the check independent of the order in the log.
        Assert.Equal({"W1aus", "W2ein", "W2ein"}, u.Gesendet(3).OrderBy(Function(z) z))
    End Sub

    <Fact> Public Sub FensterwechselOhneErfuellteBedingungSendetNichts()
        u.Sql(True, "INSERT INTO tbl_MPActions VALUES (1, 103, 'Bilder', 'Radio', 'Lampe', 2, 1, 1, 'W3ein', 'W3aus')")
        ' A file-exists condition (type 2) on a missing file blocks both the entry and the exit
        ' code. Once it is deactivated, entering 103 again sends W3ein.
        u.Sql(True, "INSERT INTO tbl_Bedingungen VALUES (1, 103, TRUE, 2, @p0, '')", Path.Combine(u.Ordner, "fehlt"))
        Umgebung.FensterRegistrieren()
        GUIWindowManager.ActivateWindow(103)
        GUIWindowManager.ActivateWindow(104)
        Assert.Empty(u.Gesendet())
        u.Sql(True, "UPDATE tbl_Bedingungen SET Aktive=FALSE")
        GUIWindowManager.ActivateWindow(103)
        Assert.Equal({"W3ein"}, u.Gesendet(1))
    End Sub
End Class
