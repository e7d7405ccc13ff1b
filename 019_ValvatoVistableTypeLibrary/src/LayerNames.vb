
''' <summary>
''' These values must match layer names stored in existing drawings, so change none of them.
''' Constants are copied into the assemblies that use them, so a changed value needs those
''' rebuilt too.
''' </summary>
Public Class LayerNames
    ''Irgenwann in frühester Vergangenheit unter dem Namen Kamera abgelegt
    Public Const CameraLayer As String = "Kamera"
    ''wird ersetzt
    Public Const SafetyLayerLegacy As String = "Sicherheitsabstand (AP)"
    ''wird ersetzt
    Public Const SafetyLayer2 As String = "Sicherheitsabstand (SA)"
    ''alter Name, muss zum Lesen noch unterstützt werden
    Public Const VisibleEdgesLegacy As String = "Sichtbare Kanten"
    '''März 2018 Umbenennungen ins Englische
    Public Const DeletionLayer As String = "Geloescht"
    ''"CAD-Layer" Name geändert auf CAD-Zeichnung
    Public Const DxfLayer As String = "CAD-Zeichnung"
    ''Aus unerfindlichen Gründen ist in 2.7.0.x ein weiterer Name hinzugekommen: Netzauslastung gegen Belastung ausgetauscht
    Public Const EdgeIndicatorLayer As String = "Netzbelastung"
    ''das sieht nur für den internen Mensch lesbar aus
    Public Const FloorSpaceFootPrintLayer As String = "x_FloorSpaceFootPrint"
    Public Const LabelLayer As String = "Beschriftung"
    Public Const MarkupLayer As String = "Markup"
    Public Const MaterialFlowLayer As String = "Materialfluss"
    Public Const MeasureLayer As String = "Bemaßung"
    Public Const NetworkLayer As String = "Netz"
    Public Const ObjectLayer As String = "Objekte"
    Public Const SafetyLayer As String = "Sicherheitsabstand"
    ''' <summary>
    ''' A separate name from SafetyLayer, SafetyLayerLegacy and SafetyLayer2, so code looking
    ''' for the safety layer has to check each one.
    ''' </summary>
    Public Const NewSafetyLayerName As String = "valvato_vistable_safety"
    Public Const TmpLayer As String = "xxx_tmp"
End Class
