''' <summary>
''' Three Double components holding X, Y and Z extents, such as mesh sizes.
''' </summary>
Public Structure XYZ
    Public X As Double
    Public Y As Double
    Public Z As Double
End Structure
