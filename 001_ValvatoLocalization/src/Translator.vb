' Translates a string word by word through a ResourceManager and keeps the original word wherever
' no resource is found. Each space-separated word may first have some characters stripped. It is
' then looked up as written, in lower case, and with its first letter upper-cased. The results are
' rejoined with single spaces and duplicate words are removed.
Imports System.Globalization
Imports System.Resources
Imports Valvato.Core

Public NotInheritable Class Translator

    Public Shared Function TranslatedString(ByVal resourceManager As ResourceManager, ByVal value As String, Optional ByVal culture As CultureInfo = Nothing, Optional ByVal removeNonTranslatableChars As Boolean = False) As String

        If value Is Nothing Then
            Return ""
        End If

        If culture Is Nothing Then
            culture = PublicSettingsProperty.Settings.CultureInfo
        End If

        ' Split with no arguments breaks on whitespace, so two adjacent spaces produce an empty
        ' part that is also looked up.
        Dim parts As String() = value.Split
        Dim translatedParts As New List(Of String)
        Dim result As String = ""

        For Each part As String In parts

            If removeNonTranslatableChars Then

                part = part.Replace(",", "").Replace("-", "").Replace("1", "").Replace("2", "").Replace("3", "").Replace("4", "").Replace("5", "")

            End If

            ' Only the lookup key has ß replaced; an untranslated word falls back to the
            ' unmodified part.
            Dim key As String = part.Replace("ß", "ss")
            Dim translatedPart As String = key
            Try
                translatedPart = resourceManager.GetString(key, culture)
            Catch ex As Exception
                translatedPart = Nothing
            End Try
            If translatedPart Is Nothing Then
                Try
                    translatedPart = resourceManager.GetString(key.ToLower, culture)
                Catch ex As Exception
                    translatedPart = Nothing
                End Try
            End If
            If translatedPart Is Nothing Then
                Try
                    ' An empty key skips the capitalized lookup, so it falls through to the
                    ' original part.
                    If key.Length > 0 Then
                        translatedPart = resourceManager.GetString(key.Substring(0, 1).ToUpper & key.Substring(1, key.Length - 1), culture)
                    End If
                Catch ex As Exception
                    translatedPart = Nothing
                End Try
            End If
            If translatedPart Is Nothing Then translatedPart = part

            translatedParts.Add(translatedPart)
        Next

        result = ""

        Dim first As Boolean = True

        For Each part As String In translatedParts

            If first Then
                result = part
                first = False
            Else
                result &= " " & part
            End If

        Next

        ' Repeated words are dropped case-sensitively, so "to to" becomes "to". This also applies
        ' to words repeated inside a single translation.
        result = String.Join(" ", result.Split(" "c).Distinct)

        Return result

    End Function

End Class
