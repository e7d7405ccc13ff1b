' Declares floor-space footprint types: a data service that gathers, exports and finishes; a
' result that holds the footprints for each area together with a total; and a footprint for each
' AreaTypesEnum value with its size, share and brush.
Option Strict On
Option Explicit On
Imports System.Windows.Media

Public Interface IFloorSpaceFootPrintDataService

    Sub GetData()
    Sub Export(value As List(Of IAreaFootPrint))
    Sub Finish()
    ''' <summary>
    ''' Mirrors the flag of the same name on IFloorSpaceFootPrintResult.
    ''' </summary>
    ReadOnly Property ResultsWithLessThanOnePercent As Boolean

End Interface

Public Interface IFloorSpaceFootPrintResult

    Property AreaFootPrints As List(Of IAreaFootPrint)
    Property TotalArea As Double 'qm²

    Property ResultsWithLessThanOnePercent As Boolean

End Interface

Public Interface IAreaFootPrint
    Property AreaType As AreaTypesEnum

    ''' <summary>
    ''' Einzeltext wird zusammengesetzt um mehrzeiligen Title zu erlangen
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Property AreaTypePlain As String
    Property Size As Double
    Property SharePercent As Double
    Property Color As Brush
End Interface
