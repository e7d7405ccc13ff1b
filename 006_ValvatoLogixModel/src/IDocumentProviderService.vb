Imports System
Imports System.Collections.Generic
Imports Valvato.Vistable.LayoutLibrary.Model

''' <summary>
''' Owns the currently open Document. Logic should work on the document it is given rather than read
''' the Document property, which exists for view binding. OpenDocument takes the same List(Of
''' Resource) type that ILayoutLibraryProvider.Resources exposes.
''' </summary>
Public Interface IDocumentProviderService

    ''' <summary>
    ''' The current Document
    ''' </summary>
    '''<remarks>Mainly used by GUI View to Two Way Bind. Do not use in your logic.</remarks>
    Property Document As Document


    ''' <summary>
	''' Close the currently open Document.
    ''' </summary>
    Sub CloseDocument()


    ''' <summary>
	''' Create a new Document. Close any currently open Document.
    '''</summary>
    Sub NewDocument()


    ''' <summary>
	''' Opens a new Document. Close any currently open Document.
    ''' </summary>
    ''' <param name="FullFilePath">Full path of the file to open.</param>
    ''' <param name="resources">The list of Resources used for deserialization</param>
    Sub OpenDocument(FullFilePath As String, resources As List(Of Resource))


    ''' <summary>
	''' Save the currently open Document.
    ''' </summary>
    ''' <param name="isSavedFromVistableGui">Indicates whether it is a save from the Vistable GUI (true) or from the Server UI (false).</param>
	Sub SaveDocument(isSavedFromVistableGui As Boolean)


    ''' <summary>
    ''' Serializes Document to file.
    ''' </summary>
    ''' <param name="path">Path of the file to save to.</param>
	Sub Serialize(path As String)


    ''' <summary>
	''' Returns the currently open Document.
    ''' </summary>
    ''' <param name="fullFilePath">Full path of the file to open.</param>
    Function Deserialize(fullFilePath As String) As Document


    ''' <summary>
    ''' Current File's Tcp Address
    ''' </summary>
    ''' <remarks>Is only valued if Server is not Started and Client is connected to a file Server.</remarks>
    Property EndPointAddressShort As String


End Interface
