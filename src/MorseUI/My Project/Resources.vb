' The control's own resources (My.Resources): the images are embedded files of the project.
Namespace My.Resources

    Friend Module Resources

        ''' <summary>
        ''' A vertical line on a 15 x 15 image: the picture on the button that zeroes Weight.
        ''' </summary>
        Friend ReadOnly Property vline15() As System.Drawing.Bitmap
            Get
                Return New System.Drawing.Bitmap(GetType(Resources).Assembly.GetManifestResourceStream("MorseUI.vline15.png"))
            End Get
        End Property

    End Module

End Namespace
