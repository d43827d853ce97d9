Namespace Sonnenzeiten
    ''' <summary>
    ''' Berechnet Sonnenaufgang und Sonnenuntergang eines Tages aus dem Sonnenstand (Zeitgleichung und
    ''' Deklination nach der Fourier-Näherung, Horizont bei 90,833° Zenitdistanz für Refraktion und
    ''' Sonnenradius).
    ''' </summary>
    Public Class SunTimes
        Private Shared ReadOnly _Instance As New SunTimes

        Public Shared ReadOnly Property Instance As SunTimes
            Get
                Return _Instance
            End Get
        End Property

        ''' <summary>
        ''' Grad, Minuten und Sekunden als Dezimalgrad; negative Grad zählen als Süd oder West, wie die
        ''' Richtung Süd oder West.
        ''' </summary>
        Public MustInherit Class Koordinate
            Friend ReadOnly Grad As Double
            Protected Sub New(ByVal degrees As Integer, ByVal minutes As Integer, ByVal seconds As Integer, ByVal SuedOderWest As Boolean)
                Grad = Math.Abs(degrees) + minutes / 60 + seconds / 3600
                If SuedOderWest Or degrees < 0 Then Grad = -Grad
            End Sub
        End Class

        Public Class LatitudeCoords
            Inherits Koordinate
            Public Enum Direction
                North
                South
            End Enum
            Public Sub New(ByVal degrees As Integer, ByVal minutes As Integer, ByVal seconds As Integer, ByVal direction As Direction)
                MyBase.New(degrees, minutes, seconds, direction = Direction.South)
            End Sub
        End Class

        Public Class LongitudeCoords
            Inherits Koordinate
            Public Enum Direction
                East
                West
            End Enum
            Public Sub New(ByVal degrees As Integer, ByVal minutes As Integer, ByVal seconds As Integer, ByVal direction As Direction)
                MyBase.New(degrees, minutes, seconds, direction = Direction.West)
            End Sub
        End Class

        ''' <summary>
        ''' Auf- und Untergang am Tag von [date] in Ortszeit. Geht die Sonne an dem Tag nicht unter, ist
        ''' der Aufgang 0:00 und der Untergang das Ende des Tages; geht sie nicht auf, sind beide gleich.
        ''' </summary>
        Public Sub CalculateSunRiseSetTimes(ByVal lat As LatitudeCoords, ByVal lon As LongitudeCoords, ByVal [date] As Date, ByRef riseTime As Date, ByRef setTime As Date, ByRef isSunAlwaysUp As Boolean, ByRef isSunAlwaysDown As Boolean)
            Dim Tag As Date = [date].Date
            Dim g As Double = 2 * Math.PI / 365 * (Tag.DayOfYear - 1)
            Dim Zeitgleichung As Double = 229.18 * (0.000075 + 0.001868 * Math.Cos(g) - 0.032077 * Math.Sin(g) - 0.014615 * Math.Cos(2 * g) - 0.040849 * Math.Sin(2 * g))
            Dim Deklination As Double = 0.006918 - 0.399912 * Math.Cos(g) + 0.070257 * Math.Sin(g) - 0.006758 * Math.Cos(2 * g) + 0.000907 * Math.Sin(2 * g) - 0.002697 * Math.Cos(3 * g) + 0.00148 * Math.Sin(3 * g)
            Dim Breite As Double = lat.Grad * Math.PI / 180
            Dim CosStundenwinkel As Double = Math.Cos(90.833 * Math.PI / 180) / (Math.Cos(Breite) * Math.Cos(Deklination)) - Math.Tan(Breite) * Math.Tan(Deklination)
            isSunAlwaysUp = CosStundenwinkel < -1
            isSunAlwaysDown = CosStundenwinkel > 1
            If isSunAlwaysUp Then
                riseTime = Tag
                setTime = Tag.AddDays(1).AddTicks(-1)
            ElseIf isSunAlwaysDown Then
                riseTime = Tag.AddHours(12)
                setTime = riseTime
            Else
                ' Minuten nach Mitternacht UTC: wahrer Mittag minus/plus 4 Minuten je Grad Stundenwinkel.
                Dim Mittag As Double = 720 - 4 * lon.Grad - Zeitgleichung
                Dim Stundenwinkel As Double = Math.Acos(CosStundenwinkel) * 180 / Math.PI
                Dim TagUtc As Date = Date.SpecifyKind(Tag, DateTimeKind.Utc)
                riseTime = TagUtc.AddMinutes(Mittag - 4 * Stundenwinkel).ToLocalTime()
                setTime = TagUtc.AddMinutes(Mittag + 4 * Stundenwinkel).ToLocalTime()
            End If
        End Sub
    End Class
End Namespace
