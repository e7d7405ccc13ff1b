Option Strict On
Option Explicit On


Namespace Localization
    
    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0"), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()> _
    Public Class LayerNames
        
        Private Shared resourceMan As Global.System.Resources.ResourceManager
        
        Private Shared resourceCulture As Global.System.Globalization.CultureInfo
        
        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
        Friend Sub New()
            MyBase.New
        End Sub
        
        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Public Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("Valvato.Vistable.TypeLibrary.LayerNames", GetType(LayerNames).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property
        
        '''<summary>
        '''  Overrides the current thread's CurrentUICulture property for all
        '''  resource lookups using this strongly typed resource class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Public Shared Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set
                resourceCulture = value
            End Set
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Bemaßung.
        '''</summary>
        Public Shared ReadOnly Property Bemaßung() As String
            Get
                Return ResourceManager.GetString("Bemaßung", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to CAD Zeichnung.
        '''</summary>
        Public Shared ReadOnly Property CADZeichnung() As String
            Get
                Return ResourceManager.GetString("CADZeichnung", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Kamera.
        '''</summary>
        Public Shared ReadOnly Property Kamera() As String
            Get
                Return ResourceManager.GetString("Kamera", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Materialfluss.
        '''</summary>
        Public Shared ReadOnly Property Materialfluss() As String
            Get
                Return ResourceManager.GetString("Materialfluss", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Netz.
        '''</summary>
        Public Shared ReadOnly Property Netz() As String
            Get
                Return ResourceManager.GetString("Netz", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Objekte.
        '''</summary>
        Public Shared ReadOnly Property Objekte() As String
            Get
                Return ResourceManager.GetString("Objekte", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Sicherheitsabstand.
        '''</summary>
        Public Shared ReadOnly Property Sicherheitsabstand() As String
            Get
                Return ResourceManager.GetString("Sicherheitsabstand", resourceCulture)
            End Get
        End Property
    End Class
End Namespace
