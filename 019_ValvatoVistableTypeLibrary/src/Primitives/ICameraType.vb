Namespace Primitives
    ''' <summary>
    ''' Rotation and Pitch are Doubles, while the inherited position uses Integers.
    ''' </summary>
    Public Interface ICameraType
        Inherits IPositionType

#Region "Properties"
        ''' <summary>
        ''' X-Axis
        ''' </summary>
        ''' <remarks></remarks>
        Property Rotation As Double

        ''' <summary>
        ''' Y-Axis
        ''' </summary>
        ''' <remarks></remarks>
        Property Pitch As Double
#End Region

    End Interface
End Namespace
