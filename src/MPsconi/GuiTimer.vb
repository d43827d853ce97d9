Namespace MPsconi
Public Class GuiTimer
    Inherits MediaPortal.GUI.Library.GUIWindow
    ''' <summary>
    ''' The number given to SkinControl must match control id 10 in sconiTimer.xml.
    ''' </summary>
    <MediaPortal.GUI.Library.SkinControl(10)> _
    Protected List_Timer As MediaPortal.GUI.Library.GUIListControl = Nothing
    ''' <summary>
    ''' Die Zeilen von tbl_Timer in der Reihenfolge der Liste.
    ''' </summary>
    Private TimerDB As myDB

    Public Sub New()
        GetID = 5261
    End Sub

    Public Overloads Overrides Function Init() As Boolean
        Return Load(MediaPortal.GUI.Library.GUIGraphicsContext.Skin + "\sconiTimer.xml")
    End Function
    Protected Overrides Sub OnPageLoad()
        MyBase.OnPageLoad()
        TimerDB = New myDB("tbl_Timer", False)
        For i As Integer = 0 To TimerDB.Dcount - 1
            Me.List_Timer.Add(New MediaPortal.GUI.Library.GUIListItem("Timer " & TimerDB.DatenausgabeAsString("ID", i) & ": " & TimerDB.DatenausgabeAsString("StartTime", i) & " - " & TimerDB.DatenausgabeAsString("EndTime", i)))
        Next
    End Sub

    ''' <summary>
    ''' Auswahl eines Timers startet ihn und trägt ihn in Parameter.RunningTimer ein.
    ''' </summary>
    Protected Overrides Sub OnClicked(ByVal controlId As Integer, ByVal control As MediaPortal.GUI.Library.GUIControl, ByVal actionType As MediaPortal.GUI.Library.Action.ActionType)
        If control Is List_Timer Then
            Dim i As Integer = List_Timer.SelectedListItemIndex
            Dim Uhr As New TimeWatch(CDate(TimerDB.DatenausgabeAsString("StartTime", i)), CDate(TimerDB.DatenausgabeAsString("EndTime", i)), TimerDB.DatenausgabeAsString("StartSignal", i), TimerDB.DatenausgabeAsString("EndSignal", i))
            Uhr.TimerID = CInt(TimerDB.DatenausgabeAsString("ID", i))
            Uhr.StartSignalAnz = CInt(TimerDB.DatenausgabeAsString("StartSignalAnz", i))
            Uhr.EndSignalAnz = CInt(TimerDB.DatenausgabeAsString("EndSignalAnz", i))
            Uhr.Repeat = CBool(TimerDB.DatenausgabeAsString("Repeat", i))
            AddHandler Uhr.TimeWatchMessageChanged, AddressOf TimerMeldung
            Uhr.StartTimer()
            Parameter.RunningTimer.Add(Uhr)
        End If
        MyBase.OnClicked(controlId, control, actionType)
    End Sub

    ''' <summary>
    ''' Zeigt jede Meldung des Timers in einer Eigenschaft.
    ''' </summary>
    Private Sub TimerMeldung(ByVal sender As Object, ByVal e As TimeWatchEventArgs)
        MediaPortal.GUI.Library.GUIPropertyManager.SetProperty("#Timer.Meldung", e.Message)
    End Sub

End Class
End Namespace
