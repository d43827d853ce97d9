''' <summary>
''' Mit dieser Klasse kann eine Uhr implementiert werden, die Anfangen/Stopp-Zeiten ermöglicht/übernimmt um daraus konkrete Ereignisse zu starten/zu stoppen
''' </summary>
''' <remarks>Mit den Methoden StartTimer und StopTimer wird die Uhr gestartet oder angehalten. Das gleichzeitige Treffen von Start- oder Endzeit, oder die Verstreichung des Intervalls der angeschlossenen Events, lässt die Events feuern und entsprechend reagieren. So werden von der Hauptanwendung Signale an die entsprechenden Arbeitsstationen gepostet.</remarks>
Public Class TimeWatch
    ''' <summary>
    ''' Events raised from StartInBackground run on a thread-pool thread or on the background
    ''' thread, not on the UI thread. Windows Forms handlers must marshal before touching controls.
    ''' </summary>
    Public Event TimeWatchStart(ByVal sender As Object, ByVal e As TimeWatchEventArgs)
    Public Event TimeWatchStop(ByVal sender As Object, ByVal e As TimeWatchEventArgs)
    Public Event TimeWatchProgessChanged(ByVal sender As Object, ByVal e As TimeWatchEventArgs)
    Public Event TimeWatchMessageChanged(ByVal sender As Object, ByVal e As TimeWatchEventArgs)
    Public Event TimeWatchStartSignalSend(ByVal sender As Object, ByVal e As TimeWatchEventArgs)
    Public Event TimeWatchEndSignalSend(ByVal sender As Object, ByVal e As TimeWatchEventArgs)
    Dim WatchTimer As System.Timers.Timer


    ''' <summary>
    ''' Startzeit
    ''' </summary>
    Private _StartTime As Date = Now
    ''' <summary>
    ''' Eigenschaft für Get/Set für Startzeit
    ''' </summary>
    Public Property StartTime() As Date
        Get
            Return _StartTime
        End Get
        Set(ByVal Value As Date)
            _StartTime = Value
        End Set
    End Property
    ''' <summary>
    ''' Endzeit
    ''' </summary>
    Private _EndTime As Date = DateAdd(DateInterval.Minute, 10, Now)
    ''' <summary>
    ''' Enthält Get/Set-Eigenschaft für Endzeit
    ''' </summary>
    Public Property EndTime() As Date
        Get
            Return _EndTime
        End Get
        Set(ByVal Value As Date)
            _EndTime = Value
        End Set
    End Property


    ''' <summary>
    ''' Dauer
    ''' </summary>
    Private _Duration As Integer = GetDurationInSeconds(StartTime, EndTime)
    ''' <summary>
    ''' Enthält Get/Set-Eigenschaft für Dauer
    ''' </summary>
    Public Property Duration() As Integer
        Get
            Return _Duration
        End Get
        Set(ByVal Value As Integer)
            _Duration = Value
        End Set
    End Property

    ''' <summary>
    ''' Intervall für Timer
    ''' </summary>
    Private _TickInterval As Integer = 1000
    ''' <summary>
    ''' Enthält Get/Set-Eigenschaft für Timer-Intervall
    ''' </summary>
    Public Property TickInterval() As Integer
        Get
            Return _TickInterval
        End Get
        Set(ByVal Value As Integer)
            _TickInterval = Value
        End Set
    End Property

    ''' <summary>
    ''' ID für Timer
    ''' </summary>
    Private _TimerID As Integer = 0
    ''' <summary>
    ''' Enthält Get/Set-Eigenschaft für Timer-ID
    ''' </summary>
    Public Property TimerID() As Integer
        Get
            Return _TimerID
        End Get
        Set(ByVal Value As Integer)
            _TimerID = Value
        End Set
    End Property

    ''' <summary>
    ''' Startsignal
    ''' </summary>
    Private _StartSignal As String = ""
    ''' <summary>
    ''' Enthält Get/Set-Eigenschaft für Startsignal
    ''' </summary>
    Public Property StartSignal() As String
        Get
            Return _StartSignal
        End Get
        Set(ByVal Value As String)
            _StartSignal = Value
        End Set
    End Property

    ''' <summary>
    ''' Anzahl der zu sendenden Startsignale an Empfänger
    ''' </summary>
    Private _StartSignalAnz As Integer = 1
    ''' <summary>
    ''' Enthält Get/Set-Eigenschaft für Anzahl der Startsignale
    ''' </summary>
    Public Property StartSignalAnz() As Integer
        Get
            Return _StartSignalAnz
        End Get
        Set(ByVal Value As Integer)
            _StartSignalAnz = Value
        End Set
    End Property

    ''' <summary>
    ''' Endsignal
    ''' </summary>
    Private _EndSignal As String = ""
    ''' <summary>
    ''' Enthält Get/Set-Eigenschaft für Endsignal
    ''' </summary>
    Public Property EndSignal() As String
        Get
            Return _EndSignal
        End Get
        Set(ByVal Value As String)
            _EndSignal = Value
        End Set
    End Property

    ''' <summary>
    ''' Anzahl der zu sendenden Endsignale an Empfänger
    ''' </summary>
    Private _EndSignalAnz As Integer = 1
    ''' <summary>
    ''' Enthält Get/Set-Eigenschaft für Anzahl der Endsignale
    ''' </summary>
    Public Property EndSignalAnz() As Integer
        Get
            Return _EndSignalAnz
        End Get
        Set(ByVal Value As Integer)
            _EndSignalAnz = Value
        End Set
    End Property

    ''' <summary>
    ''' Eigenschaft, die bestimmt, ob Event ständig wiederholt wird(neues Anstoßen)
    ''' </summary>
    Private _Repeat As Boolean = False
    ''' <summary>
    ''' Enthält Get/Set-Eigenschaft für Wiederholung
    ''' </summary>
    Public Property Repeat() As Boolean
        Get
            Return _Repeat
        End Get
        Set(ByVal Value As Boolean)
            _Repeat = Value
        End Set
    End Property

    ''' <summary>
    ''' Argumente für Events
    ''' </summary>
    Dim eTemp As TimeWatchEventArgs
    ''' <summary>
    ''' Ob das Startsignal dieses Laufs schon gesendet wurde
    ''' </summary>
    Private StartSignalGesendet As Boolean = False

    ''' <summary>
    ''' Default-New-Funktion
    ''' </summary>
    Sub New()
    End Sub

    ''' <summary>
    ''' New-Funktion mit Angabe der Dauer
    ''' </summary>
    ''' <param name="intDuration">Dauer</param>
    Sub New(ByVal intDuration As Integer, Optional ByVal TimerInterval As Integer = 1000)
        ' StartTimer recomputes Duration from StartTime and EndTime, so EndTime lies intDuration
        ' seconds after StartTime.
        Duration = intDuration
        EndTime = DateAdd(DateInterval.Second, intDuration, StartTime)
        TickInterval = TimerInterval
    End Sub

    ''' <summary>
    ''' New-Funktion mit Angabe der Start- und Endzeit
    ''' </summary>
    ''' <param name="dStartTime">Startzeit</param>
    ''' <param name="dEndTime">Endzeit</param>
    Sub New(ByVal dStartTime As Date, ByVal dEndTime As Date, Optional ByVal TimerInterval As Integer = 1000)
        StartTime = dStartTime
        EndTime = dEndTime
        TickInterval = TimerInterval
    End Sub

    ''' <summary>
    ''' New-Funktion mit Angabe der Start- und Enstignale
    ''' </summary>
    ''' <param name="SignalStart">Startsignal</param>
    ''' <param name="SignalEnd">Endsignal</param>
    Sub New(ByVal SignalStart As String, ByVal SignalEnd As String, Optional ByVal TimerInterval As Integer = 1000)
        StartSignal = SignalStart
        EndSignal = SignalEnd
        TickInterval = TimerInterval
    End Sub

    ''' <summary>
    ''' New-Funktion mit Angabe der Start- und Endzeit und der Start- und Enstignale
    ''' </summary>
    ''' <param name="dStartTime">Startzeit</param>
    ''' <param name="dEndTime">Endzeit</param>
    ''' <param name="SignalStart">Startsignal</param>
    ''' <param name="SignalEnd">Endsignal</param>
    Sub New(ByVal dStartTime As Date, ByVal dEndTime As Date, ByVal SignalStart As String, ByVal SignalEnd As String, Optional ByVal TimerInterval As Integer = 1000)
        StartTime = dStartTime
        EndTime = dEndTime
        StartSignal = SignalStart
        EndSignal = SignalEnd
        TickInterval = TimerInterval
    End Sub
    ''' <summary>
    ''' Starten des Timers
    ''' </summary>
    Public Sub StartTimer()
        ' This thread runs StartInBackground once, at the end of StartTimer. Later runs come from the
        ' timer ticks.
        Dim myWatchThread As New System.Threading.Thread(AddressOf StartInBackground)

        WatchTimer = New System.Timers.Timer
        ' Interval is in milliseconds, so the default 1000 gives one tick per second.
        ' System.Timers.Timer rejects values <= 0.
        WatchTimer.Interval = TickInterval
        '       Init Timer event arguments

        Dim temp As New TimeWatchEventArgs
        temp.StartSignal = StartSignal
        temp.EndSignal = EndSignal

        'Way to close
        If StartTime = EndTime Then
            Duration = 0
            temp.Duration = 0
            '            Starting time and end time have the same string value
            temp.Message = Translate.c(252) + " " + Now.ToLongTimeString
            RaiseEvent TimeWatchMessageChanged(Me, temp)
            Exit Sub
        End If

        temp.State = myWatchThread.ThreadState
        temp.TimerID = TimerID

        Duration = GetDurationInSeconds(StartTime, EndTime)
        temp.Duration = GetDurationInSeconds(StartTime, EndTime)
        ' Percent of the window elapsed. Example: start 10:00:00, end 10:10:00 (600 s), now
        ' 10:03:00 gives 100*180/600 = 30. It is negative before the start and is rounded to
        ' Integer by the property.
        temp.ActualProgress = 100 * DateDiff(DateInterval.Second, StartTime, Now) / GetDurationInSeconds(StartTime, EndTime)
        If temp.StartTime < Now Then
            temp.StartTime = Now
        Else : temp.StartTime = StartTime
        End If
        temp.StartTime = StartTime
        temp.EndTime = EndTime

        ' An end time already in the past ends setup here: no signal, no ticks, progress reset to
        ' 0.
        If EndTime < Now Then
            Duration = 0
            temp.Duration = 0
            '            The end time is yet reached. We can not start this thread.
            temp.Message = Translate.c(253) + " " + Now.ToLongTimeString
            RaiseEvent TimeWatchMessageChanged(Me, temp)
            temp.ActualProgress = 0
            Exit Sub
        End If

        ' The same argument object is reused for every later event, so handlers must copy any
        ' values they keep. Nothing in this class sets Abort; the timer stops early only when a
        ' handler sets Abort on this object.
        eTemp = temp

        ' Each tick runs StartInBackground on a thread-pool thread. Ticks can overlap if a run
        ' takes longer than TickInterval.
        AddHandler WatchTimer.Elapsed, AddressOf StartInBackground
        WatchTimer.Enabled = True
        myWatchThread.IsBackground = True
        myWatchThread.Priority = Threading.ThreadPriority.BelowNormal

        eTemp.Repeat = Repeat

        ' A start time still ahead leaves the start signal to the first run that reaches it.
        StartSignalGesendet = StartTime < Now
        If StartSignalGesendet Then
            eTemp.Message = Translate.c(254) + " " + eTemp.TimerID.ToString + ": " + eTemp.StartSignal
            RaiseEvent TimeWatchMessageChanged(Me, eTemp)

            ' Only the constructor call matters here; the object is not kept. The start signal goes
            ' out before TimeWatchStartSignalSend is raised.
            Dim Sig As New SendSconi(StartSignal, StartSignalAnz)

            RaiseEvent TimeWatchStartSignalSend(Me, eTemp)
        End If
        eTemp.Message = "Timer " + eTemp.TimerID.ToString + " " + Translate.c(255) + " " + Now.ToLongTimeString + ", " + Translate.c(256) + " " + CStr(eTemp.Duration) + " " + Translate.c(145)
        RaiseEvent TimeWatchStart(Me, eTemp)
        RaiseEvent TimeWatchMessageChanged(Me, eTemp)
        ' Started last so that the first run sees eTemp fully set up.
        myWatchThread.Start()
    End Sub

    ''' <summary>
    ''' Private Funktion, die eigentliche Arbeit ausführt
    ''' </summary>
    Private Sub StartInBackground()
        ' Reset on every tick. Before the start time, the progress event therefore reports 0.
        eTemp.ActualProgress = 0
        eTemp.StartTime = StartTime
        eTemp.EndTime = EndTime
        ' The abort path stops and disposes the timer, and clears Repeat on the event arguments.
        If eTemp.Abort Then
            WatchTimer.Stop()
            WatchTimer.Enabled = False
            eTemp.Repeat = False
            eTemp.TimerID = TimerID
            eTemp.Message = "Timer " + eTemp.TimerID.ToString + " " + Translate.c(257) + " " + Now.ToString + " !!!!!!"
            RaiseEvent TimeWatchStop(Me, eTemp)
            RaiseEvent TimeWatchMessageChanged(Me, eTemp)
            WatchTimer.Dispose()
        Else
            ' Until StartTime is reached, only progress events are raised and no signal is sent.
            If StartTime < Now Then
                eTemp.TimerID = TimerID
                If Not StartSignalGesendet Then
                    StartSignalGesendet = True
                    eTemp.Message = Translate.c(254) + " " + eTemp.TimerID.ToString + ": " + eTemp.StartSignal
                    RaiseEvent TimeWatchMessageChanged(Me, eTemp)
                    Dim Sig As New SendSconi(StartSignal, StartSignalAnz)
                    RaiseEvent TimeWatchStartSignalSend(Me, eTemp)
                End If
                eTemp.ActualProgress = 100 * DateDiff(DateInterval.Second, StartTime, Now) / GetDurationInSeconds(StartTime, EndTime)
                eTemp.Duration = Duration

                RaiseEvent TimeWatchProgessChanged(Me, eTemp)

                If eTemp.EndTime <= Now Or eTemp.Abort Then
                    eTemp.ActualProgress = 0
                    ' Each step checks Abort again, because a handler raised in between may have
                    ' set it. For example, an abort set in the message handler suppresses the end
                    ' signal.
                    If Not eTemp.Abort Then
                        eTemp.Message = Translate.c(258) + " " + eTemp.TimerID.ToString + ": " + eTemp.EndSignal
                    End If
                    If Not eTemp.Abort Then
                        RaiseEvent TimeWatchMessageChanged(Me, eTemp)
                    End If
                    If Not eTemp.Abort Then
                        Dim Sig As New SendSconi(EndSignal, EndSignalAnz)
                    End If
                    If Not eTemp.Abort Then
                        RaiseEvent TimeWatchEndSignalSend(Me, eTemp)
                    End If
                    eTemp.Message = "Timer " + eTemp.TimerID.ToString + " " + Translate.c(259) + " " + Now.ToLongTimeString
                    If eTemp.Abort Then
                        eTemp.Message = "Timer " + eTemp.TimerID.ToString + " " + Translate.c(257) + " " + Now.ToString + " !!!!!!"
                    End If
                    RaiseEvent TimeWatchStop(Me, eTemp)
                    RaiseEvent TimeWatchMessageChanged(Me, eTemp)
                    ' Repeat uses the class property, not eTemp.Repeat. The new window starts now
                    ' with the same length: Duration 600 and a tick at 10:10:01 give 10:10:01 to
                    ' 10:20:01. The timer keeps running and the start signal is sent again.
                    If Repeat And Not eTemp.Abort Then
                        StartTime = Now
                        EndTime = DateAdd(DateInterval.Second, Duration, StartTime)
                        eTemp.Duration = Duration
                        eTemp.Message = Translate.c(254) + " " + eTemp.TimerID.ToString + ": " + eTemp.StartSignal
                        RaiseEvent TimeWatchMessageChanged(Me, eTemp)
                        Dim Sig As New SendSconi(StartSignal, StartSignalAnz)
                        RaiseEvent TimeWatchStartSignalSend(Me, eTemp)
                    Else
                        ' Without repeat, or after an abort, this tick is the last one.
                        WatchTimer.Stop()

                        WatchTimer.Dispose()

                    End If
                End If
            Else
                RaiseEvent TimeWatchProgessChanged(Me, eTemp)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Funktion, die Dauer in Sekunden zurückgibt.
    ''' </summary>
    ''' <param name="sT">Startzeit</param>
    ''' <param name="eT">Endzeit</param>
    ''' <returns>Dauer in Sekunden</returns>
    Public Function GetDurationInSeconds(ByVal sT As Date, ByVal eT As Date) As Integer
        ' Whole seconds from sT to eT, negative when eT lies before sT. Example: 10:00:00 to
        ' 10:10:00 gives 600. A span above Integer range throws OverflowException.
        Return DateDiff(DateInterval.Second, sT, eT)
    End Function
