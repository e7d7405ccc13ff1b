' Data model for structuring results. A FlowSystemStructure holds FlowSubSystems, and each one has
' flows keyed by string, details text, a recommended structure type and method, and a
' MachineRanking list for each method. MachineRanking pairs a name and GUID with a priority, a
' sub-priority and a colour brush.
Option Strict On
Option Explicit On
Imports System.Windows.Media

Public Class Structuring

    Enum OptimizationMethod
        Martin
        MDV
        ''' <summary>
        ''' Unknown is pinned to 4, while Martin is 0 and MDV is 1, so 2 and 3 have no name.
        ''' </summary>
        Unknown = 4
    End Enum


    Enum StructureType
        SinglePlace
        Row
        JobShop
        Nest
        Unknown
    End Enum

    Class MachineRanking
        Public Sub New()
            Name = "unbenannt"
            Priority = 0
            GUID = ""
        End Sub

        Public Property Name As String
        Public Property Priority As Integer
        Public Property SubPriority As Integer

        Public Property GUID() As String

        Public Property PriorityColor As SolidColorBrush
    End Class

    Class FlowSystemStructure
        Public Sub New()
            FlowSubSystems = New List(Of FlowSubSystem)
        End Sub

        Class FlowSubSystem

            Public Sub New()
                Details = ""
                RecommendedStructureType = StructureType.Unknown
                RecommendedMethod = OptimizationMethod.Unknown
                RankingMartin = New List(Of MachineRanking)()
                RankingMDV = New List(Of MachineRanking)()
            End Sub

            ''' <summary>
            ''' The constructor never sets Flows, so it stays Nothing until assigned, unlike the two
            ''' ranking lists, which start empty.
            ''' </summary>
            Public Property Flows As Dictionary(Of String, TypeLibrary.MaterialFlow.IVisTableFlow)
            Public Property Details As String

            Public Property RecommendedStructureType As StructureType
            Public Property RecommendedMethod As OptimizationMethod

            Public Property RankingMartin As List(Of MachineRanking)
            Public Property RankingMDV As List(Of MachineRanking)

        End Class

        Public Property FlowSubSystems As List(Of FlowSubSystem)

    End Class
End Class
