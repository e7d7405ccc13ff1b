''' <summary>
''' Reports whether an object appears, is transparent and casts a shadow in 3D, plus its 3D file
''' path.
''' </summary>
Public Interface I3DProperties

#Region "Public Interfaces"

    ReadOnly Property IsVisibleIn3D As Boolean


    ReadOnly Property IsTransparent3D As Boolean


    ReadOnly Property ThrowsShadow As Boolean


    Property PathTo3DFile As String

#End Region


End Interface
