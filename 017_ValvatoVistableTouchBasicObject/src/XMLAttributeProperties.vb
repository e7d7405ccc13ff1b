' Contract for looking up one layout attribute by name, with a flag for case-insensitive matching,
' and for listing all attributes.
Imports System.Collections.Generic
Imports Valvato.Vistable.TypeLibrary

Public Interface XMLAttributeProperties

#Region "Public Functions"
    Function XMLAttribute(name As String, notCaseSensitive As Boolean) As TypeLibrary.Structures.Attribute

#End Region


#Region "Public Interfaces"
    ReadOnly Property XMLAttributes() As IList(Of Valvato.Vistable.TypeLibrary.Primitives.ILayoutObjectAttribute)

#End Region

End Interface
