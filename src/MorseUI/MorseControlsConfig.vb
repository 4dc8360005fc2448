' Public fields hold Morse speed, frequency, weight and Farnsworth defaults on a LANNONORConfig
' base built with True.
Imports LANNONOR.Config

Public Class MorseControlsConfig
    Inherits LANNONORConfig
    Public WPM As Decimal = 15
    Public Frequency As Decimal = 750
    Public Weight As Integer = 0
    Public Farnsworth As Decimal = 0

    Public Sub New()

        MyBase.New(True)

    End Sub


End Class
