' The control's own resources (My.Resources): the images are embedded files of the project.
Namespace My.Resources

    Friend Module Resources

        ''' <summary>
        ''' A DB9 serial connector: the picture on the button that shows the
        ''' com port status.
        ''' </summary>
        Friend ReadOnly Property db9_50() As System.Drawing.Bitmap
            Get
                Return New System.Drawing.Bitmap(GetType(Resources).Assembly.GetManifestResourceStream("LANNONOR.LOGic.PriteLix.db9_50.png"))
            End Get
        End Property

    End Module

End Namespace
