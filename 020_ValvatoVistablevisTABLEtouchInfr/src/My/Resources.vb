Namespace My.Resources

    ''' <summary>
    ''' The part's resources. The pictures are embedded as plain files, so they load without a
    ''' resource reader for non-string values.
    ''' </summary>
    Friend Module Resources

        ''' <summary>
        ''' Placeholder picture of a document without a preview (a blank image).
        ''' </summary>
        Friend ReadOnly Property newLayout As System.Drawing.Bitmap
            Get
                Return New System.Drawing.Bitmap(GetType(Resources).Assembly.GetManifestResourceStream("Valvato.Vistable.visTABLEtouch.Infrastructure.newLayout.png"))
            End Get
        End Property

    End Module

End Namespace
