' Maps numeric external ids to fixed Guids for the special shapes and symbol masters, and exposes
' groups of those Guids as arrays. AllSymbolGuids and AllBillboardGuids fill a shared list once
' through GuidFromExternalId and hand out a fresh copy on each call, while AllSpecialObjectGuids
' rebuilds its array every time. The loop ranges must stay in step with the cases, because an id
' without a case yields Guid.Empty and would be added as such.
Imports System

Public NotInheritable Class SpecialMasterGuids

    ''' <summary>
    ''' Caches for the lazily built groups; Nothing means not built yet, and once built they are
    ''' never rebuilt, so within one process a later change to the mapping does not reach them.
    ''' </summary>
    Private Shared _allSymbolGuids As List(Of Guid)
    Private Shared _allBillboardGuids As List(Of Guid)

    ''' <summary>
    ''' Initialised once with the type, so each read returns the same Guid value.
    ''' </summary>
    Public Shared ReadOnly Property AreaSmall As Guid = New Guid("152c4875-4a3b-477e-8364-3e156d8d89f7")
    Public Shared ReadOnly Property AreaMedium As Guid = New Guid("9757f35c-9088-4982-88dd-93e39b55a0c4")
    Public Shared ReadOnly Property AreaLarge As Guid = New Guid("2d8f9ed6-a038-4104-94d9-40a6d331530d")
    Public Shared ReadOnly Property AreaWithOutline As Guid = New Guid("fec0e408-9427-4ae9-9ad1-0749caeb55ad")
    Public Shared ReadOnly Property CircleSmall As Guid = New Guid("da6bd365-69c3-436f-959d-4aa89c62717d")
    Public Shared ReadOnly Property CircleMedium As Guid = New Guid("3ad4b77c-f292-4a72-afcf-4cf408e187b2")
    Public Shared ReadOnly Property CircleLarge As Guid = New Guid("3200dd81-d6f1-4478-8632-185d588fbec3")
    Public Shared ReadOnly Property TextField As Guid = New Guid("07e41855-6bb5-4cb0-ae36-e00fbf253cc0")
    Public Shared ReadOnly Property PolygonWithOutline As Guid = New Guid("e226ad5e-1403-436b-88b9-7e20d354c5e1")
    Public Shared ReadOnly Property Polygon As Guid = New Guid("08f57409-1293-453e-bbda-a7345be91b2f")

    ''' <summary>
    ''' Builds a new array of the ten shape Guids on each call, so callers can change their copy
    ''' freely; Polygon comes before PolygonWithOutline here, unlike the declaration order.
    ''' </summary>
    Public Shared ReadOnly Property AllSpecialObjectGuids As Guid()
        Get
            Dim list As New List(Of Guid)
            list.Add(AreaSmall)
            list.Add(AreaMedium)
            list.Add(AreaLarge)
            list.Add(AreaWithOutline)
            list.Add(CircleSmall)
            list.Add(CircleMedium)
            list.Add(CircleLarge)
            list.Add(TextField)
            list.Add(Polygon)
            list.Add(PolygonWithOutline)
            Return list.ToArray
        End Get
    End Property


    Public Shared ReadOnly Property AllSymbolGuids As Guid()
        Get
            ' Filled on first access; the loops below add 6, 5 and 15 ids plus two single ones, 28
            ' Guids in all, each taken from the mapping further down.
            If _allSymbolGuids Is Nothing Then
                _allSymbolGuids = New List(Of Guid)

                For i As Integer = 1854 To 1859 '6 axis symbols
                    _allSymbolGuids.Add(GuidFromExternalId(i))
                Next

                For i As Integer = 2074 To 2078 '5 person symbols
                    _allSymbolGuids.Add(GuidFromExternalId(i))
                Next

                For i As Integer = 1866 To 1880 '15 ergo symbols
                    _allSymbolGuids.Add(GuidFromExternalId(i))
                Next

                _allSymbolGuids.Add(GuidFromExternalId(1882)) 'podest
                _allSymbolGuids.Add(GuidFromExternalId(1886)) 'tubes
            End If

            ' Returns a copy, so callers cannot alter the cached list.
            Return _allSymbolGuids.ToArray
        End Get
    End Property

    ''' <summary>
    ''' Each shape id returns its shared property, so both paths agree; symbol ids build a Guid from
    ''' a literal on every call. Ids 1881 and 1883 to 1885 have no case and fall through to Case
    ''' Else.
    ''' </summary>
    Public Shared ReadOnly Property GuidFromExternalId(externalId As Integer) As Guid
        Get
            Select Case externalId
                Case 25 : Return AreaSmall
                Case 266 : Return AreaMedium
                Case 267 : Return AreaLarge
                Case 736 : Return CircleSmall
                Case 737 : Return CircleMedium
                Case 738 : Return CircleLarge
                Case 1041 : Return PolygonWithOutline
                Case 1042 : Return Polygon
                Case 2000 : Return AreaWithOutline
                Case 735 : Return TextField


                Case 1854 : Return New Guid("d5f5389f-2b94-4aae-bd6b-6340ab1d0eef")
                Case 1855 : Return New Guid("6eea5f31-1d62-423f-be1e-d8e83f7dc692")
                Case 1856 : Return New Guid("e1801272-fc07-4b7a-9e4e-ae244442b95d")
                Case 1857 : Return New Guid("9889f84b-daab-4375-935d-ad8ed2d0a342")
                Case 1858 : Return New Guid("9872b2ee-1945-436b-92ab-012040ab6a02")
                Case 1859 : Return New Guid("44ce9479-15fd-46d3-aa1d-30c07a3cce09")

                Case 2074 : Return New Guid("db326e52-989e-45a6-b0b4-0116c3ad1ebe")
                Case 2075 : Return New Guid("4843b3a7-7bd5-4c9f-b882-66e983c162b6")
                Case 2076 : Return New Guid("2924a141-c105-4d46-8c18-cce55f34fc89")
                Case 2077 : Return New Guid("2cbf329a-f3ed-418e-a6aa-6458dab4f91e")
                Case 2078 : Return New Guid("8dd95f96-8b9b-4736-93d1-b388c1f607a9")

                'Ergo
                Case 1866 : Return New Guid("168e15b5-59b1-4d5d-af5e-669e64fe1425")
                Case 1867 : Return New Guid("baddc65d-7cb7-4bc4-b2ea-f9cc384e10e6")
                Case 1868 : Return New Guid("bec2a0f7-d840-480b-92f5-092281c73af7")
                Case 1869 : Return New Guid("bac4f3a8-dbc7-4e94-8774-af8814398f30")
                Case 1870 : Return New Guid("e35fd8fd-4a8d-48db-82d2-cb59751e004c")
                Case 1871 : Return New Guid("54fe89b3-90c6-4c32-8c5b-4356f3035c79")
                Case 1872 : Return New Guid("32a17743-226a-4d11-8d13-989e4bd331ec")
                Case 1873 : Return New Guid("f9294e05-a227-4af4-b54d-228fedeb309d")
                Case 1874 : Return New Guid("adc91116-4127-4439-930a-7120c02a9971")
                Case 1875 : Return New Guid("760a9880-ec69-44bd-a2e2-0d15b56e72a5")
                Case 1876 : Return New Guid("1f4a81df-3663-462c-ac02-f2f768be298c")
                Case 1877 : Return New Guid("92edb92a-9d34-4eae-80c8-675c7f5ab82c")
                Case 1878 : Return New Guid("d3dbe97d-ba17-4b66-b6ba-ac0c9d9c6524")
                Case 1879 : Return New Guid("cfbfd0ec-5eab-4875-bb37-3fb4eeddc7fb")
                Case 1880 : Return New Guid("2bccc109-b663-4d7b-814f-628f6763ff63")

                Case 1882 : Return New Guid("9a7a96ac-2b9f-4aae-ba5e-48f5d4330fc3")
                Case 1886 : Return New Guid("99a4928d-c7c7-4831-a94c-9292b4e69fc3")

                ' Nothing for a Guid is Guid.Empty, not a null reference, so callers detect an
                ' unmapped id by comparing with Guid.Empty.
                Case Else : Return Nothing

            End Select
        End Get
    End Property

    ''' <summary>
    ''' Uses the same ids 2074 to 2078 as the person symbols, so every billboard Guid is also in
    ''' AllSymbolGuids; built once and copied out like that list.
    ''' </summary>
    Public Shared ReadOnly Property AllBillboardGuids As Guid()
        Get
            If (_allBillboardGuids Is Nothing) Then
                _allBillboardGuids = New List(Of Guid)
                For i As Integer = 2074 To 2078
                    _allBillboardGuids.Add(GuidFromExternalId(i))
                Next
            End If
            Return _allBillboardGuids.ToArray
        End Get
    End Property
End Class
