Option Strict On
Option Explicit On


Namespace Localization
''' <summary>
'''   A strongly-typed resource class, for looking up localized strings, etc.
''' </summary>
<Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0"), _
 Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
Friend Class Strings

    Private Shared resourceMan As Global.System.Resources.ResourceManager

    Private Shared resourceCulture As Global.System.Globalization.CultureInfo

    <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
    Friend Sub New()
        MyBase.New()
    End Sub

    '<summary>
    '  Returns the cached ResourceManager instance used by this class.
    '</summary>
    <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Friend Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
        Get
            If Object.ReferenceEquals(resourceMan, Nothing) Then
                Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("Valvato.Core.Strings", GetType(Strings).Assembly)
                resourceMan = temp
            End If
            Return resourceMan
        End Get
    End Property

    '<summary>
    '  Overrides the current thread's CurrentUICulture property for all
    '  resource lookups using this strongly typed resource class.
    '</summary>
    <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Friend Shared Property Culture() As Global.System.Globalization.CultureInfo
        Get
            Return resourceCulture
        End Get
        Set(ByVal value As Global.System.Globalization.CultureInfo)
            resourceCulture = value
        End Set
    End Property

    '<summary>
    '  Looks up a localized string similar to <html>
    'Unfortunately, the software crashes during this operation.<p></p>
    '<p>Errors have been logged and are checked at regular intervals.
    '</p></html>.
    '</summary>
    Friend Shared ReadOnly Property bugreport() As String
        Get
            Return ResourceManager.GetString("bugreport", resourceCulture)
        End Get
    End Property

    '<summary>
    '  Looks up a localized string similar to Comment:.
    '</summary>
    Friend Shared ReadOnly Property comment() As String
        Get
            Return ResourceManager.GetString("comment", resourceCulture)
        End Get
    End Property

    '<summary>
    '  Looks up a localized string similar to Visio file seems to be corrupted..
    '</summary>
    Friend Shared ReadOnly Property corruptVisio() As String
        Get
            Return ResourceManager.GetString("corruptVisio", resourceCulture)
        End Get
    End Property

    '<summary>
    '  Looks up a localized string similar to A fatal error occurred. MegaCriteria shuts down..
    '</summary>
    Friend Shared ReadOnly Property fatal() As String
        Get
            Return ResourceManager.GetString("fatal", resourceCulture)
        End Get
    End Property

    '<summary>
    '  Looks up a localized string similar to This version is incompatible to the current process definition.  The file was created by an older software version..
    '</summary>
    Friend Shared ReadOnly Property oldSoftware() As String
        Get
            Return ResourceManager.GetString("oldSoftware", resourceCulture)
        End Get
    End Property

    '<summary>
    '  Looks up a localized string similar to System out of memory. MegaCriteria shuts down..
    '</summary>
    Friend Shared ReadOnly Property outOfMemory() As String
        Get
            Return ResourceManager.GetString("outOfMemory", resourceCulture)
        End Get
    End Property

    '<summary>
    '  Looks up a localized string similar to Please send this message.
    '</summary>
    Friend Shared ReadOnly Property pleaseSendThisMessage() As String
        Get
            Return ResourceManager.GetString("pleaseSendThisMessage", resourceCulture)
        End Get
    End Property

    '<summary>
    '  Looks up a localized string similar to Sending the report failed!.
    '</summary>
    Friend Shared ReadOnly Property reportSendFailed() As String
        Get
            Return ResourceManager.GetString("reportSendFailed", resourceCulture)
        End Get
    End Property

    '<summary>
    '  Looks up a localized string similar to Unfortunately Visio returned an erroneous value. 
    'Please restart  Visio and this software; reloading the page might also help..
    '</summary>
    Friend Shared ReadOnly Property RPC_E_SERVERFAULT() As String
        Get
            Return ResourceManager.GetString("RPC_E_SERVERFAULT", resourceCulture)
        End Get
    End Property

    '<summary>
    '  Looks up a localized string similar to Transferring the file failed..
    '</summary>
    Friend Shared ReadOnly Property transferFailed() As String
        Get
            Return ResourceManager.GetString("transferFailed", resourceCulture)
        End Get
    End Property

    '<summary>
    '  Looks up a localized string similar to MegaCriteria 1.0 is up to date with Visio 2007 until beta-version 3.6.44.0.. For newer version installed Visio 2010 is required.
    '</summary>
    Friend Shared ReadOnly Property Visio2007NotSupportedMessage() As String
        Get
            Return ResourceManager.GetString("Visio2007NotSupportedMessage", resourceCulture)
        End Get
    End Property

    '<summary>
    '  Looks up a localized string similar to MegaCriteria 1.0 relies on Visio 2010 service pack 2 or higher. Please update your Visio installation.
    '</summary>
    Friend Shared ReadOnly Property Visio2010NoServicePack2InstalledMessage() As String
        Get
            Return ResourceManager.GetString("Visio2010NoServicePack2InstalledMessage", resourceCulture)
        End Get
    End Property

    '<summary>
    '  Looks up a localized string similar to MegaCriteria 1.0 is up to date with Visio 2010 installed service pack 1.0.4450.0.. The service pack1 uses a deprecated font which was replaced in sp2.
    '</summary>
    Friend Shared ReadOnly Property Visio2010NoServicePackInstalledMessage() As String
        Get
            Return ResourceManager.GetString("Visio2010NoServicePackInstalledMessage", resourceCulture)
        End Get
    End Property
End Class
End Namespace
