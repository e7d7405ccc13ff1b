''' <summary>
''' Layout settings: GetData returns SettingsInitSetImpl, and setters change size, grid spacing,
''' project name and notice.
''' </summary>
Public Interface ISettingsDataService
    Function GetData() As SettingsInitSetImpl
    Sub Shutdown()
    Sub SetLayoutWidthM(value As Integer)
    Sub SetLayoutHeightM(value As Integer)
    Sub SetGridSpacingM(value As Double)
    Sub SetProjectName(value As String)
    Sub SetNotice(value As String)
End Interface
