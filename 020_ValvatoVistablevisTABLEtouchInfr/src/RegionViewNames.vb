' Collects the string names of views placed in UI regions, one constant per view, so callers share
' one spelling instead of repeating literals. Most values equal the name of their constant.
Imports Valvato.Vistable.visTABLEtouch.Infrastructure.RegionNames

''' <summary>
''' A NotInheritable class with only Public Const members; refer to them through the class name, as
''' in RegionViewNames.Search.
''' </summary>
Public NotInheritable Class RegionViewNames
    Public Const ModelLibrary As String = "ModelLibrary"
    Public Const LayoutExplorer As String = "LayoutExplorer"
    Public Const LayoutEvaluation As String = "LayoutEvaluation"
    Public Const LogixFlowEditor As String = "LogixFLowEditor"
    Public Const RemotePlanning As String = "RemotePlanning"
    Public Const Layer As String = "Layer"
    Public Const FloorSpaceFootPrint As String = "FloorSpaceFootPrint"
    Public Const Properties As String = "Properties"
    ''' <summary>
    ''' Inside this class, an unqualified Array names this constant rather than System.Array.
    ''' </summary>
    Public Const Array As String = "Array"
    Public Const ModuleProperties As String = "ModuleProperties"
    Public Const AlignDistribute As String = "AlignDistribute"
    Public Const BlockLayout As String = "BlockLayout"
    Public Const CameraConfiguration As String = "CameraConfiguration"
    Public Const Dimension As String = "Dimension"
    Public Const Settings As String = "Settings"
    Public Const Search As String = "Search"
    Public Const Safety As String = "Safety"
    Public Const ViewManager As String = "ViewManager"
    Public Const NetworkSelector As String = "NetworkSelector"
    Public Const Structuring As String = "Structuring"
    Public Const FlowSettings As String = "FlowSettings"
    Public Const NetworkLoad As String = "NetworkLoad"
End Class
