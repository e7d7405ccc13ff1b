''' <summary>
''' Reports whether a shape's caption is visible, caching the answer per shape.
''' </summary>
Public Class visTableObjectCaption
    Implements IvisTableObjectCaption

    Private _shp As Microsoft.Office.Interop.Visio.Shape

    Friend Sub New(shp As Microsoft.Office.Interop.Visio.Shape)
        _shp = shp
    End Sub

    Public ReadOnly Property Visible As Boolean Implements IvisTableObjectCaption.Visible
        Get
            Dim result As Boolean
            ' Inside a property getter, GetCurrentMethod().Name is get_Visible, so the cache key
            ' is that name plus the shape's unique id, which keeps it apart from the area text
            ' entry. On a miss, CaptionVisible is read and stored.
            If Valvato.Vistable.Touch.UserCell.UserCell.ReadVbopCacheItem(System.Reflection.MethodBase.GetCurrentMethod().Name, Valvato.Vistable.Touch.UserCell.UserCell.UniqueId(_shp), result) Then
                Return result
            Else
                result = New Valvato.Vistable.BasicObjectProperties.VistableBasicObjectProperties(_shp).CaptionVisible
                Valvato.Vistable.Touch.UserCell.UserCell.UpdateVbopCacheItem(System.Reflection.MethodBase.GetCurrentMethod().Name, Valvato.Vistable.Touch.UserCell.UserCell.UniqueId(_shp), result)
                Return result
            End If
        End Get
    End Property
End Class
