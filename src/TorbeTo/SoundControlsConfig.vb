' Holds volume, pan and device settings, defaulting to 70, 0 and Guid.Empty.
Imports LANNONOR.Config
Public Class SoundControlsConfig
    Inherits LANNONORConfig

    Public Volume As Integer = 70

    Public Pan As Integer = 0

    Public DeviceGUID As Guid = Guid.Empty

    Public Sub New()
        MyBase.New(True)
    End Sub

End Class
