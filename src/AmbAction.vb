''' <summary>
''' Holds one step of an ambiente sequence: what kind of step it is, a text that is a signal name
''' or, for CMD steps, a file path, and how long the step's progress lasts. clsAmbiente keeps these
''' in a list and runs them in order, reading all three properties.
''' </summary>
Public Class AmbAction
    Private _Art As ArtOfAction = ArtOfAction.SendSconi
    Private _SignalString As String = ""
    ''' <summary>
    ''' The default of 300 gives three 100 ms progress steps when the sequence runs.
    ''' </summary>
    Private _ProgressTick As Integer = 300

#Region "Konstruktoren"
    Public Sub New()

    End Sub

    Public Sub New(strSignalString As String, ByVal ArtDesSignals As ArtOfAction)
        Me.AktionsArt = ArtDesSignals
        Me.AktionsName = strSignalString
    End Sub

    Public Sub New(strSignalString As String, ByVal ArtDesSignals As ArtOfAction, ByVal ProgTick As Integer)
        Me.AktionsArt = ArtDesSignals
        Me.AktionsName = strSignalString
        Me.ProgressTick = ProgTick

    End Sub
#End Region

#Region "Eigenschaften"
    Public Property AktionsArt As ArtOfAction
        Get
            Return _Art
        End Get
        Set(value As ArtOfAction)
            _Art = value
        End Set
    End Property

    Public Property AktionsName As String
        Get
            Return _SignalString
        End Get
        Set(value As String)
            _SignalString = value
        End Set
    End Property

    Public Property ProgressTick As Integer
        Get
            Return _ProgressTick
        End Get
        Set(value As Integer)
            _ProgressTick = value
        End Set
    End Property
#End Region

    Public Enum ArtOfAction
        CMD = 1
        SendSconi = 2
        Pause = 3
        RemoteEmulation = 4
    End Enum

End Class
