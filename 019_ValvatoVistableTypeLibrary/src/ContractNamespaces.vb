''' The schema namespaces the type library's data contracts are written in; the layout readers
''' (LegacyXmlReader) map the old namespaces to these.
<Assembly: Runtime.Serialization.ContractNamespace("http://schemas.valvato.de/vistable/typeLibrary", ClrNamespace:="Valvato.Vistable.TypeLibrary")>
<Assembly: Runtime.Serialization.ContractNamespace("http://schemas.valvato.de/vistable/typeLibrary/primitives", ClrNamespace:="Valvato.Vistable.TypeLibrary.Primitives")>
<Assembly: Runtime.Serialization.ContractNamespace("http://schemas.valvato.de/vistable/typeLibrary/structures", ClrNamespace:="Valvato.Vistable.TypeLibrary.Structures")>
