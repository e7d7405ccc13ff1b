''' <summary>
''' Produces an IVisioVisTABLEBasicObject from a Visio Shape, which is the only input.
''' </summary>
Public Interface IVisioVisTABLEBasicObjectFactory

#Region "Public Methods"

    ''' <summary>
    ''' Manufactures the A visio vis table basic object.
    ''' </summary>
    ''' <param name="value">The value.</param>
    ''' <returns>IVisioVisTableBasicObject</returns>
    ''' <remarks></remarks>
    Function ManufactureAVisioVisTableBasicObject(value As Microsoft.Office.Interop.Visio.Shape) As IVisioVisTABLEBasicObject

#End Region

End Interface
