' Turns a text record of semicolon-separated key=value pairs into an entry that keeps a few fixed
' fields plus a string attribute map. Typed accessors and derived flags read values from that map.
' Shared helpers build a TypeLibrary Master and a closed safety-area outline from an entry.
' GetmodTxtEntriesAsync loads one record per file, filters and indexes the entries, and collects
' problems in the shared error list that Errors exposes.
Imports Valvato.Vistable.TypeLibrary

Public Class ModelsTxtEntry
    Public Const SafetyAreaLayerName = "VALVATO_VISTABLE_SAFETYAREA"
    Public Const Geometry2dLayerName = "VALVATO_VISTABLE_GEOMETRY2D"

    Public Property Id As Guid
    Public Property ExternalId As String
    Public Property VistableType As String
    Public Property Attributes As New Dictionary(Of String, String)

    Public ReadOnly Property IsPublished As Boolean
        Get
            ' The comparison ignores case. A missing State key makes GetAttribute throw, so
            ' callers check ContainsKey first, as GetmodTxtEntriesAsync does.
            Return GetAttribute(Of String)("State").ToLower = "veröffentlicht"
        End Get
    End Property
    Public ReadOnly Property IsDemoVersion As Boolean
        Get
            Return GetAttribute(Of String)("DemoVersion").ToLower = "ja"
        End Get
    End Property
    Public ReadOnly Property IsSetup As Boolean
        Get
            Return IsPublished AndAlso FullVersion
        End Get
    End Property
    Public ReadOnly Property FullVersion As Boolean
        Get
            Return GetAttribute(Of String)("FullVersion").ToLower = "ja"
        End Get
    End Property

    ''' <summary>
    ''' Equality looks only at ExternalId, so two entries with different Id or attributes still
    ''' count as equal.
    ''' </summary>
    Public Overloads Shared Operator =(a As ModelsTxtEntry, b As ModelsTxtEntry) As Boolean
        Return a.ExternalId = b.ExternalId
    End Operator


    ''' <summary>
    ''' A missing key becomes a MissingMemberException. Format and cast failures are rethrown with
    ''' the key, the raw value and ExternalId. For any T other than String, Integer or Boolean, the
    ''' default of T is returned.
    ''' </summary>
    Public Function GetAttribute(Of T)(attr As String) As T

        Dim attributValue As T = Nothing 'convert attribute value to type T
        Dim strValue As String = Nothing

        Try
            strValue = Attributes.Item(attr)
            If GetType(T) = GetType(String) Then
                attributValue = CObj(strValue)
            ElseIf GetType(T) = GetType(Integer) Then
                ' A comma is read as the decimal point before invariant parsing, so "12,5" is
                ' parsed as the text "12.5".
                attributValue = CObj(Double.Parse(strValue.Replace(",", "."), Globalization.CultureInfo.InvariantCulture))
            ElseIf GetType(T) = GetType(Boolean) Then
                attributValue = CObj(CBool(strValue))
            End If

        Catch ex As Collections.Generic.KeyNotFoundException
            Throw New MissingMemberException("modtxtEntry", attr)
        Catch ex As FormatException
            Throw New FormatException($"Wrong format of {attr} (value='{strValue}', externalID: {ExternalId}")
        Catch ex As InvalidCastException
            Throw New InvalidCastException($"Wrong format of {attr} (value='{strValue}', externalID: {ExternalId})")
        Catch ex As Exception

            Throw ex
        End Try

        Return attributValue

    End Function

    Public Overloads Shared Operator <>(a As ModelsTxtEntry, b As ModelsTxtEntry) As Boolean
        Return Not a = b
    End Operator

    ''' <summary>
    ''' Holds Nothing until GetmodTxtEntriesAsync has run once, and each later call replaces the
    ''' list.
    ''' </summary>
    Public Shared ReadOnly Property Errors As List(Of String)
        Get
            Return _errors
        End Get
    End Property

    Public Shared Function GetEntryFromTxtLine(line As String) As ModelsTxtEntry
        Dim instance = New ModelsTxtEntry
        For Each attr In line.Split(";")
            ' A pair whose value itself contains "=" splits into more than two tokens and is
            ' dropped without notice.
            Dim tokens = attr.Split("=")
            If tokens.Count = 2 Then
                Select Case tokens(0)
                    Case "ID"
                        instance.ExternalId = tokens(1)
                    Case "GUID_"
                        ' A GUID that does not parse leaves Id as Guid.Empty.
                        Guid.TryParse(tokens(1), instance.Id)
                    Case "ObjectType"
                        instance.VistableType = tokens(1)
                    Case Else
                        ' A repeated attribute key makes Add throw, so the whole line fails to
                        ' parse.
                        instance.Attributes.Add(tokens(0), tokens(1))
                End Select
            End If

        Next

        Return instance
    End Function

    Public Shared Function ReadSafetyArea(entry As ModelsTxtEntry) As List(Of devDept.Geometry.Point3D)
        Dim pointList = New List(Of devDept.Geometry.Point3D)
        Dim saString = entry.GetAttribute(Of String)("saUser")
        ' Expects text of the form "([x,y],[x,y],...])". Any other saUser value yields an empty
        ' list.
        If Not saString.StartsWith("([") Then Return pointList

        ' Example: "([1.5,2],[3,4])" becomes "1.5,2],[3,4", then "1.5,2|3,4" on the next line, and
        ' gives the points (1500,2000,0) and (3000,4000,0).
        saString = saString.Substring(2, saString.Length - 4) ' entfernen von ([  und ]) am Ende
        saString = saString.Replace("],[", "|")
        Dim splitsParameter As Char = "|"

        For Each strPoint In saString.Split(splitsParameter)
            Dim strCoord = strPoint.Split(",")
            Dim coord = New devDept.Geometry.Point3D(Double.Parse(strCoord(0), Globalization.CultureInfo.InvariantCulture), Double.Parse(strCoord(1), Globalization.CultureInfo.InvariantCulture), 0)
            coord *= 1000.0
            pointList.Add(coord)
        Next

        ' Repeating the first point closes the outline, so two input points give three list items.
        ' Empty input reaches this line only if parsing has already thrown.
        pointList.Add(pointList.First) 'geschlossener Safetybereich'

        Return pointList
    End Function

    Public Shared Function BuildMaster(txtEntry As ModelsTxtEntry) As Vistable.TypeLibrary.Models.Master

        If Not VistableObjectTypePlain.AllTypes.Contains(txtEntry.VistableType) Then
            Throw New Exception(($"External ID {txtEntry.ExternalId}: ObjectType '{txtEntry.VistableType}' not in list of TypeLibrary.VistableObjectTypePlain"))
        End If

        Dim masterObj As New Valvato.Vistable.TypeLibrary.Models.Master(txtEntry.Id, txtEntry.VistableType)
        masterObj.ModelsId = txtEntry.ExternalId
        masterObj.Name = txtEntry.GetAttribute(Of String)("Name").Trim

        masterObj.Tags = New List(Of String)
        ' The whole Tags text becomes one tag and is not split.
        If txtEntry.GetAttribute(Of String)("Tags").Length > 0 Then
            masterObj.Tags.Add(txtEntry.GetAttribute(Of String)("Tags"))
        End If

        Dim currentCat = txtEntry.GetAttribute(Of String)("CurrentCatalogue")

        ' Only these object types get sizes, flags and visibility. Every other allowed type keeps
        ' the Master defaults. Any attribute missing here throws.
        Select Case txtEntry.VistableType
            Case "Unbekannt", "TextField", "Flaeche", "Kreis", "Polygon", "Sign"

                masterObj.ShowLabel = txtEntry.GetAttribute(Of Boolean)("showLabel")
                masterObj.ShowAreaLabel = txtEntry.GetAttribute(Of Boolean)("showAreaLabel")
                masterObj.Width = txtEntry.GetAttribute(Of Integer)("Width")
                masterObj.Length = txtEntry.GetAttribute(Of Integer)("Length")
                masterObj.zHeight = txtEntry.GetAttribute(Of Integer)("Height")
                masterObj.OffsetPosZ = txtEntry.GetAttribute(Of Integer)("OffsetPosZ")
                masterObj.IsFlowObject = txtEntry.GetAttribute(Of Boolean)("isSourceSink") 'Durchlauffläche
                masterObj.IsCollisionObject = txtEntry.GetAttribute(Of Boolean)("saCheck")
                masterObj.AreaType = txtEntry.GetAttribute(Of String)("AreaType")
                masterObj.Shadow = txtEntry.GetAttribute(Of Boolean)("Shadow")
                masterObj.Visible = True

        End Select

        Return masterObj

    End Function


    Shared _errors As List(Of String)

    ''' <summary>
    ''' Each file's full text is parsed as a single record. The dictionary key is an Integer, so
    ''' ExternalId must convert to a number. Skipped entries in setup-only mode leave no error. A
    ''' file that cannot be read ends the call with an exception.
    ''' </summary>
    Public Shared Async Function GetmodTxtEntriesAsync(filelist As String(), Optional setupOnly As Boolean = True) As Task(Of Dictionary(Of Integer, ModelsTxtEntry))
        Dim dic = New Dictionary(Of Integer, ModelsTxtEntry)
        _errors = New List(Of String)

        Await Task.Run(
            Sub()
                For Each file As String In filelist
                    Dim modTxt = IO.File.ReadAllText(file, Text.Encoding.Default)
                    Dim entry As ModelsTxtEntry = Nothing
                    Try
                        entry = ModelsTxtEntry.GetEntryFromTxtLine(modTxt)
                    Catch ex As Exception

                    End Try

                    ' A parse failure leaves entry as Nothing and is reported as a damaged file,
                    ' not thrown.
                    If entry Is Nothing OrElse entry.Attributes.Count = 0 OrElse entry.ExternalId = "" Then
                        _errors.Add("[ERROR] txt beschädigt: " & file)
                    ElseIf setupOnly AndAlso Not (entry.Attributes.ContainsKey("State") AndAlso entry.Attributes.ContainsKey("FullVersion") AndAlso entry.IsPublished AndAlso entry.FullVersion) Then
                        Continue For
                    Else
                        If IO.Path.GetFileNameWithoutExtension(file) = entry.ExternalId Then
                            Try
                                ' A non-numeric or repeated ExternalId makes Add throw, and both
                                ' cases are logged with the same message.
                                dic.Add(entry.ExternalId, entry)
                            Catch ex As Exception
                                _errors.Add("[ERROR] " & file & " ExternalID ungültig oder doppelt: " & entry.ExternalId)
                            End Try
                        Else
                            _errors.Add("[ERROR] " & file & " enthält falsche ExternalID: " & entry.ExternalId)
                        End If
                    End If

                Next
            End Sub)

        Return dic

    End Function

End Class
