''' <summary>
''' Holds separators for protocol messages: two single control characters and a hash sign. The class
''' is marked obsolete.
''' </summary>
<Obsolete("Valvato.Vistable.TypeLibrary.Protocol3D nutzen. Wird nur noch für alten 3D-Client hier gebraucht.")>
Public NotInheritable Class Protocol3D

#Region "Konstanten"

    Public Const MSG_SEP As String = ChrW(12)
    Public Const FLAG_SEP As String = ChrW(11)
    Public Const POINT_SEP As String = "#"

#End Region
End Class
