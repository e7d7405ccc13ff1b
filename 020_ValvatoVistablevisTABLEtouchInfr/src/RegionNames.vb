''' <summary>
''' Fixed names of the main, task-menu and task UI regions, shared as constants.
''' </summary>
Public NotInheritable Class RegionNames

#Region "Region names"

    Public Const MainRegion As String = "MainRegion"
    Public Const TaskMenuRegion As String = "TaskMenuRegion"
    Public Const TaskRegion As String = "TaskRegion"

#End Region
End Class
