' Prepares Eyeshot materials and viewport lighting for realtime display. OptimizeMaterial derives
' ambient and specular colours, and VerifyMaterials checks texture sizes, replacing offending
' textures with 1x1 bitmaps and collecting messages. ApplyLightingModel configures four fixed
' directional lights on a viewport layout. The methods share no state and can be called in any
' order.
Imports System.Drawing
Imports devDept.Eyeshot
Imports devDept.Geometry
Imports devDept.Graphics

Public Class MaterialUtils

    ''' <summary>
    ''' A power of two has one set bit, so x And (x - 1) clears it to zero: 8 And 7 = 0 gives True,
    ''' while 6 And 5 = 4 gives False. AndAlso checks x &lt;&gt; 0 first, so zero is rejected before
    ''' x - 1 is evaluated on an unsigned value.
    ''' </summary>
    Private Shared Function IsPowerOfTwo(x As ULong) As Boolean
        Return (x <> 0) AndAlso ((x And (x - 1)) = 0)
    End Function

    Public Shared Sub OptimizeMaterial(mat As Material)

        ' Textured materials get a fixed mid-grey ambient. Untextured ones get 0.588 times each
        ' diffuse channel, so a diffuse R of 200 yields CInt(117.6) = 118.
        If mat.TextureImage IsNot Nothing Then
            mat.Ambient = Color.FromArgb(255, 150, 150, 150)
        Else
            Dim c = mat.Diffuse
            mat.Ambient = Color.FromArgb(255, CInt(c.R * 0.588), CInt(c.G * 0.588), CInt(c.B * 0.588))
        End If

        mat.Specular = Color.FromArgb(255, 50, 50, 50)

    End Sub

    Public Shared Function DummyBitmap() As Bitmap
        Return New Bitmap(1, 1)
    End Function

    ''' <summary>
    ''' Assures a MaterialKeyedCollection has materials in compliance 
    ''' with realtime rendering constraints.
    ''' </summary>
    ''' 
    ''' <param name="value">Collection of materials to verify.</param>
    ''' 
    ''' <returns>Optional error list.</returns>
    ''' 
    Public Shared Function VerifyMaterials(value As MaterialKeyedCollection) As List(Of String)

        Dim errList = New List(Of String)

        For Each m In value
            m.TextureImageOverExposure = True

            If m.TextureImage IsNot Nothing Then
                With m.TextureImage
                    ' Power-of-two is tested before size, so a 2048 x 512 texture passes the first
                    ' test and is caught by the 1024 limit.
                    If Not IsPowerOfTwo(.Width) OrElse Not IsPowerOfTwo(.Height) Then
                        errList.Add(m.GetKey() & " size is not power of two")

                        m.TextureImage = DummyBitmap()
                        m.AlphaMapImage = DummyBitmap()
                    ElseIf .Width > 1024 OrElse .Height > 1024 Then
                        errList.Add(m.GetKey() & " size > 1024")

                        m.TextureImage = DummyBitmap()
                        m.AlphaMapImage = DummyBitmap()
                    End If
                End With
            End If
        Next

        Return errList

    End Function

    ''' <summary>
    ''' Sets four directional lights that cast no shadows, with decreasing grey intensity; Light4
    ''' points straight down the negative Z axis.
    ''' </summary>
    Public Shared Sub ApplyLightingModel(vpl As ViewportLayout)

        With vpl.Light1
            .Type = lightType.Directional
            .Stationary = False
            .Active = True
            .Direction = New Vector3D(-0.495, -0.71, 0.45)
            .Specular = Color.White
            .Color = Color.FromArgb(115, 115, 115)
            .YieldShadow = False
        End With

        With vpl.Light2
            .Type = lightType.Directional
            .Stationary = False
            .Active = True
            .Direction = New Vector3D(0.86, -0.075, 0.45)
            .Specular = Color.White
            .Color = Color.FromArgb(99, 99, 99)
            .YieldShadow = False
        End With

        With vpl.Light3
            .Type = lightType.Directional
            .Stationary = False
            .Active = True
            .Direction = New Vector3D(-0.365, 0.785, 0.45)
            .Specular = Color.White
            .Color = Color.FromArgb(89, 89, 89)
            .YieldShadow = False
        End With

        With vpl.Light4
            .Type = lightType.Directional
            .Stationary = False
            .Active = True
            .Direction = New Vector3D(0.0, 0.0, -1.0)
            .Specular = Color.White
            .Color = Color.FromArgb(59, 59, 59)
            .YieldShadow = False
        End With

    End Sub

End Class
