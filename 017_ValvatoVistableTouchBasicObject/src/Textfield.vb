' Wraps a Visio shape used as the text label of a basic object. The font size is exposed as a
' number held as a factor in the Char.Size formula, and the caption is read and written through
' the object service. Create formats the text block and ties its size and angle by formula to the
' shape passed in.
Imports Valvato.Vistable.ObjectAttribute.Size
Imports Valvato.Vistable.BasicObjectProperties
Imports Valvato.Vistable.TypeLibrary.LayoutObjectTypes
Imports Valvato.Vistable.Visio.Primitives
Imports Microsoft.Office.Interop.Visio
Imports Valvato.Core
Imports Valvato.Vistable.Model
Imports Valvato.Vistable.Models.Core
Public Class Textfield
    Implements ITextfield
#Region "Backing Store"
    Private Property parentObject As visTABLEBasicObject
    Private Property shp As Shape
#End Region
    ''' <summary>
    ''' Smallest font size the getter returns and the setter writes.
    ''' </summary>
    Private MinFontSize As Double = 5
    ''' <summary>
    ''' Converts between the public font size and the factor in the formula: a factor of 0.6 is size
    ''' 12.
    ''' </summary>
    Private FontSizeScalar As Integer = 20
#Region "Konstruktoren"
    Friend Sub New(shape As Shape, parent As visTABLEBasicObject)
        Me.shp = shape
        Me.parentObject = parent
    End Sub
#End Region
#Region "Interface"

    Friend ReadOnly Property VisioShape As Shape
        Get
            Return Me.shp
        End Get
    End Property

    Public Property FontSize As Double Implements ITextfield.FontSize
        Get
            ' Takes the last "*"-separated part, which is the factor the setter writes. Example:
            ' "... * (ThePage!PageScale/ThePage!DrawingScale) * 0.6" gives " 0.6", then 0.6 × 20 =
            ' 12. Val returns 0 for non-numeric text, which is clamped to 5.
            Dim groessenStringParts() As String = shp.Cells("Char.Size[1]").FormulaU.Split("*")
            Dim groessenString As String = groessenStringParts(groessenStringParts.Length - 1)
            Dim groesse As Double
            Try
                groesse = Val(groessenString)
            Catch ex As Exception
                groesse = -1
            End Try
            If System.Math.Round(groesse * FontSizeScalar) < MinFontSize Then Return MinFontSize Else Return System.Math.Round(groesse * FontSizeScalar)
        End Get
        Set(value As Double)
            ' Rounds and clamps, then writes the factor: 12 becomes 0.6 and 3 becomes 5, that is
            ' 0.25.
            value = System.Math.Round(value)
            If value < MinFontSize Then value = MinFontSize
            If Not (Me.shp Is Nothing) Then
                Try
                    ' CStr uses the current culture's decimal separator, so a comma is replaced to
                    ' keep the formula valid. The factor is multiplied by the page's
                    ' PageScale/DrawingScale ratio.
                    Me.shp.Cells("Char.Size[1]").FormulaU = "=(" & Units.InternalScale.ToString & "/" & Units.InternalScale.ToString & ") * (ThePage!PageScale/ThePage!DrawingScale) * " & CStr(value / FontSizeScalar).Replace(",", ".")
                    Me.shp.UpdateAlignmentBox()
                Catch ex As Exception
                    Throw
                End Try
            End If
        End Set
    End Property

    Public Property Caption As String Implements ITextfield.Caption
        Get
            Try
                Return VisTableObjectServiceProvider.Text(shp)
            Catch ex As Exception
                Return ""
            End Try
        End Get
        Set(value As String)
            ' Packet objects always get empty text whatever value is given, and their errors are
            ' ignored; errors for other types are rethrown.
            Select Case VisTableObjectServiceProvider.visTableObjectType(shp)
                Case VistableObjectTypes.UNDEFINED_PACKET, VistableObjectTypes.PACKET
                    Try
                        VisTableObjectServiceProvider.Text(shp) = ""
                    Catch ex As Exception
                    End Try
                Case Else
                    Try
                        VisTableObjectServiceProvider.Text(shp) = value
                    Catch ex As Exception
                        Throw
                    End Try
            End Select
        End Set
    End Property

    ''' <summary>
    ''' Creates a GUID on a shape that has none; any error gives "".
    ''' </summary>
    Friend ReadOnly Property UniqueID As String
        Get
            Try
                Return shp.UniqueID(VisUniqueIDArgs.visGetOrMakeGUID)
            Catch ex As Exception
                Return ""
            End Try
        End Get
    End Property

    ''' <summary>
    ''' The parameter shp shadows the field: text and formatting go to the wrapped field shape,
    ''' while the size and angle formulas refer to the parameter shape by NameID.
    ''' </summary>
    Friend Sub Create(shp As Shape) Implements ITextfield.Create
        Dim txtShp As Shape = Me.VisioShape
        'zuerst Text definieren
        Try
            ' The label text starts out as the wrapped shape's own name; a failure here is ignored
            ' and formatting continues.
            txtShp.Text = Me.shp.Name
        Catch ex As Exception
        End Try

        'Propertys
        txtShp.Cells("TextBkgnd").FormulaU = "RGB(255,255,255)+1"
        txtShp.Cells("LeftMargin").ResultIU = 0
        txtShp.Cells("RightMargin").ResultIU = 0
        txtShp.Cells("TopMargin").ResultIU = 0
        txtShp.Cells("BottomMargin").ResultIU = 0
        ' 0.3 makes the text background 30% transparent.
        txtShp.Cells("TextBkgndTrans").ResultIU = 0.3

        'Formeln zur Größenanpassung
        txtShp.Cells("txtwidth").FormulaU = "=" & shp.NameID & "!height*1.5"
        txtShp.Cells("txtheight").FormulaU = "=" & shp.NameID & "!width*1.5"
        ' Centres the text block on the shape, with its pin at the block's own centre.
        txtShp.Cells("txtpinx").FormulaU = "=Width*0.5"
        txtShp.Cells("txtpiny").FormulaU = "=Height*0.5"
        txtShp.Cells("txtlocpinx").FormulaU = "=TxtWidth*0.5"
        txtShp.Cells("txtlocpiny").FormulaU = "=TxtHeight*0.5"
        ' The text angle is the negative of the referenced shape's angle.
        txtShp.Cells("txtangle").Formula = "=-" & shp.NameID & "!angle"

        txtShp.Cells("Char.color[1]").FormulaU = "RGB(0,0,0)"

        txtShp = Nothing
    End Sub
#End Region
End Class
