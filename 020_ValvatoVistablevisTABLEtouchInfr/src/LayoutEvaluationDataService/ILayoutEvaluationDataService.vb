' Declares the layout-evaluation contract. A product family and lot size are selected,
' per-product-line effort statistics are set, reset and read back, and Logix product lines can be
' looked up by name.
Namespace LayoutEvaluationDataService


  Public Interface ILayoutEvaluationDataService

    Sub OnVisibilityChanged(value As Boolean?)
    Sub UpdateNetworkStatistics(value As String)

#Region "Product Family"

    'PF and Lot to be analyzed
    ReadOnly Property SelectedProductFamily As Tuple(Of String, Double)
    Sub SelectProductFamily(name As String, lot As Double, Optional notify3d As Boolean = True)

    ReadOnly Property HasMaterialFlowBasedOnLogix As Boolean
    ReadOnly Property HasMaterialFlowData As Boolean
    ReadOnly Property MaterialFlowDataBasedOnLogix As Boolean
#End Region

    'Efforts statistics
    Sub ResetStatistics()
    Sub SetStatisticsForProductLine(pl As DataStructures.IProductLineEfforts)
    ''' <summary>
    ''' Takes the same name-and-lot tuple shape that SelectedProductFamily exposes, so the current
    ''' selection can be passed straight in.
    ''' </summary>
    Function GetStatisticsForProductLine(productline As Tuple(Of String, Double)) As DataStructures.IProductLineEfforts

    Function GetLogixProductLineByName(name As String) As Logix.Model.ProductLine

  End Interface
End Namespace
