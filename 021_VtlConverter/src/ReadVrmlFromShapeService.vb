''' <summary>
''' Writes the VRML drawing a CAD2Shape Visio shape carries in its user cells (Base64 data and
''' file name) into the temp folder and returns the file's full path, or Nothing when the shape
''' holds no such drawing.
''' </summary>
Public Class ReadVrmlFromShapeService

    Public Shared Function Deserialize(shp As Microsoft.Office.Interop.Visio.Shape) As String
        Dim data As String = Valvato.Vistable.Touch.UserCell.UserCell.LeseNutzerZelle(shp, Valvato.Vistable.TypeLibrary.UserCellNames.UserCellName(Valvato.Vistable.TypeLibrary.UserCellNames.UserCells.Cad2ShapeVrmlData), False, "")
        Dim fileName As String = Valvato.Vistable.Touch.UserCell.UserCell.LeseNutzerZelle(shp, Valvato.Vistable.TypeLibrary.UserCellNames.UserCellName(Valvato.Vistable.TypeLibrary.UserCellNames.UserCells.Cad2ShapeVrmlFileName), False, "")
        If String.IsNullOrWhiteSpace(data) OrElse String.IsNullOrWhiteSpace(fileName) Then Return Nothing

        Dim bytes As Byte()
        Try
            bytes = Convert.FromBase64String(data)
        Catch ex As FormatException
            Return Nothing
        End Try

        Dim folder As String = IO.Path.Combine(IO.Path.GetTempPath, "visTABLEtouch", "LayoutVrml", Guid.NewGuid.ToString)
        IO.Directory.CreateDirectory(folder)
        Dim target As String = IO.Path.Combine(folder, IO.Path.GetFileName(fileName))
        IO.File.WriteAllBytes(target, bytes)
        Return target
    End Function

End Class
