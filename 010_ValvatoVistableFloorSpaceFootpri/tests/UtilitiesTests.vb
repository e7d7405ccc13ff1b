Imports Valvato.Vistable.FloorSpaceFootprint.Calculation
Imports Valvato.Vistable.FloorSpaceFootprint.Calculation.Utilities

''' <summary>
''' These tests cover the area type helpers of the floor space footprint calculation: system types,
''' recognition in either language, the AreaTypes list, summaries and sectors.
''' </summary>
Public Class UtilitiesTests

    <Fact>
    Public Sub SystemAreaTypes_KeysAreGermanIdsWithLocalizedNames()
        ' Eight system types keyed by German ids map to localized names, and a second call returns
        ' the very same dictionary instance.
        Dim types = Utilities.SystemAreaTypes()
        Assert.Equal(8, types.Count)
        Assert.Equal(Valvato.Localization.Strings.ValvatoFloorSpaceFootPrintAreaTypeFrei, types("Freifläche"))
        Assert.Equal(Valvato.Localization.Strings.ValvatoFloorSpaceFootPrintAreaTypeUnbestimmt, types("Unbestimmt"))
        Assert.Same(types, Utilities.SystemAreaTypes())
        Assert.Equal("Valvato.Vistable.FloorSpaceFootprint.AreaType", Utilities.AttributeName)
    End Sub

    ''' <summary>
    ''' Each special area is recognised by its German id and by its English name, while a plain type
    ''' such as Lager is neither.
    ''' </summary>
    <Theory>
    <InlineData("Freifläche", True, False)>
    <InlineData("Open space", True, False)>
    <InlineData("Unbestimmt", False, True)>
    <InlineData("Unspecified", False, True)>
    <InlineData("Lager", False, False)>
    Public Sub SpecialAreas_AreRecognisedInEitherLanguage(value As String, frei As Boolean, unbestimmt As Boolean)
        Assert.Equal(frei, Utilities.IsFreiflaeche(value))
        Assert.Equal(unbestimmt, Utilities.IsUnbestimmt(value))
        Assert.True(Utilities.IsFreiflaeche(Valvato.Localization.Strings.ValvatoFloorSpaceFootPrintAreaTypeFrei))
    End Sub

    <Fact>
    Public Sub AreaTypes_StartWithSpecialAreasAndIgnoreDuplicates()
        ' A new AreaTypes already holds Freifläche and Unbestimmt, and adding Lager twice keeps
        ' the first name, Store.
        Dim types As New AreaTypes()
        types.Add("Lager", "Store")
        types.Add("Lager", "Other")
        types.ChangeName("Unbestimmt", "Unknown")
        Assert.Equal(New String() {"Freifläche", "Lager", "Unbestimmt"}, types.Items.Keys.OrderBy(Function(k) k).ToArray())
        Assert.Equal("Store", types("Lager").Name)
        Assert.Equal("Unknown", types("Unbestimmt").Name)
        ' An unknown key returns Nothing instead of throwing.
        Assert.Null(types("Montage"))
    End Sub

    <Fact>
    Public Sub Summary_SortsLargestFirstAndTotalUsesReferenceAreaBelowOnePercent()
        Dim types As New AreaTypes()
        types.Add("Lager")
        Dim summary = Utilities.CreateEmptySummary(types)
        summary.AreaFootPrints("Lager").Size = 40
        summary.AreaFootPrints("Freifläche").Size = 59.5F
        ' Sort orders the areas largest first, so Freifläche with 59.5 comes before Lager with 40,
        ' and Total is their sum, 99.5.
        summary.Sort()
        Assert.Equal("Freifläche", summary.AreaFootPrints.Keys.First())
        Assert.Equal(99.5, summary.Total)
        ' With small results flagged and a reference area of 100, Total reports the reference area
        ' instead of the 99.5 sum.
        summary.ResultsWithLessThanOnePercent = True
        summary.TotalReferenceArea = 100
        Assert.Equal(100.0, summary.Total)
    End Sub

    <Fact>
    Public Sub QuadraticSectors_SplitSquareIntoQuadrants()
        ' An 8 by 8 square splits into four 4 by 4 quadrants, listed column by column starting at
        ' the top left.
        Dim sectors = Utilities.QuadraticSectors(New System.Windows.Rect(0, 0, 8, 8))
        Assert.Equal(New String() {"topLeft", "bottomLeft", "topRight", "bottomRight"}, sectors.Select(Function(s) s.Name).ToArray())
        Assert.Equal(New System.Windows.Rect(0, 0, 4, 4), sectors(0).Rect)
        Assert.Equal(New System.Windows.Rect(4, 4, 4, 4), sectors(3).Rect)
        ' A 10 by 4 rectangle is not split in width: its first sector keeps the full width of 10.
        Dim wide = Utilities.QuadraticSectors(New System.Windows.Rect(0, 0, 10, 4))
        Assert.Equal(10.0, wide(0).Rect.Width)
    End Sub

End Class
