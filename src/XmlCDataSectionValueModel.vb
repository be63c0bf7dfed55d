' Exposes the text of an element's first CDATA section as a value model, reading "" when there is
' none. Writes replace that section's text or append a new section.
Imports System
Imports System.Xml
Imports System.Xml.Serialization
Imports Microsoft.VisualBasic
Public Class XmlCDataSectionValueModel
  Inherits ValueModelImplementation

#Region " Constructor "
  Public Sub New(ByVal xmlElement As XmlElement)
    _XmlElement = xmlElement
  End Sub


#End Region

#Region " Properties "

  Private _XmlElement As XmlElement
  Public ReadOnly Property XmlElement() As XmlElement
    Get
      Return _XmlElement
    End Get
  End Property

#End Region

#Region " ValueModelImplementation "
  Protected Overrides Function Primitive_Get() As Object
    ' Only the first CDATA child is read, and other children are ignored.
    For Each n As System.Xml.XmlNode In XmlElement.ChildNodes
      If TypeOf n Is XmlCDataSection Then Return n.Value
    Next
    Return String.Empty
  End Function

  ''' <summary>
  ''' Setting "" on an element with no section matches the "" read, so the Value setter stops before
  ''' this runs and nothing is appended.
  ''' </summary>
  Protected Overrides Sub Primitive_Set(ByVal value As Object)
    For Each n As XmlNode In XmlElement.ChildNodes
      If TypeOf n Is XmlCDataSection Then
        n.Value = value
        Exit Sub
      End If
    Next
    ' With no section present, one holding value's text ("" for Nothing) is appended, so the next
    ' read finds it.
    XmlElement.AppendChild(XmlElement.OwnerDocument.CreateCDataSection(Convert.ToString(value)))
  End Sub

#End Region
End Class
