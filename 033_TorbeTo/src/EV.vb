Imports LANNONOR.Sound
Public Class EV
    Implements IwwPrireNexEvents
    Public oControl As SoundControls

    ''' <summary>
    ''' Both handlers exist to satisfy the interface; neither reacts to its event.
    ''' </summary>
    Public Sub OnAdd() Implements LANNONOR.Sound.IwwPrireNexEvents.OnAdd

    End Sub

    Public Sub OnFileStart() Implements LANNONOR.Sound.IwwPrireNexEvents.OnFileStart

    End Sub
End Class
