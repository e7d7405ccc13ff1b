Imports Valvato.Localization

Public Class TranslatorTests

    <Fact>
    Public Sub TranslatesWordsOverTagTerms()
        ' The TagTerms resources serve as the word list the Translator looks words up in.
        Dim rm = TagTerms.TagTerms.ResourceManager
        ' The expected result has each word capitalised from the term list, ß written as ss,
        ' unknown words kept and the repeated word only once.
        Assert.Equal("Strasse Ablage unbekannt", Translator.TranslatedString(rm, "Straße ablage unbekannt ablage"))
        Assert.Equal("abwärts", Translator.TranslatedString(rm, "abwärts"))
        ' With removeNonTranslatableChars the "-3" suffix is expected to disappear.
        Assert.Equal("Ablage", Translator.TranslatedString(rm, "Ablage-3", removeNonTranslatableChars:=True))
        Assert.Equal("", Translator.TranslatedString(rm, Nothing))
    End Sub

    <Fact>
    Public Sub AreaTypeNamesInBothCultures()
        Strings.Culture = New Globalization.CultureInfo("de-DE")
        Assert.Equal("Freifläche", Strings.ValvatoFloorSpaceFootPrintAreaTypeFrei)
        Strings.Culture = New Globalization.CultureInfo("en-US")
        Assert.Equal("Open space", Strings.ValvatoFloorSpaceFootPrintAreaTypeFrei)
        ' Resets the shared Culture so later tests use the current UI culture again.
        Strings.Culture = Nothing
    End Sub

End Class
