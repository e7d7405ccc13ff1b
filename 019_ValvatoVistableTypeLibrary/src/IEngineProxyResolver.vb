' Maps a layout object to the engine proxy that stands for it.
Imports Valvato.Vistable.TypeLibrary.LayoutObjectTypes

Public Interface IEngineProxyResolver
    Function ResolveProxy(ByVal vlo As ILayoutObject) As IEngineProxy
End Interface
