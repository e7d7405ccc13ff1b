' Holds one area category's footprint entry: its type as enum and as plain text, a WPF Brush for
' drawing it, its size and its percentage share.
Imports System.Windows.Media
Imports Valvato.Vistable.visTABLEtouch.Infrastructure.AreaFootPrint
Imports Valvato.Vistable.visTABLEtouch.Infrastructure.Enums

Public Class AreaFootPrint
    Implements IAreaFootPrint

    Public Property AreaType As AreaTypesEnum Implements IAreaFootPrint.AreaType

    Public Property AreaTypePlain As String Implements IAreaFootPrint.AreaTypePlain

    Public Property Color As Brush Implements IAreaFootPrint.Color

    Public Property SharePercent As Double Implements IAreaFootPrint.SharePercent

    Public Property Size As Double Implements IAreaFootPrint.Size

End Class
