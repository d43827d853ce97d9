' Decides whether an action, identified by the ID passed in, may run, by checking up to four kinds
' of stored conditions: sun times, file existence, time window and running process. Each check
' reads the active rows of its own Bedingungsart for that action from tbl_Bedingungen. A check
' with no such rows returns True, so an unconfigured condition type never blocks the action. The
' function b runs all four checks, logs each result and combines them.
Imports System.IO

Module Bedingungen
#Region "Bedingungsart"
    '1 = Sonnenzeiten
    '2 = Datei existier
    '3 = zwischen Zeit
    '4 = Prozess läuft

    Public Function b(ByVal WinID) As Boolean
        ' All four checks are evaluated and logged before combining, so the log shows every result
        ' even when an earlier check has already failed.
        Dim bed_sonne As Boolean = Bed_Sonnenzeiten(WinID)
        Dim bed_process As Boolean = Bed_ProcessRunning(WinID)
        Dim bed_file As Boolean = Bed_FileExist(WinID)
        Dim bed_zeit As Boolean = Bed_BetweenTime(WinID)

        myLog("Bedingung Sonnenzeiten:" & bed_sonne.ToString)
        myLog("Bedingung Prozess:" & bed_process.ToString)
        myLog("Bedingung File Existiert:" & bed_file.ToString)
        myLog("Bedingung zwischen Zeiten:" & bed_zeit.ToString)

        ' The result is True only when every single check returned True.
        If bed_sonne = True And bed_process = True And bed_file = True And bed_zeit = True Then
            Return True
        Else
            Return False
        End If
    End Function

    Public Function Bed_Sonnenzeiten(ByVal WinID As Integer) As Boolean

        ' Settings 7 and 8 supply latitude and longitude: the first returned row gives latitude
        ' and the second gives longitude. Assigning them to Long keeps whole degrees only.
        Dim db_Einst As New myDB("SELECT Wert FROM tbl_Einstellungen WHERE ID=7 OR ID=8", AbfrageArt.Art.Auswahlabfrage, True)
        Dim mLat As Long = db_Einst.DatenausgabeAsString(0, 0)
        Dim mLon As Long = db_Einst.DatenausgabeAsString(0, 1)



        ' If this action has no active sun condition, the sun check passes at once.
        Dim DBBedSunZeit As New myDB("SELECT * FROM tbl_Bedingungen WHERE AktionID=" & WinID & " AND Aktive=True AND Bedingungsart=1", AbfrageArt.Art.Auswahlabfrage, True)
        If DBBedSunZeit.Dcount = 0 Then
            Return True
        End If
        ' Only the first row whose Bed_Text1 is 0 or 1 decides, because both branches return
        ' immediately. Rows with any other value are skipped.
        For i = 0 To DBBedSunZeit.Dcount - 1
            If DBBedSunZeit.DatenausgabeAsString("Bed_Text1", i) = 0 Then
                'Z0 Sonne Auf z0ne Untergang
                Dim sun As Sonnenzeiten.SunTimes = Sonnenzeiten.SunTimes.Instance
                Dim latitude As Sonnenzeiten.SunTimes.LatitudeCoords = New Sonnenzeiten.SunTimes.LatitudeCoords(mLat, 0, 0, Sonnenzeiten.SunTimes.LatitudeCoords.Direction.North)
                Dim longitude As Sonnenzeiten.SunTimes.LongitudeCoords = New Sonnenzeiten.SunTimes.LongitudeCoords(mLon, 30, 0, Sonnenzeiten.SunTimes.LongitudeCoords.Direction.East)
                Dim riseTime As DateTime
                Dim setTime As DateTime
                Dim isSunAlwaysUp As Boolean = False
                Dim isSunAlwaysDown As Boolean = False
                ' riseTime and setTime are filled by reference for today's date. The always-up and
                ' always-down flags are filled but not consulted below.
                sun.CalculateSunRiseSetTimes(latitude, longitude, Now.Date, riseTime, setTime, isSunAlwaysUp, isSunAlwaysDown)
                myLog(Now.Date & " : Aufgang: " & riseTime.ToString & " ### Untergang: " & setTime.ToString)
                ' Mode 0 passes during daylight. Example: rise 07:10 and set 19:40 give True at
                ' 12:00, while at 20:00 Now > setTime gives False.
                If Now < riseTime Or Now > setTime Then
                    Return False
                Else
                    Return True
                End If

            ElseIf DBBedSunZeit.DatenausgabeAsString("Bed_Text1", i) = 1 Then
                'Z1 Sonne Auf z0ne Untergang
                Dim sun As Sonnenzeiten.SunTimes = Sonnenzeiten.SunTimes.Instance
                Dim latitude As Sonnenzeiten.SunTimes.LatitudeCoords = New Sonnenzeiten.SunTimes.LatitudeCoords(mLat, 0, 0, Sonnenzeiten.SunTimes.LatitudeCoords.Direction.North)
                Dim longitude As Sonnenzeiten.SunTimes.LongitudeCoords = New Sonnenzeiten.SunTimes.LongitudeCoords(mLon, 30, 0, Sonnenzeiten.SunTimes.LongitudeCoords.Direction.East)
                Dim riseTime As DateTime
                Dim setTime As DateTime
                Dim isSunAlwaysUp As Boolean = False
                Dim isSunAlwaysDown As Boolean = False
                sun.CalculateSunRiseSetTimes(latitude, longitude, Now.Date, riseTime, setTime, isSunAlwaysUp, isSunAlwaysDown)
                myLog(Now.Date & " : Aufgang: " & riseTime.ToString & " ### Untergang: " & setTime.ToString)
                ' Mode 1 is the inverse and passes only outside daylight. It gives False strictly
                ' between rise and set. At the exact rise or set moment both modes give True.
                If Now < setTime And Now > riseTime Then
                    Return False
                Else
                    Return True
                End If
            End If
        Next
        ' This is reached only when sun rows exist but none has Bed_Text1 0 or 1.
        Return False
    End Function

    Public Function Bed_FileExist(ByVal WinID As Integer) As Boolean
        Dim dbBedFile As New myDB("SELECT * FROM tbl_Bedingungen WHERE AktionID=" & WinID & " AND Aktive=True AND Bedingungsart=2", AbfrageArt.Art.Auswahlabfrage, True)
        ' The first row with a path longer than one character decides, using File.Exists. Shorter
        ' entries are skipped, and if no row decides the check passes.
        For i = 0 To dbBedFile.Dcount - 1
            If dbBedFile.DatenausgabeAsString("Bed_Text1", i).Length > 1 Then
                If File.Exists(dbBedFile.DatenausgabeAsString("Bed_Text1", i)) Then
                    Return True
                Else
                    Return False
                End If
            End If
        Next

        Return True
    End Function

    Public Function Bed_BetweenTime(ByVal WinID As Integer) As Boolean
        Dim dbBedBetweenTime As New myDB("SELECT * FROM tbl_Bedingungen WHERE AktionID=" & WinID & " AND Aktive=True AND Bedingungsart=3", AbfrageArt.Art.Auswahlabfrage, True)
        ' The first row with a non-empty Bed_Text1 decides. Bed_Text1 and Bed_Text2 are converted
        ' to Date as the start and end of the window. Both bounds are exclusive, so a time equal
        ' to either bound gives False.
        For i = 0 To dbBedBetweenTime.Dcount - 1
            If dbBedBetweenTime.DatenausgabeAsString("Bed_Text1", i).Length > 0 Then
                Dim date1 As Date = CType(dbBedBetweenTime.DatenausgabeAsString("Bed_Text1", i), Date)
                Dim date2 As Date = CType(dbBedBetweenTime.DatenausgabeAsString("Bed_Text2", i), Date)
                If Now.ToShortTimeString > date1 And Now.ToShortTimeString < date2 Then
                    Return True
                Else
                    Return False
                End If

            End If
        Next

        Return True
    End Function

    Public Function Bed_ProcessRunning(ByVal WinID As Integer) As Boolean
        Dim dbBedproc As New myDB("SELECT * FROM tbl_Bedingungen WHERE AktionID=" & WinID & " AND Aktive=True AND Bedingungsart=4", AbfrageArt.Art.Auswahlabfrage, True)
        ' The first row with a name longer than one character decides. Every running process is
        ' scanned and the check returns True on the first exact ProcessName match. ProcessName
        ' carries no file extension, so a stored name ending in ".exe" never matches.
        For i = 0 To dbBedproc.Dcount - 1
            If dbBedproc.DatenausgabeAsString("Bed_Text1", i).Length > 1 Then
                For Each proc As Process In Process.GetProcesses()
                    If proc.ProcessName = dbBedproc.DatenausgabeAsString("Bed_Text1", i) Then
                        Return True
                    End If
                Next
                Return False
            End If
        Next

        Return True
    End Function


#End Region
End Module
