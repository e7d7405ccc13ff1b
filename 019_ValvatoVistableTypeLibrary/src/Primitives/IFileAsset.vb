' One file asset: its path, its file extension and its FileAssetTypes kind.
Namespace Primitives
    Public Interface IFileAsset
        Property Path As String
        ReadOnly Property FileExtension As String
        Property Type As FileAssetTypes
    End Interface
End Namespace
