' The plain value model: the value lives in a private field, so it is serialized with the object
' while subscribers are not.
Imports System.Xml.Serialization

<Serializable>
Public Class ValueModel
  Inherits ValueModelImplementation

#Region " Private Members "

  Private _containerValue As Object

#End Region


#Region " Constructors "

  Public Sub New()
  End Sub

#End Region

#Region " ValueModelImplementation "

  Protected Overrides Function Primitive_Get() As Object
    Return _containerValue
  End Function

  Protected Overrides Sub Primitive_Set(ByVal value As Object)
    _containerValue = value
  End Sub

#End Region

End Class