End Class

''' <summary>
''' Argumenteklasse für TimeWatch-Klasse
''' </summary>
Public Class TimeWatchEventArgs : Inherits EventArgs
    ''' <summary>
    ''' Integer percent, so fractional progress is rounded when assigned.
    ''' </summary>
    Private _ActualProgress As Integer
    Property ActualProgress() As Integer
        Get
            Return _ActualProgress
        End Get
        Set(ByVal Value As Integer)
            _ActualProgress = Value
        End Set
    End Property
    Private _StartTime As Date
    Public Property StartTime() As Date
        Get
            Return _StartTime
        End Get
        Set(ByVal Value As Date)
            _StartTime = Value
        End Set
    End Property
    Private _EndTime As Date
    Public Property EndTime() As Date
        Get
            Return _EndTime
        End Get
        Set(ByVal Value As Date)
            _EndTime = Value
        End Set
    End Property

    Private _Duration As Integer
    Public Property Duration() As Integer
        Get
            Return _Duration
        End Get
        Set(ByVal Value As Integer)
            _Duration = Value
        End Set
    End Property
    ''' <summary>
    ''' Stays Unknown unless StartTimer assigns it.
    ''' </summary>
    Private _State As System.Diagnostics.ThreadState = System.Diagnostics.ThreadState.Unknown
    Public Property State() As System.Diagnostics.ThreadState
        Get
            Return _State
        End Get
        Set(ByVal Value As System.Diagnostics.ThreadState)
            _State = Value
        End Set
    End Property
    Private _Message As String
    Public Property Message() As String
        Get
            Return _Message
        End Get
        Set(ByVal Value As String)
            _Message = Value
        End Set
    End Property
    Private _TimerID As Integer
    Public Property TimerID() As Integer
        Get
            Return _TimerID
        End Get
        Set(ByVal Value As Integer)
            _TimerID = Value
        End Set
    End Property
    Private _Abort As Boolean
    Public Property Abort() As Boolean
        Get
            Return _Abort
        End Get
        Set(ByVal Value As Boolean)
            _Abort = Value
        End Set
    End Property
    Private _StartSignal As String
    Public Property StartSignal() As String
        Get
            Return _StartSignal
        End Get
        Set(ByVal Value As String)
            _StartSignal = Value
        End Set
    End Property
    Private _EndSignal As String
    Public Property EndSignal() As String
        Get
            Return _EndSignal
        End Get
        Set(ByVal Value As String)
            _EndSignal = Value
        End Set
    End Property
    Private _Repeat As Boolean = False
    Public Property Repeat() As Boolean
        Get
            Return _Repeat
        End Get
        Set(ByVal Value As Boolean)
            _Repeat = Value
        End Set
    End Property
    Public Sub New()

        ActualProgress = 0
    End Sub
End Class
