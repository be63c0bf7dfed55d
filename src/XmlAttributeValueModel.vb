' Exposes an XML attribute's text as a value model; the constructor rejects Nothing.
Imports System
Imports System.Xml
Imports System.Xml.Serialization
Public Class XmlAttributeValueModel
  Inherits ValueModelImplementation

#Region " Private Members "
  Private _xmlAttribute As XmlAttribute

#End Region

#Region " Constructor "
  Public Sub New(ByVal xmlAttribute As XmlAttribute)
    If xmlAttribute Is Nothing Then Throw New ArgumentNullException("xmlAttribute")
    _xmlAttribute = xmlAttribute
  End Sub

#End Region

#Region " Properties "

  Public ReadOnly Property XmlAttribute() As XmlAttribute
    Get
      Return _xmlAttribute
    End Get
  End Property

#End Region

#Region " ValueModelImplementation "
  Protected Overrides Function Primitive_Get() As Object
    Return _xmlAttribute.Value
  End Function

  Protected Overrides Sub Primitive_Set(ByVal value As Object)
    ' The value is converted to a String; since reads return a String, setting Integer 5 over "5"
    ' still counts as a change and raises ValueChanged.
    _xmlAttribute.Value = value
  End Sub

#End Region
End Class
