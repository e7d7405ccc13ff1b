''' <summary>
''' Exception type with no members of its own beyond those inherited from Exception.
''' </summary>
Public Class NoShapeException
    Inherits Exception
End Class
