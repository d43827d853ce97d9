''' <summary>
''' One switchable device with its on, off and dim codes. Every constructor assigns through the
''' properties, so the lower bound that the DimmAnzahl setter enforces applies there as well.
''' </summary>
Public Class clsAktoren
    ''' <summary>
    ''' Stays 0 when only the one-argument constructor is used, since that overload does not assign
    ''' it.
    ''' </summary>
    Private _aID As Integer
    Private _aAktorenname As String
    ''' <summary>
    ''' Kept unless a constructor passes a description. A passed Nothing replaces it too.
    ''' </summary>
    Private _aAktorbeschreibung As String = "No Description"
    ''' <summary>
    ''' CodeOn, CodeOff and CodeDimm have no initializer, so each stays Nothing unless an overload
    ''' that takes it or its setter assigns it. SchalteAktor passes the one that Schaltart selects
    ''' to SendSconi as it is.
    ''' </summary>
    Private _aCodeOn As String
    Private _aCodeOff As String
    Private _aCodeDimm As String
    ''' <summary>
    ''' Stored only. Nothing in this class reads it.
    ''' </summary>
    Private _aDimmbar As Boolean = False
    ''' <summary>
    ''' The default of 1 matches the setter's minimum.
    ''' </summary>
    Private _aDimmAnzahl As Integer = 1
    Private _aAktorbild As String
    ''' <summary>
    ''' Priority and Entfernung start at 0. Only the two longest constructors or their own setters
    ''' change them.
    ''' </summary>
    Private _aPriority As Integer = 0
    Private _aEntfernung As Integer = 0
    ''' <summary>
    ''' Only the twelve-argument constructor or the AktorRaum setter assigns this, so it is Nothing
    ''' after any shorter overload.
    ''' </summary>
    Private _aAktorRaum As String

