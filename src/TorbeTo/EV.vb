' Receives queue and playback notifications through IwwPrireNexEvents and forwards four of them to
' oControl.SoundEvent as uppercase string tags. BeginInvoke queues each call without waiting for
' SoundEvent to finish. OnAdd and OnFileStart do nothing.
Imports LANNONOR.Sound
Public Class EV
    Implements IwwPrireNexEvents
    ''' <summary>
    ''' Must be assigned before any forwarded event fires, because each forwarding handler
    ''' dereferences it and throws NullReferenceException while it is Nothing.
    ''' </summary>
    Public oControl As SoundControls

    Public Sub OnAdd() Implements LANNONOR.Sound.IwwPrireNexEvents.OnAdd

    End Sub

    Public Sub OnFileStart() Implements LANNONOR.Sound.IwwPrireNexEvents.OnFileStart

    End Sub

    ''' <summary>
    ''' The queue raises these on its own threads; each is handed to SoundEvent on the control's thread.
    ''' </summary>
    Public Sub OnQueueStart() Implements LANNONOR.Sound.IwwPrireNexEvents.OnQueueStart
        oControl.BeginInvoke(New SoundControls.SoundEventHandler(AddressOf oControl.SoundEvent), "ONQUEUESTART")
    End Sub

    Public Sub OnQueueDone() Implements LANNONOR.Sound.IwwPrireNexEvents.OnQueueDone
        oControl.BeginInvoke(New SoundControls.SoundEventHandler(AddressOf oControl.SoundEvent), "ONQUEUEDONE")
    End Sub

    Public Sub OnStartPlaying() Implements LANNONOR.Sound.IwwPrireNexEvents.OnStartPlaying
        oControl.BeginInvoke(New SoundControls.SoundEventHandler(AddressOf oControl.SoundEvent), "ONSTARTPLAYING")
    End Sub

    Public Sub OnStopPlaying() Implements LANNONOR.Sound.IwwPrireNexEvents.OnStopPlaying
        oControl.BeginInvoke(New SoundControls.SoundEventHandler(AddressOf oControl.SoundEvent), "ONSTOPPLAYING")
    End Sub
End Class
