' The contract presenters bind to: an object value and its change event.
Imports System.Xml.Serialization

Public Interface IValueModel
  Property Value() As Object
  ReadOnly Property ValueChanged() As MVPEvent
End Interface