#Region "Eigenschaften"
    ''' <summary>
    ''' Every property is Friend, so code outside this assembly can neither read nor change these
    ''' values. Every setter except DimmAnzahl stores its value unchanged, with no check for Nothing
    ''' or range.
    ''' </summary>
    Friend Property ID As Integer
        Get
            Return _aID
        End Get
        Set(value As Integer)
            _aID = value
        End Set
    End Property


    Friend Property Aktorenname As String
        Get
            Return _aAktorenname
        End Get
        Set(value As String)
            _aAktorenname = value
        End Set
    End Property


    Friend Property Aktorbeschreibung As String
        Get
            Return _aAktorbeschreibung
        End Get
        Set(value As String)
            _aAktorbeschreibung = value
        End Set
    End Property


    Friend Property CodeOn As String
        Get
            Return _aCodeOn
        End Get
        Set(value As String)
            _aCodeOn = value
        End Set
    End Property


    Friend Property CodeOff As String
        Get
            Return _aCodeOff
        End Get
        Set(value As String)
            _aCodeOff = value
        End Set
    End Property


    Friend Property CodeDimm As String
        Get
            Return _aCodeDimm
        End Get
        Set(value As String)
            _aCodeDimm = value
        End Set
    End Property


    Friend Property Dimmbar As Boolean
        Get
            Return _aDimmbar
        End Get
        Set(value As Boolean)
            _aDimmbar = value
        End Set
    End Property


    Friend Property DimmAnzahl As Integer
        Get
            Return _aDimmAnzahl
        End Get
        Set(value As Integer)
            ' Values below 1 become 1. For example, 0 or -5 both give 1, so CodeDimm is never
            ' paired with a count below 1.
            If value < 1 Then
                _aDimmAnzahl = 1
            Else
                ' Values of 1 or more are kept as given. With 4, for example, a later Dimmen call
                ' passes 4 to SendSconi.
                _aDimmAnzahl = value
            End If
        End Set
    End Property

    Friend Property Aktorbild As String
        Get
            Return _aAktorbild
        End Get
        Set(value As String)
            _aAktorbild = value
        End Set
    End Property

    Friend Property Priority As Integer
        Get
            Return _aPriority
        End Get
        Set(value As Integer)
            _aPriority = value
        End Set
    End Property

    Friend Property Entfernung As Integer
        Get
            Return _aEntfernung
        End Get
        Set(value As Integer)
            _aEntfernung = value
        End Set
    End Property

    Friend Property AktorRaum As String
        Get
            Return _aAktorRaum
        End Get
        Set(value As String)
            _aAktorRaum = value
        End Set
    End Property
#End Region 'Properties

#Region "Konstruktoren"
    ''' <summary>
    ''' The constructors form a series of overloads, each taking one more value in a fixed parameter
    ''' order. Whatever a shorter overload leaves out keeps its field default, such as Priority 0,
    ''' Dimmbar False or DimmAnzahl 1. None of them calls another overload.
    ''' </summary>
    Friend Sub New(ByVal Name As String)
        Me.Aktorenname = Name
    End Sub

    Friend Sub New(ByVal id As Integer, ByVal Name As String)
        Me.ID = id
        Me.Aktorenname = Name
    End Sub

    Friend Sub New(ByVal id As Integer, ByVal Name As String, ByVal Beschreibung As String)
        Me.ID = id
        Me.Aktorenname = Name
        Me.Aktorbeschreibung = Beschreibung

    End Sub

    Friend Sub New(ByVal id As Integer, ByVal Name As String, ByVal Beschreibung As String, ByVal OnCode As String)
        Me.ID = id
        Me.Aktorenname = Name
        Me.Aktorbeschreibung = Beschreibung
        Me.CodeOn = OnCode

    End Sub

    Friend Sub New(ByVal id As Integer, ByVal Name As String, ByVal Beschreibung As String, ByVal OnCode As String, ByVal OffCode As String)
        Me.ID = id
        Me.Aktorenname = Name
        Me.Aktorbeschreibung = Beschreibung
        Me.CodeOn = OnCode
        Me.CodeOff = OffCode

    End Sub

    Friend Sub New(ByVal id As Integer, ByVal Name As String, ByVal Beschreibung As String, ByVal OnCode As String, ByVal OffCode As String, ByVal DimmCode As String)
        Me.ID = id
        Me.Aktorenname = Name
        Me.Aktorbeschreibung = Beschreibung
        Me.CodeOn = OnCode
        Me.CodeOff = OffCode
        Me.CodeDimm = DimmCode

    End Sub

    ''' <summary>
    ''' Dimmbar is set here without DimmAnzahl, so the count stays at its default of 1.
    ''' </summary>
    Friend Sub New(ByVal id As Integer, ByVal Name As String, ByVal Beschreibung As String, ByVal OnCode As String, ByVal OffCode As String, ByVal DimmCode As String, ByVal Dimmbar As Boolean)
        Me.ID = id
        Me.Aktorenname = Name
        Me.Aktorbeschreibung = Beschreibung
        Me.CodeOn = OnCode
        Me.CodeOff = OffCode
        Me.CodeDimm = DimmCode
        Me.Dimmbar = Dimmbar

    End Sub

    Friend Sub New(ByVal id As Integer, ByVal Name As String, ByVal Beschreibung As String, ByVal OnCode As String, ByVal OffCode As String, ByVal DimmCode As String, ByVal Dimmbar As Boolean, ByVal DimmAnzahl As Integer)
        Me.ID = id
        Me.Aktorenname = Name
        Me.Aktorbeschreibung = Beschreibung
        Me.CodeOn = OnCode
        Me.CodeOff = OffCode
        Me.CodeDimm = DimmCode
        ' The assignment goes through the setter, so an argument of 0 or below is stored as 1. The
        ' two setters do not depend on each other, so assigning DimmAnzahl before Dimmbar gives
        ' the same result as the reverse order.
        Me.DimmAnzahl = DimmAnzahl
        Me.Dimmbar = Dimmbar

    End Sub

    Friend Sub New(ByVal id As Integer, ByVal Name As String, ByVal Beschreibung As String, ByVal OnCode As String, ByVal OffCode As String, ByVal DimmCode As String, ByVal Dimmbar As Boolean, ByVal DimmAnzahl As Integer, ByVal Aktorbild As String)
        Me.ID = id
        Me.Aktorenname = Name
        Me.Aktorbeschreibung = Beschreibung
        Me.CodeOn = OnCode
        Me.CodeOff = OffCode
        Me.CodeDimm = DimmCode
        Me.DimmAnzahl = DimmAnzahl
        Me.Dimmbar = Dimmbar
        ' The value is stored as given, and nothing in this class interprets it.
        Me.Aktorbild = Aktorbild

    End Sub

    Friend Sub New(ByVal id As Integer, ByVal Name As String, ByVal Beschreibung As String, ByVal OnCode As String, ByVal OffCode As String, ByVal DimmCode As String, ByVal Dimmbar As Boolean, ByVal DimmAnzahl As Integer, ByVal Aktorbild As String, ByVal Priorität As Integer)
        Me.ID = id
        Me.Aktorenname = Name
        Me.Aktorbeschreibung = Beschreibung
        Me.CodeOn = OnCode
        Me.CodeOff = OffCode
        Me.CodeDimm = DimmCode
        Me.DimmAnzahl = DimmAnzahl
        Me.Dimmbar = Dimmbar
        Me.Aktorbild = Aktorbild
        Me.Priority = Priorität

    End Sub

    Friend Sub New(ByVal id As Integer, ByVal Name As String, ByVal Beschreibung As String, ByVal OnCode As String, ByVal OffCode As String, ByVal DimmCode As String, ByVal Dimmbar As Boolean, ByVal DimmAnzahl As Integer, ByVal Aktorbild As String, ByVal Priorität As Integer, ByVal Enfernung As Integer)
        Me.ID = id
        Me.Aktorenname = Name
        Me.Aktorbeschreibung = Beschreibung
        Me.CodeOn = OnCode
        Me.CodeOff = OffCode
        Me.CodeDimm = DimmCode
        Me.DimmAnzahl = DimmAnzahl
        Me.Dimmbar = Dimmbar
        Me.Aktorbild = Aktorbild
        Me.Priority = Priorität
        ' The argument Enfernung fills Entfernung unchanged. Neither it nor Priority affects
        ' SchalteAktor.
        Me.Entfernung = Enfernung

    End Sub

    Friend Sub New(ByVal id As Integer, ByVal Name As String, ByVal Beschreibung As String, ByVal OnCode As String, ByVal OffCode As String, ByVal DimmCode As String, ByVal Dimmbar As Boolean, ByVal DimmAnzahl As Integer, ByVal Aktorbild As String, ByVal Priorität As Integer, ByVal Enfernung As Integer, ByVal Raum As String)
        Me.ID = id
        Me.Aktorenname = Name
        Me.Aktorbeschreibung = Beschreibung
        Me.CodeOn = OnCode
        Me.CodeOff = OffCode
        Me.CodeDimm = DimmCode
        Me.DimmAnzahl = DimmAnzahl
        Me.Dimmbar = Dimmbar
        Me.Aktorbild = Aktorbild
        Me.Priority = Priorität
        Me.Entfernung = Enfernung
        ' This is the only overload that assigns every field, and AktorRaum is set last.
        Me.AktorRaum = Raum

    End Sub
#End Region 'Konstruktoren

#Region "Subs'n'Funcs"
    ''' <summary>
    ''' Each SendSconi is created only for its constructor, and the reference is dropped at once.
    ''' Only the codes of this instance are used. A Schaltart outside the three cases does nothing.
    ''' </summary>
    Friend Sub SchalteAktor(ByVal AktorID As Integer, ByVal Schaltart As sSchaltart)
        ' The branch depends on Schaltart alone, and the instance's own fields supply both the
        ' code and the count.
        Select Case Schaltart
            Case sSchaltart.Einschalten
                Dim Sig As New SendSconi(CodeOn, 1)
            Case sSchaltart.Ausschalten
                Dim Sig As New SendSconi(CodeOff, 1)
            ' Dimmbar is not checked, so this branch sends CodeDimm even for an instance whose
            ' Dimmbar is False.
            Case sSchaltart.Dimmen
                ' Dimming passes DimmAnzahl, which is at least 1, where on and off pass a fixed 1.
                Dim Sig As New SendSconi(CodeDimm, DimmAnzahl)
        End Select

    End Sub

#End Region 'Subs'n'Funcs

#Region "Enums"
    ''' <summary>
    ''' The values are explicit, 0 to 2, so an integer stored or cast to this type always maps to
    ''' the same case. For example, 1 selects Ausschalten and sends CodeOff with a count of 1.
    ''' </summary>
    Friend Enum sSchaltart
        Einschalten = 0
        Ausschalten = 1
        Dimmen = 2
    End Enum
#End Region 'Enums

End Class
