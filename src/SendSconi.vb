' Sends one command either by launching a local program or over TCP to another machine, choosing
' by stored settings. If setting 1 is "True", the path in setting 2 is started hidden, once per
' requested repetition, with the command as its argument. Otherwise setting 2 is used as a host
' name: the host is pinged, optionally woken with a magic packet (settings 6 and 3), and then sent
' one text message on the port from setting 4. The reply is checked for the word "erfolgreich".
' All work happens in the constructor, and every failure ends in a log entry rather than an
' exception.
Imports Microsoft.Win32
Imports System.Net.Sockets
Imports System.Text
Imports System.IO

Public Class SendSconi
    ''' <summary>
    ''' This is set to True only when the TCP reply contains "erfolgreich". It stays False in the
    ''' local-launch path and after any failure.
    ''' </summary>
    Private Angekommen As Boolean
#Region "New"
    ''' <summary>
    ''' Anzahl is the number of repetitions. The local path launches the program that many times,
    ''' while the TCP path sends the number once inside the message.
    ''' </summary>
    Public Sub New(ByRef Befehl As String, Optional ByVal Anzahl As Long = 1)
        Try
            ' The registry value is only logged. If the key is missing, Reg is Nothing and
            ' GetValue throws, which the outer Catch logs, and nothing is sent.
            Dim Reg As RegistryKey
            Reg = Registry.LocalMachine.OpenSubKey("Software\ConfigSconi")
            myLog("Pfad: " & (Reg.GetValue("ConfigSconi", "Error")))
            Reg.Close()

            ' Setting 2 is read once here and again below. In local mode it is treated as a file
            ' path, in TCP mode as a host name.
            Dim db_ServerClient As New myDB("SELECT Wert FROM tbl_Einstellungen WHERE ID=1", AbfrageArt.Art.Auswahlabfrage, True)
            Dim db_servername As New myDB("SELECT Wert FROM tbl_Einstellungen WHERe ID=2", AbfrageArt.Art.Auswahlabfrage, True)
            Dim db_port As New myDB("SELECT Wert FROM tbl_Einstellungen WHERe ID=4", AbfrageArt.Art.Auswahlabfrage, True)

            If db_ServerClient.DatenausgabeAsString(0, 0) = "True" Then
                myLog("Dieser Rechner ist der Server deshalb wird über SconiCenter gesendet...")
                Dim db_scname As New myDB("SELECT Wert FROM tbl_Einstellungen WHERe ID=2", AbfrageArt.Art.Auswahlabfrage, False)
                Dim scname As String = db_scname.DatenausgabeAsString(0, 0)
                myLog("Der Angegebene Pfad zu SconiCenter lautet: " & scname)
                If File.Exists(scname) Then
                    myLog("Pfad zur SconiCenter ist korrekt.")
                    Dim o As Long = 1
                    myLog("Sende das Signal " & Anzahl & " mal.")
                    ' An Anzahl of 0 or less launches nothing. Shell starts the program hidden and
                    ' returns without waiting for it.
                    For o = 1 To Anzahl
                        Shell(scname & " " & Befehl, vbHide)
                        myLog("Signal: " & Befehl & " gesendet!")
                    Next
                Else
                    myLog("Der Pfad zur SconiCenter.exe ist nicht korrekt, bitte prüfe den Pfad.", 2)
                    If Translate.AktSprache = "German" Then
                        myLog("FEHLER: Pfad zur Sconicenter.exe ist nicht korrekt.")
                    Else
                        myLog("Error: Can not find the sconicenter.exe")
                    End If

                End If
            Else
                myLog("Prüfe ob der Server erreichbar ist")
                ' The ping waits at most 1000 ms.
                If My.Computer.Network.Ping(db_servername.DatenausgabeAsString(0, 0), 1000) Then
                    myLog("Server ist erreichbar, Signal könnte versendet werden.")
                Else
                    myLog(" TCP-Client: Server ist nicht erreichbar")
                    Dim db_wol As New myDB("SELECT Wert FROM tbl_Einstellungen WHERE ID=6", AbfrageArt.Art.Auswahlabfrage, True)
                    ' When waking is disabled, the method leaves before connecting. When it is
                    ' enabled, the connection attempt follows whether the wake succeeded or
                    ' failed, with no wait in between.
                    If db_wol.DatenausgabeAsString(0, 0) = "True" Then
                        myLog(" TCP-Client: Sende MagicPaket...")
                        Try
                            Dim db_mac As New myDB("SELECT Wert FROM tbl_Einstellungen WHERE ID=3", AbfrageArt.Art.Auswahlabfrage, True)
                            If WakeOnLAN(db_mac.DatenausgabeAsString(0, 0)) = True Then
                            Else
                                myLog(" TCP-Client: Server konnte nicht geweckt werde.Signal wurde nicht versendet")
                            End If
                        Catch
                            myLog(" TCP-Client: Fehler bei wecken des Servers.")
                        End Try

                    Else
                        myLog("Server soll zum senden eines Signals NICHT geweckt werden also wird das senden abgebrochen!!")
                        Exit Sub
                    End If

                End If


                myLog(" TCP-Client: Dieser Rechner ist der Client deshalb wird über Server gesendet...")
                Dim client As New TcpClient

                myLog(" TCP-Client: Verbindung wird hergestellt über Port: " & db_port.DatenausgabeAsString(0, 0) & " zu Rechner " & db_servername.DatenausgabeAsString(0, 0))

                ' The port text is converted implicitly to a number. A connection failure throws
                ' and is logged by the outer Catch.
                client.Connect(db_servername.DatenausgabeAsString(0, 0), db_port.DatenausgabeAsString(0, 0))

                Dim netStream As NetworkStream = client.GetStream()

                If netStream.CanWrite And netStream.CanRead Then
                    myLog(" TCP-Client: Sende Signal an den Server. Signal: #" & Anzahl & "Befehl: " & Befehl)

                    ' For example, Anzahl 3 and Befehl "X" produce the ASCII message "SconiSignal:
                    ' #3Befehl: X", with no space before "Befehl".
                    Dim sendBytes As [Byte]() = [Encoding].ASCII.GetBytes("SconiSignal: #" & Anzahl & "Befehl: " & Befehl)
                    netStream.Write(sendBytes, 0, sendBytes.Length)

                    ' Receive the TcpServer.response.
                    ' Buffer to store the response bytes.
                    Dim bytes(client.ReceiveBufferSize) As [Byte]

                    ' Read the first batch of the TcpServer response bytes.
                    netStream.Read(bytes, 0, client.ReceiveBufferSize)
                    ' The array holds ReceiveBufferSize + 1 bytes and is decoded whole, so the
                    ' logged reply carries trailing zero characters. Only one Read is made, so a
                    ' reply longer than the buffer is cut off.
                    Dim returndata = [Encoding].ASCII.GetString(bytes)
                    myLog(" TCP-Client: Serverrückmeldung: " & returndata)

                    If InStr(returndata, "erfolgreich") > 0 Then
                        Angekommen = True
                        myLog("Serverrückmeldung: " & returndata)
                    Else
                        myLog("Serverrückmeldung: " & returndata)
                    End If
                    client.Close()
                ElseIf Not netStream.CanRead Then
                    client.Close()
                ElseIf Not netStream.CanWrite Then
                    client.Close()
                End If
            End If

        Catch ex As Exception
            ' Any exception in the whole sequence is logged at level 1 and swallowed, so creating
            ' the object never throws to the caller.
            myLog("Fehler beim senden des Signals" & ex.Message, 1)
        End Try
    End Sub
#End Region
End Class
