' Runs an ordered list of AmbAction steps as one named sequence and reports progress through
' events. StartAmbienteAction walks the list once: it raises AmbienteStart and sizes the progress
' range from every tick. It then carries out each step by kind, advances progress in 100 ms steps,
' and ends with a full UpdateProgress and AmbienteFinish. Setting AbortAction stops the run early,
' without the finish event.
Imports System.IO
Public Class clsAmbiente
    Private AmbList As List(Of AmbAction) = New List(Of AmbAction)
    ''' <summary>
    ''' StartAmbienteAction adds every ProgressTick to this base of 100, anew on each run.
    ''' </summary>
    Private MaxProgress As Integer = 100
    ''' <summary>
    ''' Callers set this to stop a running sequence; StartAmbienteAction resets it to False once it
    ''' has acted on it.
    ''' </summary>
    Public AbortAction As Boolean = False
    Private _AmbienteName As String = ""
    Private _AmbienteBeschreibung As String = ""


#Region "Konstruktoren"
    Public Sub New()
        Me.AmbList.Clear()

    End Sub

    ''' <summary>
    ''' The given list itself becomes the step list, so later changes made through either reference
    ''' affect the same list.
    ''' </summary>
    Public Sub New(Liste As List(Of AmbAction))
        Me.AmbList.Clear()
        Me.AmbList = Liste
    End Sub

    Public Sub New(Liste As List(Of AmbAction), _strName As String, _strBeschreibung As String)
        Me.AmbList.Clear()
        Me.AmbList = Liste
        Me.AmbienteName = _strName
        Me.AmbienteBeschreibung = _strBeschreibung

    End Sub

    Public Sub New(_strName As String, _strBeschreibung As String)
        Me.AmbList.Clear()
        Me.AmbienteName = _strName
        Me.AmbienteBeschreibung = _strBeschreibung

    End Sub
#End Region 'Konstruktoren


#Region "Eigenschaften"
    Public Property AmbienteName As String
        Get
            Return _AmbienteName
        End Get
        Set(value As String)
            _AmbienteName = value
        End Set
    End Property

    Public Property AmbienteBeschreibung As String
        Get
            Return _AmbienteBeschreibung
        End Get
        Set(value As String)
            _AmbienteBeschreibung = value
        End Set
    End Property
#End Region 'Eigenschaften


#Region "Subs'n'Funcs"
    Public Sub AddAmbienteAction(Aktion As AmbAction)
        Me.AmbList.Add(Aktion)
    End Sub

    Public Sub AddAmbienteAction(_strName As String, _strBeschreibung As String)
        Me.AmbienteName = _strName
        Me.AmbienteBeschreibung = _strBeschreibung
    End Sub

    Public Sub AddAmbienteAction(Aktion As AmbAction, _strName As String, _strBeschreibung As String)
        Me.AmbList.Add(Aktion)
        Me.AmbienteName = _strName
        Me.AmbienteBeschreibung = _strBeschreibung
    End Sub

    Public Sub RemoveAmbienteAction(_strActionName As String)
        ' Iterates over a copy so that removing from AmbList does not disturb the enumeration;
        ' every step with that name is removed, and no match leaves the list unchanged.
        For Each Sig As AmbAction In Me.AmbList.ToList()
            If Sig.AktionsName = _strActionName Then Me.AmbList.Remove(Sig)
        Next
    End Sub

    Public Sub RemoveAmbienteAction(index As Integer)
        ' Only indexes past the end are rejected here; for example, with three steps, index 3
        ' throws.
        If index > Me.AmbList.Count - 1 Then
            Throw New Exception("Der Index ist nicht vorhanden")
        End If
        Me.AmbList.RemoveAt(index)
    End Sub

    Public Sub StartAmbienteAction()
        Parameter.myLog("Beginne mit dem Abarbeiten der Aktionen für Ambiente '" & AmbienteName & "' !!", 0)
        ' One event object is shared by every event of this run, so handlers see it change between
        ' calls.
        Dim evtAmb As New AmbienteEventArgs
        Parameter.myLog("Feuere Event 'AmbienteStart' ab", 0)
        RaiseEvent AmbienteStart(Me, evtAmb)
        Parameter.myLog("Erfolgreich", 0)
        Parameter.myLog("Definiere die PauseZeiten für die einzelnen Aktionen...", 0)
        ' Example: two actions with the default tick of 300 give 100 + 300 + 300 = 700.
        Me.MaxProgress = 100
        For Each Aktion As AmbAction In Me.AmbList
            Me.MaxProgress += Aktion.ProgressTick
        Next
        Parameter.myLog("Definiere EventArgs...", 0)
        evtAmb.ActAmbienteName = Me.AmbienteName
        evtAmb.MaxProgress = Me.MaxProgress
        evtAmb.AnzahlAktionen = Me.AmbList.Count
        Parameter.myLog("Fertig", 0)
        Parameter.myLog("Durchlaufe Aktionen des Ambientes", 0)
        For Each Aktion As AmbAction In Me.AmbList
            Parameter.myLog("Beginne Aktion '" & Aktion.AktionsArt.ToString & " -> " & Aktion.AktionsName & "' !!!", 0)
            ' Checked before each step starts; on abort, no further step runs and AmbienteFinish
            ' is not raised.
            If Me.AbortAction Then
                Parameter.myLog("Vorgang durch Benutzer abgebrochen bei " & Aktion.AktionsArt.ToString & " -> " & Aktion.AktionsName & "!!", 0)
                Me.AbortAction = False
                Exit Sub
            End If
            evtAmb.ActProgressName = Aktion.AktionsName
            evtAmb.AktionArt = Aktion.AktionsArt
            Parameter.myLog("Art der Aktion... " & Aktion.AktionsArt.ToString, 0)
            Select Case Aktion.AktionsArt
                Case AmbAction.ArtOfAction.SendSconi
                    Parameter.myLog("Sende SconiSignal", 0)
                    ' RemoteEmulation takes the same path below, so both kinds build a SendSconi
                    ' from the action name and 1.
                    Dim Sig As New SendSconi(Aktion.AktionsName, 1)
                Case AmbAction.ArtOfAction.RemoteEmulation
                    Parameter.myLog("Sende FB Emulationssignal", 0)
                    Dim ReEmu As New SendSconi(Aktion.AktionsName, 1)
                Case AmbAction.ArtOfAction.CMD
                    Parameter.myLog("Starte CMD", 0)
                    ' Starts the file only when it exists; disposing the returned Process releases
                    ' only the handle, and the null-conditional call covers a start that returns
                    ' Nothing.
                    If File.Exists(Aktion.AktionsName) Then Process.Start(Aktion.AktionsName)?.Dispose() Else Parameter.myLog("Die Datei in der Aktion existiert nicht!!! Datei: " & Aktion.AktionsName, 0)
                Case AmbAction.ArtOfAction.Pause
                    Parameter.myLog("Werde pausieren", 0)

            End Select
            ' Turns the tick into 100 ms steps: a tick of 300 gives three passes, each adding 100
            ' to ActualProgress, sleeping 100 ms and raising UpdateProgress; a tick of 0 gives
            ' none.
            For a As Integer = 1 To Aktion.ProgressTick / 100
                evtAmb.ActualProgress += 100
                If Me.AbortAction Then
                    Parameter.myLog("Vorgang durch Benutzer abgebrochen bei " & Aktion.AktionsArt.ToString & " -> " & Aktion.AktionsName & "!!", 0)
                    Me.AbortAction = False
                    Exit Sub
                End If
                ' Abort is checked on both sides of the sleep, so a stop request waits at most
                ' about one 100 ms sleep.
                System.Threading.Thread.Sleep(100)
                If Me.AbortAction Then
                    Parameter.myLog("Vorgang durch Benutzer abgebrochen bei " & Aktion.AktionsArt.ToString & " -> " & Aktion.AktionsName & "!!", 0)
                    Me.AbortAction = False
                    Exit Sub
                End If
                Parameter.myLog("Feuere Event 'UpdateProgress' ab...", 0)
                RaiseEvent UpdateProgress(Me, evtAmb)
                Parameter.myLog("Fertig", 0)
            Next

        Next
        ' Progress jumps to the maximum here, because the steps never add the base of 100; two
        ' ticks of 300 reach 600 of 700 before this line.
        evtAmb.ActualProgress = evtAmb.MaxProgress
        ' A last abort check lets a stop set during the final step's last event suppress the
        ' completion events.
        If Me.AbortAction Then
            Parameter.myLog("Vorgang durch Benutzer abgebrochen bei " & evtAmb.AktionArt.ToString & " -> " & evtAmb.ActProgressName & "!!", 0)
            Me.AbortAction = False
            Exit Sub
        End If
        Parameter.myLog("Feuere Event 'UpdateProgress' ab...", 0)
        RaiseEvent UpdateProgress(Me, evtAmb)
        Parameter.myLog("Fertig", 0)
        Parameter.myLog("Feuere Event 'FinishProgress' ab...", 0)
        RaiseEvent AmbienteFinish(Me, evtAmb)
        Parameter.myLog("Fertig", 0)
    End Sub

#End Region 'Subs'n'Funcs


#Region "Events"
    Public Event UpdateProgress(sender As Object, e As AmbienteEventArgs)
    Public Event AmbienteStart(sender As Object, e As AmbienteEventArgs)
    Public Event AmbienteFinish(sender As Object, e As AmbienteEventArgs)
#End Region 'Events

End Class
