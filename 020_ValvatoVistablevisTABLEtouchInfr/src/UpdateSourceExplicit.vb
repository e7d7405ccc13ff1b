Option Strict On
Option Explicit On
''' <summary>
''' Attribute zum Kennzeichnen von Settings für das Überschreiben von Settings beim MsiUpdate
''' </summary>
Public Class UpdateSourceExplicit : Inherits Attribute
End Class
