Namespace Plugins
  ''' <summary>
  ''' Creates a standard for data access of plugins. Makes it possible to store the access into the shapes - and later into, e.g., Sharepoint services.
  ''' </summary>
  ''' <remarks></remarks>
  Public Interface IPluginConfigurationService

    ''' <summary>
    ''' Each plugin's configuration is one opaque string stored under the plugin name. ConfigExists
    ''' tells an absent entry from a stored one.
    ''' </summary>
    Function ReadConfigStringFromLayout(pluginName As String) As String
    Sub WriteConfigurationStringToLayout(pluginName As String, configurationString As String)

    Function ConfigExists(pluginName As String) As Boolean

  End Interface

End Namespace
