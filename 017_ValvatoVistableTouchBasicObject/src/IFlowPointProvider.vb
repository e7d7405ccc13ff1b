''' <summary>
''' Supplies an object's incoming and outgoing flow points as WPF points.
''' </summary>
Public Interface IFlowPointProvider

    ReadOnly Property FlowPointIn() As System.Windows.Point
    ReadOnly Property FlowPointOut() As System.Windows.Point


End Interface
