''' The schema namespace the model's data contracts are written in; the layout readers
''' (LegacyXmlReader) map the old model namespaces to it.
<Assembly: Runtime.Serialization.ContractNamespace("http://schemas.valvato.de/vistable/v1/model", ClrNamespace:="Valvato.Vistable.Model")>
