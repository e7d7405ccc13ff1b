''' <summary>
''' Persisted application preferences, such as grid, snap, captions, directories and recent
''' documents, with Save to store them and Upgrade beside the UpgradeRequired flag.
''' </summary>
Public Interface IAppSettings

    Property ArrowTranparency As Integer
    Property EnableSharedPlanning As Boolean
    Property Grid As Boolean
    Property LastImportDirectory As String
    Property LastWorkingDirectory As String
    Property ObjectCaption As Boolean
    Property RecentDocuments As KeyedRecentDocumentCollection
    Property ShowFlowText As Boolean
    Property Snap As Boolean
    Property Start3D As Boolean
    Property UpgradeRequired As Boolean

    Sub Save()
    Sub Upgrade()

End Interface
