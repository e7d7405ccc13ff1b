' Extends the non-generic object contract with members typed by T, the wrapped object type.
' VisTableObjectServiceProvider uses it with a Visio Shape to reach SafetyAreaObject.
Imports Valvato.Vistable.TypeLibrary.Primitives
Imports Valvato.Vistable.BasicObjectProperties

Public Interface IvisTABLEBasicObject(Of T)
    Inherits IvisTABLEBasicObject
#Region "Public Methods"

    Sub BringForward()

    ReadOnly Property Data2() As String
    ReadOnly Property Data3() As String


    ReadOnly Property GivenObject() As T
    ReadOnly Property AreaShape() As T

    Property LocPinXFormula() As String
    Property LocPinYFormula() As String

    ''' <summary>
    ''' Both measurement ids are indexed by measurement type, so one object can carry a separate
    ''' reference id and sink id for each type.
    ''' </summary>
    Property MeasureReferenceShapeId(arrowType As TypeLibrary.MeasurementType) As String
    Property MeasureSinkShapeId(arrowType As TypeLibrary.MeasurementType) As String

    ''' <summary>
    ''' moves the given object otherVistableObject into the front (z axsis)
    ''' </summary>
    ''' <param name="otherVistableObject">The otherVistableObject.</param>
    ''' <remarks></remarks>
    Sub MoveInFrontOfObjectAsync(otherVistableObject As IvisTABLEBasicObject(Of T))

    ReadOnly Property SafetyAreaObject() As SafetyObject

    ReadOnly Property TextField() As ITextfield
#End Region

End Interface
