''' The layout's data contracts (BasicLayout and its object collection) are written in the
''' model's schema namespace, the one LegacyXmlReader maps the old layout namespaces to.
<Assembly: Runtime.Serialization.ContractNamespace("http://schemas.valvato.de/vistable/v1/model", ClrNamespace:="Valvato.Vistable.Touch.BasicObject.LayoutObjectTypes")>
