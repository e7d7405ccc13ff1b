''' <summary>
''' Receives input and lifecycle events from a Visio-hosted drawing surface and drives that surface
''' in return. Mouse handlers get the button and modifier state and the x and y coordinates, plus a
''' ByRef CancelDefault flag that the implementer can write back to the caller. Keyboard, selection,
''' shape, view, zoom and drag-end notifications follow the same one-way call pattern. Menu actions
''' arrive as ButtonAction values. The remaining members load a source, report a failed load, apply
''' menu settings, toggle modes, and pass the application object around as an untyped Object.
''' </summary>
Public Interface IVisioControlDataService
    Sub MouseDown(isControlKeyPressed As Boolean, isMiddlePressed As Boolean, _
                  x As Double, y As Double, ByRef CancelDefault As Boolean)
    Sub MouseMove(isMiddlePressed As Boolean, isShiftPressed As Boolean, _
                  x As Double, y As Double, ByRef CancelDefault As Boolean, _
                  visioIsDraggingObjectsWithinSurface As Boolean, visioIsDraggingObjectsOntoSurface As Boolean)
    Sub MouseUp(isControlKeyPressed As Boolean, x As Double, y As Double, ByRef CancelDefault As Boolean)

    Sub EndDrag()
    Sub SelectionChanged(window As Object)
    Sub ShapeAdded(shape As Object)
    Sub ViewChanged(window As Object)
    Sub RunAction(value As ButtonAction)
    Sub StaticMenuAction(value As ButtonAction)
    Sub RetrieveSystemMenuSettings()
    Sub TabKeyPressed()
    Sub KeyIsDown(value As Integer, isControlKeyPressed As Boolean, IsShiftKeyPressed As Boolean, isLeftAltKeyPressed As Boolean)
    Sub KeyIsUp(value As Integer, isControlKeyPressed As Boolean, IsShiftKeyPressed As Boolean, isLeftAltKeyPressed As Boolean)
    Sub CloseRequest()
    Sub ZoomFinished()

    Sub ColorButtonDrawn(left As Double, top As Double)
    Property ColorButtonRightPosition As System.Windows.Point

    Sub SetSource(value As String)
    Sub SourceFailed(path As String, result As String)

    Sub SetStaticMenuSettings()

    Sub SetDynamicMenuSettings()
    Sub SetSystemMenuSettings(value As ISystemMenuSettings)
    Sub ToggleStaticMenu(value As Boolean)
    Sub RenderToFileRequest(value As String)
    Sub ToggleRotation(value As Boolean)
    Sub CancelOperation()

    Sub Activate()
    Sub ToggleEnable(value As Boolean)
    Sub SetApplicationObject(value As Object)
    Sub ForceClose()
    Sub RequestApplicationObject()

    Sub ShowVisioGui()
    Sub HideVisioGui()

End Interface
