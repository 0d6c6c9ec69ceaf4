Namespace My.Resources
    Friend Module Resources
        ''' <summary>
        ''' The background image, embedded in the assembly.
        ''' </summary>
        Friend ReadOnly Property FondoGuardata As Bitmap
            Get
                Return New Bitmap(GetType(Resources).Assembly.GetManifestResourceStream("FondoGuardata.png"))
            End Get
        End Property
    End Module
End Namespace
