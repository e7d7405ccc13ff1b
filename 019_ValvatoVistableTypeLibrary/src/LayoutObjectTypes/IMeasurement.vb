Namespace LayoutObjectTypes
    Public Interface IMeasurement
        ''' <summary>
        ''' Guid des Layoutobjektes zu dem Maß
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Property ReferenceGuid As Guid
        ''' <summary>
        ''' Both ends are Guids, so the measurement holds no position of its own.
        ''' </summary>
        Property TargetGuid As Guid
        Property Type As MeasurementType
    End Interface
End Namespace
