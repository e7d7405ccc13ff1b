' Represents an operation in a product line's flow, with a resource, an annotation, times and a
' Guid identity. Equality via = compares only the Guid. The graph helpers find the product line
' that contains this operation and filter its transports by source or sink, so predecessor,
' successor and transport lists are derived from the transports rather than stored.
Imports System.Runtime.Serialization
Imports Valvato.Logix.Model.Localization

<DataContract(Name:="Operation")>
Public Class Operation
    Inherits ModelBase

    ''' <summary>
    ''' Maximum annotation length; longer text is cut on assignment, so a 6000-character value keeps
    ''' its first 5000 characters.
    ''' </summary>
    Private Const annotationLength As Integer = 5000

#Region "Properties"

    <OptionalField> Dim _name As String

    <DataMember()> Public Property Name() As String
        Get
            Return _name
        End Get
        Set(value As String)
            _name = value
            ' Renaming marks the document dirty but, unlike Resource, records no undo entry
            ' because it uses the one-argument overload.
            RaisePropertyChanged("Name")
        End Set
    End Property

    <OptionalField> Dim _resource As Resource

    <DataMember()> Public Property Resource() As Resource
        Get
            Return _resource
        End Get
        Set(value As Resource)
            Dim oldValue As Resource = _resource
            _resource = value
            RaisePropertyChanged("Resource", oldValue, value)
        End Set
    End Property

    ''' <summary>
    ''' Identity used by the = and &lt;&gt; operators; it is assigned in each constructor and
    ''' serialized, so it survives saving and loading.
    ''' </summary>
    <DataMember()> Dim id As Guid

#Region "Attributes"


    <OptionalField> Dim _annotation As String
    <DataMember()> Public Property Annotation() As String
        Get
            Return _annotation
        End Get
        Set(value As String)
            If Not value Is Nothing AndAlso value.Length > annotationLength Then
                Try
                    value = value.Substring(0, annotationLength)
                Catch ex As Exception

                End Try
            End If
            _annotation = value
            RaisePropertyChanged("Annotation")
        End Set
    End Property

    <OptionalField> Dim _CT As Double

    <DataMember()> Public Property CT() As Double
        Get
            Return _CT
        End Get
        Set(value As Double)
            _CT = value
            RaisePropertyChanged("CT")
        End Set

    End Property

    <OptionalField> Dim _BZ As Double

    <DataMember()> Public Property BZ() As Double
        Get
            Return _BZ
        End Get
        Set(value As Double)
            _BZ = value
            RaisePropertyChanged("BZ")
        End Set

    End Property

    <OptionalField>
    Private _timeField1 As String = ""
    <DataMember()>
    Public Property TimeField1() As String
        Get
            Return _timeField1
        End Get
        Set(value As String)

            ' Nothing and empty text are both stored as an empty string, so the field is never
            ' Nothing after assignment.
            If value Is Nothing OrElse value.Length < 1 Then
                _timeField1 = ""
            Else
                _timeField1 = value
            End If

            RaisePropertyChanged("TimeField1")
        End Set

    End Property


    <OptionalField>
    Private _timeFieldSetup1 As String = ""
    <DataMember()>
    Public Property TimeFieldSetup1() As String
        Get
            Return _timeFieldSetup1
        End Get
        Set(value As String)
            If value Is Nothing OrElse value.Length < 1 Then
                _timeFieldSetup1 = ""
            Else
                _timeFieldSetup1 = value
            End If

            RaisePropertyChanged("TimeFieldSetup1")
        End Set
    End Property

#End Region

#End Region

#Region "Constructor"

    ''' <summary>
    ''' The constructors set fields directly rather than through the properties, so creating an
    ''' operation raises no change events, adds no undo entries and leaves the document clean.
    ''' </summary>
    Sub New(doc As Document)

        Me.Document = doc
        _name = Strings.enterName
        id = Guid.NewGuid()
        _CT = 0

    End Sub

    Sub New(doc As Document, name As String)

        Me.Document = doc
        _name = name
        id = Guid.NewGuid()
        _CT = 0

    End Sub

    Sub New(doc As Document, name As String, ct As Double)

        Me.Document = doc
        _name = name
        id = Guid.NewGuid()
        _CT = ct

    End Sub

#End Region

#Region "Methods"

    ''' <summary>
    ''' Two operations are equal when their ids match, even if they are different instances; this
    ''' operator does not change Equals or GetHashCode, which LINQ Except and Contains use.
    ''' </summary>
    Public Shared Operator =(ByVal a As Operation, b As Operation) As Boolean
        Return a.id = b.id
    End Operator

    Public Shared Operator <>(ByVal a As Operation, b As Operation) As Boolean
        Return Not a = b
    End Operator

    Public Overrides Function ToString() As String
        Return Name
    End Function

    Public Function GetPredecessors() As IEnumerable(Of Operation)

        ' Finds the first product line whose operations contain this one; if none does, or it has
        ' no transports, an empty list is returned.
        Dim ProductLine As ProductLine = (From productLine1 As ProductLine In Me.Document.ProductionProgram.ProductLines
                Where productLine1.Operations.Contains(Me)).FirstOrDefault

        If ProductLine Is Nothing OrElse (ProductLine.Transports) Is Nothing Then Return New List(Of Operation)

        ' Returned as a deferred query, so it is evaluated against the current transports at each
        ' enumeration. It yields one source per incoming transport, so two transports from the
        ' same operation list that operation twice.
        Return From t In ProductLine.Transports Where t.Sink = Me Select t.Source
    End Function

    Public Function GetSuccessors() As IEnumerable(Of Operation)

        Dim ProductLine As ProductLine = (From productLine1 As ProductLine In Me.Document.ProductionProgram.ProductLines
                Where productLine1.Operations.Contains(Me)).FirstOrDefault

        If ProductLine Is Nothing OrElse (ProductLine.Transports) Is Nothing Then Return New List(Of Operation)

        ' Same as GetPredecessors but in the flow direction; Exporter.GetTransports recurses over
        ' this list.
        Return From t In ProductLine.Transports Where t.Source = Me Select t.Sink
    End Function

    Public Function GetTransportsIn() As IEnumerable(Of Transport)

        Dim ProductLine As ProductLine = (From productLine1 As ProductLine In Me.Document.ProductionProgram.ProductLines
                Where productLine1.Operations.Contains(Me)).FirstOrDefault

        If ProductLine Is Nothing OrElse (ProductLine.Transports) Is Nothing Then Return New List(Of Transport)

        Return From t In ProductLine.Transports Where t.Sink = Me Select t
    End Function

    Public Function GetTransportsOut() As IEnumerable(Of Transport)

        Dim ProductLine As ProductLine = (From productLine1 As ProductLine In Me.Document.ProductionProgram.ProductLines
                Where productLine1.Operations.Contains(Me)).FirstOrDefault

        If ProductLine Is Nothing OrElse (ProductLine.Transports) Is Nothing Then Return New List(Of Transport)

        ' Outgoing transports, matched with the id-based = operator; Exporter uses these to order
        ' its export rows.
        Return From t In ProductLine.Transports Where t.Source = Me Select t
    End Function

#End Region

End Class
