''' <summary>
''' Holds the port name and line that PriteLix loads during init and writes back on dispose.
''' </summary>
Public Class SoundControlsPTTConfig
    Inherits LANNONOR.Config.LANNONORConfig
    Public PortName As String
    Public Line As Integer
    Public Sub New()
        MyBase.New(True)
    End Sub

End Class
