' Holds module-wide state and helpers used across the plugin. These cover the actor list with a
' name lookup, registry-based database paths, logging with an optional error dialog, image
' scaling, Wake-on-LAN with ping retries and the window-change hook. Several helpers read single
' values from tbl_Einstellungen by row ID through myDB. Versuch carries the retry count between
' recursive WakeOnLAN calls, and AltID carries the last seen window ID between CheckWindows calls.
Imports MediaPortal
Imports MediaPortal.Player
Imports MediaPortal.GUI.Library
Imports MediaPortal.Global
Imports MediaPortal.Util
Imports MediaPortal.Dialogs
Imports Microsoft.Win32
Imports System.Drawing
Imports System.Net.Sockets
Module Parameter
    Friend Aktoren As New List(Of clsAktoren)
    ''' <summary>
    ''' Starts two minutes before the moment the module is initialized.
    ''' </summary>
    Public LetzteDB_Abfrage As Date = DateAdd(DateInterval.Minute, -2, Now())
    Friend RunningTimer As New List(Of TimeWatch)
    Friend TimerLastRepeat As Boolean = False
    Friend StopperLastRepeat As Boolean = False
    ''' <summary>
    ''' Versuch is reset to zero both when the server answers and when the retries run out. AltID
    ''' starts at 0.
    ''' </summary>
    Private Versuch As Long = 0
    Private AltID As Integer = 0

    ''' <summary>
    ''' Names are compared case-insensitively. With no match the result is -1.
    ''' </summary>
    Friend Function FindAktorItem(ByVal Aktorenname As String) As Integer
        For i As Long = 0 To Aktoren.Count - 1
            If Aktoren.Item(i).Aktorenname.ToLower = Aktorenname.ToLower Then
                Return i
            End If
        Next
        Return -1
    End Function


    Public Function DBPfad_local() As String
        Dim regKey As Microsoft.Win32.RegistryKey
        ' The key is opened under HKLM for reading. If the value is missing, the text Error
        ' becomes the folder part of the returned path.
        regKey = Registry.LocalMachine.OpenSubKey("Software\ConfigSconi")
        myLog("Pfad: " & regKey.GetValue("ConfigSconi", "Error"))
        DBPfad_local = regKey.GetValue("ConfigSconi", "Error") & "\SconiPlugin_local.mdb"
        regKey.Close()
    End Function
    Public Function DBPfad() As String
        Dim regKey As Microsoft.Win32.RegistryKey
        ' This reads the same value name as DBPfad_local, but under a separate key. If the key
        ' itself is absent, OpenSubKey returns Nothing and GetValue below throws.
        regKey = Registry.LocalMachine.OpenSubKey("Software\ConfigSconi-DBPfad")
        myLog("Pfad ServerDB: " & regKey.GetValue("ConfigSconi", "Error"))
        DBPfad = regKey.GetValue("ConfigSconi", "Error") & "\SconiPlugin.mdb"
        regKey.Close()
    End Function
    Public Function ResizeImage(ByVal img As Image, ByVal MaxX As Integer, ByVal MaxY As Integer) As Image
        If img Is Nothing Then Return Nothing
        ' The larger of the two ratios scales both sides, so the result fits inside MaxX by MaxY
        ' with the aspect kept. For example, 800x600 into 400x400 gives ratios 2 and 1.5, so the
        ' result is 400x300. Smaller images are enlarged the same way.
        Dim xScale As Double = CDbl(img.Width) / MaxX
        Dim yScale As Double = CDbl(img.Height) / MaxY
        If xScale > yScale Then
            Return img.GetThumbnailImage(CInt(img.Width / xScale), CInt(img.Height / xScale), Nothing, IntPtr.Zero)
        End If
        Return img.GetThumbnailImage(CInt(img.Width / yScale), CInt(img.Height / yScale), Nothing, IntPtr.Zero)

    End Function
    Public Function LoadNoPic() As String
        Dim Bildchen As New myDB("SELECT Wert FROM tbl_Einstellungen WHERE ID=1", AbfrageArt.Art.Auswahlabfrage, False)
        LoadNoPic = Bildchen.DatenausgabeAsString(0, 0)

    End Function
    ''' <summary>
    ''' Type 0 writes a debug line, and type 1 writes an error line plus a modal OK dialog over the
    ''' active window. Other values log nothing. The result is never assigned, so it is always
    ''' False.
    ''' </summary>
    Public Function myLog(ByVal LogText As String, Optional ByVal LogArt As Long = 0) As Boolean
        Select Case LogArt
            Case 0
                Log.Debug(":: SconiPlugin :: Info: " & LogText)
            Case 1
                Log.Error(":: SconiPlugin :: Fehler: " & LogText)
                Dim dlg As GUIDialogOK = DirectCast(GUIWindowManager.GetWindow(GUIWindow.Window.WINDOW_DIALOG_OK), GUIDialogOK)
                dlg.SetHeading("Error in SconiPlugin")
                dlg.SetLine(1, "Error")
                dlg.SetLine(2, LogText)
                dlg.DoModal(GUIWindowManager.ActiveWindow)
        End Select
    End Function
    Public Function WakeOnLAN(ByVal MACAddress As String) As Boolean
        Dim udpClient As New UdpClient

        Dim i As Integer = 0
        Dim Data() As Byte = New [Byte](1024) {}
        Dim j As Integer = 0

        ' The target address comes from settings row 5, and the packet goes to UDP port 12287 with
        ' broadcasting enabled on the socket.
        Dim Broadcast As New myDB("SELECT Wert FROM tbl_Einstellungen WHERE ID=5", AbfrageArt.Art.Auswahlabfrage, True)
        udpClient.Connect(Broadcast.DatenausgabeAsString(0, 0), 12287)

        udpClient.Client.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.Broadcast, 1)

        ' The payload is six 255 bytes followed by the MAC repeated 16 times. The MAC must be 12
        ' hex digits without separators, since each pair at offsets 0 to 10 is parsed as one byte.
        For n = 0 To 5
            i = i + 1
            Data(i) = 255
        Next


        For rep = 0 To 15
            j = 0
            For pos = 0 To 5

                i = i + 1
                Data(i) = Byte.Parse(MACAddress.Substring(j, 2), System.Globalization.NumberStyles.HexNumber)
                j = j + 2
            Next
        Next
        myLog("MagikPaket wird an MAC-Adresse " & MACAddress & " gesendet...")

        udpClient.Send(Data, 1024)
        udpClient.Close()
        myLog("Das Magicpaket wurde an den Server gesendet gesendet warte bis Server bereit...")
        myLog("Versuche Server zu erreichen...")

        Dim ServerIP As New myDB("SELECT Wert FROM tbl_Einstellungen WHERE ID=2", AbfrageArt.Art.Auswahlabfrage, True)

        If My.Computer.Network.Ping(ServerIP.DatenausgabeAsString(0, 0), 5000) Then
            myLog("Server ist online Signal könnte gesendet werden")
            Versuch = 0
            Return True
        End If
        ' Retries use the MAC from settings row 3, not the argument. With Versuch starting at 0,
        ' calls one to ten recurse and the eleventh returns False, so at most 11 packets and pings
        ' are sent.
        If Versuch < 10 Then
            myLog("Server ist noch nicht online, versuche nochmals. Versuch " & Versuch & " von 10")
            Versuch = Versuch + 1
            Dim MAC As New myDB("SELECT Wert FROM tbl_Einstellungen WHERE ID=3", AbfrageArt.Art.Auswahlabfrage, True)
            Return WakeOnLAN(MAC.DatenausgabeAsString(0, 0))
        Else
            myLog("Server konnte nach 10 versuchen immer noch nicht erreicht werden. Vorgang wird abgebrochen", 2)
            Versuch = 0
            Return False
        End If

    End Function
    Public Function CheckWindows(ByVal ID As Integer) As Boolean

        ' Nothing is queried while the window ID is unchanged. On a change, the exit entry of the
        ' old window (columns 4, 9 and 7) is handled before the entry of the new window (columns
        ' 3, 8 and 7).
        If AltID <> ID Then

            Try
                Dim InID, OutID As myDB
                Dim SendOuts, SendIns As SendSconi
                myLog("Die WindowID hat sich geändert prüfe ob ein Sconisignal für den Ausgang für die ID " & AltID & " hinterlegt ist.")
                OutID = New myDB("SELECT * FROM tbl_MPActions WHERE MP_id=" & AltID, AbfrageArt.Art.Auswahlabfrage, True)
                If OutID.Dcount > 0 Then
                    ' A column 4 text longer than two characters counts as a stored exit signal.
                    If OutID.Dcount > 0 And OutID.DatenausgabeAsString(4, 0).Length > 2 Then
                        myLog("Für diese ID ist das Signal " & OutID.DatenausgabeAsString(9, 0) & " hinterlegt.")
                        myLog("Das Signal gehört zu " & OutID.DatenausgabeAsString(4, 0) & ".")
                        If Bedingungen.b(AltID) Then SendOuts = New SendSconi(OutID.DatenausgabeAsString(9, 0), OutID.DatenausgabeAsString(7, 0))
                    Else
                        myLog("Keine Signal für diese ID hinterlegt")
                    End If
                End If
                myLog("Prüfe ob ein Sconisignal für die ID " & ID & " für den Eingang hinterlegt ist.")
                InID = New myDB("SELECT * FROM tbl_MPActions WHERE MP_id=" & ID, AbfrageArt.Art.Auswahlabfrage, True)
                If InID.Dcount > 0 Then
                    If InID.Dcount > 0 And InID.DatenausgabeAsString(3, 0).Length > 2 Then
                        myLog("Für diese ID ist das Signal " & InID.DatenausgabeAsString(8, 0) & " hinterlegt.")
                        myLog("Das Signal gehört zu " & InID.DatenausgabeAsString(3, 0) & ".")
                        If Bedingungen.b(ID) Then SendIns = New SendSconi(InID.DatenausgabeAsString(8, 0), InID.DatenausgabeAsString(7, 0))


                    Else
                        myLog("Keine Signal für diese ID hinterlegt")
                    End If
                End If
                InID = Nothing
                OutID = Nothing
                AltID = ID
                Return True
            Catch ex As Exception
                ' AltID still advances, so the same change is not handled again. Exit Function
                ' leaves the result unset, so this path returns False.
                AltID = ID
                Call myLog("Fehler beim Action 'ID Wechsel'.... Fehler: " & ex.ToString, 1)
                Exit Function
            End Try


        End If
        Return True
    End Function

End Module
