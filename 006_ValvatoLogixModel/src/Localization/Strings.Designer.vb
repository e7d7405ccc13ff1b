Option Strict On
Option Explicit On


Namespace Localization
    
    '''<summary>
    '''  Eine stark typisierte Ressourcenklasse zum Suchen von lokalisierten Zeichenfolgen usw.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Public Class Strings
        
        Private Shared resourceMan As Global.System.Resources.ResourceManager
        
        Private Shared resourceCulture As Global.System.Globalization.CultureInfo
        
        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")>  _
        Friend Sub New()
            MyBase.New
        End Sub
        
        '''<summary>
        '''  Gibt die zwischengespeicherte ResourceManager-Instanz zurück, die von dieser Klasse verwendet wird.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("Valvato.Logix.Model.Strings", GetType(Strings).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property
        
        '''<summary>
        '''  Überschreibt die CurrentUICulture-Eigenschaft des aktuellen Threads für alle
        '''  Ressourcenzuordnungen, die diese stark typisierte Ressourcenklasse verwenden.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Shared Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set
                resourceCulture = value
            End Set
        End Property
        
        Public Shared ReadOnly Property aggregate() As String
            Get
                Return ResourceManager.GetString("aggregate", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property cancelNotEmpty() As String
            Get
                Return ResourceManager.GetString("cancelNotEmpty", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property cancelWrongDataFormat() As String
            Get
                Return ResourceManager.GetString("cancelWrongDataFormat", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property createdProductFamiliyMessage() As String
            Get
                Return ResourceManager.GetString("createdProductFamiliyMessage", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property enterName() As String
            Get
                Return ResourceManager.GetString("enterName", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property errorCreatingProductFamily() As String
            Get
                Return ResourceManager.GetString("errorCreatingProductFamily", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property errorLineMessage() As String
            Get
                Return ResourceManager.GetString("errorLineMessage", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property exportColor() As String
            Get
                Return ResourceManager.GetString("exportColor", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property exportName() As String
            Get
                Return ResourceManager.GetString("exportName", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property exportProductFamiliesSheet() As String
            Get
                Return ResourceManager.GetString("exportProductFamiliesSheet", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property exportQty() As String
            Get
                Return ResourceManager.GetString("exportQty", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property exportTransportsSheet() As String
            Get
                Return ResourceManager.GetString("exportTransportsSheet", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ImportXlsxAllDataImported() As String
            Get
                Return ResourceManager.GetString("ImportXlsxAllDataImported", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ImportXlsxDatasetErrors() As String
            Get
                Return ResourceManager.GetString("ImportXlsxDatasetErrors", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ImportXlsxDatasetFound() As String
            Get
                Return ResourceManager.GetString("ImportXlsxDatasetFound", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property newOperation() As String
            Get
                Return ResourceManager.GetString("newOperation", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property newProductionProgram() As String
            Get
                Return ResourceManager.GetString("newProductionProgram", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property newProductLine() As String
            Get
                Return ResourceManager.GetString("newProductLine", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property resourcesCountHierarchy() As String
            Get
                Return ResourceManager.GetString("resourcesCountHierarchy", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property retryAnyway() As String
            Get
                Return ResourceManager.GetString("retryAnyway", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property tooLarge() As String
            Get
                Return ResourceManager.GetString("tooLarge", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property tooLargeRessourcesCount1() As String
            Get
                Return ResourceManager.GetString("tooLargeRessourcesCount1", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property tooLargeRessourcesCount2() As String
            Get
                Return ResourceManager.GetString("tooLargeRessourcesCount2", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property tooLargeRowsCount1() As String
            Get
                Return ResourceManager.GetString("tooLargeRowsCount1", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property tooLargeRowsCount2() As String
            Get
                Return ResourceManager.GetString("tooLargeRowsCount2", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property tooLargeTransportCount2() As String
            Get
                Return ResourceManager.GetString("tooLargeTransportCount2", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property warningNoData() As String
            Get
                Return ResourceManager.GetString("warningNoData", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property warningNoDataInRow() As String
            Get
                Return ResourceManager.GetString("warningNoDataInRow", resourceCulture)
            End Get
        End Property
    End Class
End Namespace
