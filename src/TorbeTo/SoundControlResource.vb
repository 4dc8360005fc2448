Namespace My.Resources
    ''' <summary>
    ''' The control's images, embedded from Resources\*.png.
    ''' </summary>
    Friend Module SoundControlResource
        ''' <summary>
        ''' Each call opens the embedded stream named "TorbeTo.&lt;name&gt;.png" and builds a new
        ''' Bitmap from it, so callers get a fresh image every time. The name must match the
        ''' embedded file's resource name exactly.
        ''' </summary>
        Private Function Image(ByVal name As String) As System.Drawing.Bitmap
            Return New System.Drawing.Bitmap(GetType(SoundControlResource).Assembly.GetManifestResourceStream("TorbeTo." & name & ".png"))
        End Function

        ''' <summary>
        ''' The More toggle shows up while expanded and down while collapsed.
        ''' </summary>
        Friend ReadOnly Property up() As System.Drawing.Bitmap
            Get
                Return Image("up")
            End Get
        End Property

        Friend ReadOnly Property down() As System.Drawing.Bitmap
            Get
                Return Image("down")
            End Get
        End Property

        ''' <summary>
        ''' The pause button shows this while sound is playing, meaning the next click pauses.
        ''' </summary>
        Friend ReadOnly Property pause() As System.Drawing.Bitmap
            Get
                Return Image("pause")
            End Get
        End Property

        ''' <summary>
        ''' Next is a keyword, so the property name carries an underscore that the resource name
        ''' does not. The pause button shows this image while paused.
        ''' </summary>
        Friend ReadOnly Property _next() As System.Drawing.Bitmap
            Get
                Return Image("next")
            End Get
        End Property

        Friend ReadOnly Property _stop() As System.Drawing.Bitmap
            Get
                Return Image("stop")
            End Get
        End Property

        Friend ReadOnly Property SkipFwd() As System.Drawing.Bitmap
            Get
                Return Image("SkipFwd")
            End Get
        End Property

        Friend ReadOnly Property Speaker18() As System.Drawing.Bitmap
            Get
                Return Image("Speaker18")
            End Get
        End Property

        ''' <summary>
        ''' The mute box shows this while checked and Speaker18 while unchecked.
        ''' </summary>
        Friend ReadOnly Property Speaker_mute18() As System.Drawing.Bitmap
            Get
                Return Image("Speaker_mute18")
            End Get
        End Property

        Friend ReadOnly Property vline15() As System.Drawing.Bitmap
            Get
                Return Image("vline15")
            End Get
        End Property
    End Module
End Namespace
