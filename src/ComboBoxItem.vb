' Pairs the text a ComboBox entry shows with the value stored in the model; ToString returns the
' display text so the list shows it, while presenters compare and write ModelValue.
Imports System.Xml.Serialization

Public Class ComboBoxItem
  Private _ModelValue As Object
  Private _DisplayName As String
  Sub New(ByVal displayName As String, ByVal modelValue As Object)
    _DisplayName = displayName
    _ModelValue = modelValue
  End Sub


  Public ReadOnly Property DisplayName() As String
    Get
      Return _DisplayName
    End Get
  End Property

  Public ReadOnly Property ModelValue() As Object
    Get
      Return _ModelValue
    End Get
  End Property

  Public Overloads Overrides Function ToString() As String
    Return DisplayName
  End Function

End Class
