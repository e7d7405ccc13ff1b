Namespace Primitives
    ''' <summary>
    ''' Files is a plain List, so replacing or editing it raises no notifications.
    ''' </summary>
    Public Interface IFileAssetType

        ''' <summary>
        ''' List with all possible file assets
        ''' </summary>
        ''' <value>List(Of IFileAsset)</value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Property Files As List(Of IFileAsset)

    End Interface
End Namespace
