''' <summary>
''' Carries progress data from clsAmbiente to its event handlers. One instance is made per run, and
''' that same object is updated and passed with every AmbienteStart, UpdateProgress and
''' AmbienteFinish event. ActualProgress climbs toward MaxProgress, while the name and kind fields
''' describe the current action.
''' </summary>
Public Class AmbienteEventArgs
    Inherits System.EventArgs

    Private m_intProgress As Integer
    Private m_intMax As Integer
    Private m_strName As String
    Private m_strAmbName As String
    Private m_strAmArt As String
    Private m_AnzAktionen As Integer

#Region "Konstruktoren"
    Public Sub New()
        ' Progress counts up from zero, and clsAmbiente adds 100 per step.
        Me.ActualProgress = 0
    End Sub
#End Region

#Region "Eigenschaften"
    Public Property ActualProgress As Integer
        Get
            Return Me.m_intProgress
        End Get
        Set(value As Integer)
            Me.m_intProgress = value
        End Set
    End Property

    Public Property MaxProgress As Integer
        Get
            Return Me.m_intMax
        End Get
        Set(value As Integer)
            Me.m_intMax = value
        End Set
    End Property

    Public Property ActProgressName As String
        Get
            Return Me.m_strName
        End Get
        Set(value As String)
            Me.m_strName = value
        End Set
    End Property

    Public Property ActAmbienteName As String
        Get
            Return Me.m_strAmbName
        End Get
        Set(value As String)
            Me.m_strAmbName = value
        End Set
    End Property

    Public Property AktionArt As String
        Get
            Return Me.m_strAmArt
        End Get
        Set(value As String)
            ' Receives the action kind as its number converted to text and compares it with each
            ' enum value, so 2 becomes "Send Sconi"; a value matching no case keeps the earlier
            ' label.
            Select Case value
                Case AmbAction.ArtOfAction.CMD
                    Me.m_strAmArt = "CMD"
                Case AmbAction.ArtOfAction.SendSconi
                    Me.m_strAmArt = "Send Sconi"
                Case AmbAction.ArtOfAction.Pause
                    Me.m_strAmArt = "Pause"
                Case AmbAction.ArtOfAction.RemoteEmulation
                    Me.m_strAmArt = "Remote Emulation"
            End Select
        End Set
    End Property


    Public Property AnzahlAktionen As Integer
        Get
            Return Me.m_AnzAktionen
        End Get
        Set(value As Integer)
            Me.m_AnzAktionen = value
        End Set
    End Property
#End Region
End Class
