Imports System
Imports System.Collections.Generic
Imports System.Runtime.Serialization

Namespace LayoutDocument
''' <summary>
''' This is the interface for the meta data of a vistable layout.
''' </summary>
Public Interface IMetaData
    ''' <summary>
    ''' Concretes layer : Hold version information of the layout
    ''' </summary>
    ''' <remarks></remarks>
    <DataContract()>
    Class VersionClass
        ''' <summary>
        ''' All parts start at 0, which the Major setter would reject, so a default instance reports
        ''' 0.0.000.
        ''' </summary>
        <DataMember(Name:="Major")>
        Private _major As Int32 = 0
        Private _minor As Int32 = 0
        Private _build As Int32 = 0

        Public Sub New()

        End Sub

        ''' <summary>
        ''' The value must not be Nothing. All parts stay 0 if it is shorter than five characters or
        ''' does not split into exactly three dot-separated parts.
        ''' </summary>
        Public Sub New(ByVal value As String)
            ' Format must be 1.9.999
            If value.Length >= 5 Then
                Dim s() As String = value.Split(".")

                If s.Length = 3 Then
                    Try
                        ' Val reads only leading digits, so "1x" gives 1. A part outside its
                        ' setter range throws here.
                        Major = Val(s(0))
                        Minor = Val(s(1))
                        Build = Val(s(2))
                    Catch ex As Exception
                        ' Any parse or range failure resets all three parts, so no partly parsed
                        ' version is kept.
                        _major = 0
                        _minor = 0
                        _build = 0
                    End Try
                End If
            End If
        End Sub

        ' Version
        Public Property Major() As Int32
            Get
                Return _major
            End Get
            Set(ByVal value As Int32)
                If value < 1 OrElse value > 9 Then Throw New ArgumentOutOfRangeException("Major must be between 1 and 9")
                _major = value
            End Set
        End Property
        <DataMember(Name:="Minor")>
        Public Property Minor() As Int32
            Get
                Return _minor
            End Get
            Set(ByVal value As Int32)
                If value < 0 OrElse value > 9 Then Throw New ArgumentOutOfRangeException("Minor must be between 0 and 9")
                _minor = value
            End Set
        End Property
        <DataMember(Name:="Build")>
        Public Property Build() As Int32
            Get
                Return _build
            End Get
            Set(ByVal value As Int32)
                If value < 0 OrElse value > 999 Then Throw New ArgumentOutOfRangeException("Build must be between 0 and 999")
                _build = value
            End Set
        End Property
        ''' <summary>
        ''' Returns the version as Int32 value (combines the values of build, minor and major
        ''' </summary>
        ''' <returns>Int32 containing the version</returns>
        ''' <remarks></remarks>
        Public Function VersionNumber() As Int32
            ' This relies on Major and Minor being single digits and Build padded to three digits.
            ' For example, 1.9.5 gives 19005, so a larger number means a later version. Revision
            ' is not included.
            Return Val(Major & Minor & Build.ToString("D3"))
        End Function

        ''' <summary>
        ''' Get the version as string, versions are divided by top
        ''' </summary>
        ''' <returns>String containing the version. Build-numbers is right-filled with '0's</returns>
        ''' <remarks></remarks>
        Public Function VersionString() As String
            ' For example, 1.9.5 gives "1.9.005", which the string constructor parses back to the
            ' same parts.
            Return Major & "." & Minor & "." & Build.ToString("D3")
        End Function

        ''' <summary>
        ''' Revision is serialized but left out of VersionNumber and VersionString.
        ''' </summary>
        <DataMember(Name:="Revision")>
        Public Property Revision() As Int32 = 0
    End Class

    ''' <summary>
    ''' This class holds additional information of a project.
    ''' Its designated for future application wide storing of
    ''' project metadata.
    ''' </summary>
    ''' <remarks></remarks>
    <DataContract(Name:="AdditionalMetaData")>
    Class AdditionalMetaData
        Public Sub New()
        End Sub

        Public Sub New(ByVal name As String, ByVal value As String)
            Me.Name = name
            Me.Value = value
        End Sub

        ' properties of this class
        <DataMember(Name:="Name")>
        Public Property Name() As String
        <DataMember(Name:="Value")>
        Public Property Value() As String
    End Class

    ''' <summary>
    ''' Title of the project
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Property Title() As String
    ''' <summary>
    ''' Note of the project. It can contain any textual information.
    ''' </summary>
    ''' <remarks></remarks>
    Property Notes() As String
    ''' <summary>
    ''' The version of the vistable layout as long
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Property Version() As VersionClass
    ''' <summary>
    ''' Holds application specific Meta Data
    ''' </summary>
    ''' <remarks></remarks>
    Property Additional() As List(Of AdditionalMetaData)
    ''' <summary>
    ''' Maximum width for arrows for messuring (connector, measures)
    ''' </summary>
    ''' <remarks></remarks>
    Property MaxArrowWidth() As Int64
End Interface
End Namespace
