' Declares the network-load data channel. Visualize methods show edges, sections or flows in the
' layout. Each Raise method is paired with an event that listeners receive: DataAddedOld,
' DataAdded, EdgeInLayoutSelected, DataComplete or DataReset. NetworkLoadData carries one
' section's identifier, descending flows, colour, intensities, network name, transport type and
' two end points, and Point gives those end points a tolerant equality.
Option Strict Off
Option Explicit On
Imports Valvato.Logix.Model

''' <summary>
''' Datenbereitstellung für alle Netzlast-Visualisierungsprobleme. Daten werden ggf. auch bereits die Feeds
''' von Valvato.Vistable.VisTable.Skript weiterverarbeitet
''' </summary>
Public Interface INetworkLoadDataService

    Sub VisualizeEdgeInLayout(edgeId As String)
    Sub VisualizeSectionsInLayout(sectionId As String, relatedSectionIds As List(Of String))
    Sub VisualizeFlowsInLayout(flows As List(Of TypeLibrary.MaterialFlow.IVisTableFlow))

    'feed von Skript was density von sections betrifft
    Sub RaiseDataAddedOldEvent(value As Tuple(Of String, Boolean, List(Of TypeLibrary.MaterialFlow.IVisTableFlow), Integer, Double, Double, String))
    'neuere feeds von Skript
    Sub RaiseDataAddedEvent(value As NetworkLoadData)

    Sub RaiseEdgeInLayoutSelected(value As String)


    Sub RaiseDataComplete()
    Sub ShutDown()

    'Werte verwerfen wegen Referenzwechsel z.B;
    Sub RaiseDataReset()

    Event DataReset()

    Event DataAddedOld(value As Tuple(Of String, Boolean, List(Of TypeLibrary.MaterialFlow.IVisTableFlow), Integer, Double, Double, String))
    Event DataAdded(value As NetworkLoadData)
    Event EdgeInLayoutSelected(value As String)
    Event DataComplete()


#Region "NetworkLoadData enth"

    ''' <summary>
    ''' A Structure, so each assignment copies its fields, yet the FlowsDescending list is still
    ''' shared by reference between copies.
    ''' </summary>
    Structure NetworkLoadData
        Public Property Guid As String
        Public Property IsOnAnEdge As Boolean
        Public Property FlowsDescending As List(Of TypeLibrary.MaterialFlow.IVisTableFlow)
        Public Property ColorOfSection As Integer
        Public Property IntensityOfSection As Double
        Public Property RelativeIntensityOfSection As Double
        Public Property NetworkNameOfSection As String
        Public Property TransportType As TransportType
        Public Property StartPoint As Point
        Public Property EndPoint As Point
    End Structure

    Structure Point

        Public Sub New(x As Double, y As Double)
            Me.X = x
            Me.Y = y
        End Sub
        Public Property X As Double
        Public Property Y As Double

        ''' <summary>
        ''' Equality holds when both coordinates differ by at most 5: (10,10) = (15,6) is True,
        ''' while (10,10) = (15.1,10) is False. Chains do not carry over, since (0,0) = (5,0) and
        ''' (5,0) = (10,0) hold but (0,0) = (10,0) does not.
        ''' </summary>
        Public Shared Operator =(ByVal im1 As Point, ByVal im2 As Point) As Boolean
            If (im1.X >= im2.X - 5) AndAlso (im2.X + 5 >= im1.X) AndAlso (im1.Y >= im2.Y - 5) AndAlso (im2.Y + 5 >= im1.Y) Then
                Return True
            Else
                Return False
            End If
        End Operator

        ''' <summary>
        ''' Exact negation of the = operator over the same 5-unit window, so the two operators
        ''' always give opposite results.
        ''' </summary>
        Public Shared Operator <>(ByVal im1 As Point, ByVal im2 As Point) As Boolean
            If (im1.X >= im2.X - 5) AndAlso (im2.X + 5 >= im1.X) AndAlso (im1.Y >= im2.Y - 5) AndAlso (im2.Y + 5 >= im1.Y) Then
                Return False
            Else
                Return True
            End If
        End Operator

    End Structure

#End Region

End Interface
