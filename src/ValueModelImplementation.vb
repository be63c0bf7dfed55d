' Base for the value models: subclasses supply only raw storage through Primitive_Get and
' Primitive_Set, while Value adds change detection and notification. A write that equals the
' stored value is dropped without calling Primitive_Set or raising ValueChanged. Otherwise storage
' is written first and subscribers are told afterwards.
Imports System.Xml.Serialization

<Serializable>
Public MustInherit Class ValueModelImplementation
  Implements IValueModel

#Region " Private Members "

  ' Subscribers are not serialized; a copy gets a new event on first access.
  <NonSerialized>
  Private _ValueChanged As MVPEvent

#End Region


#Region " Constructors "
  Protected Sub New()
  End Sub

#End Region


#Region " Properties "

  Public ReadOnly Property ValueChanged() As MVPEvent Implements IValueModel.ValueChanged
    Get
      If _ValueChanged Is Nothing Then _ValueChanged = New MVPEvent
      Return _ValueChanged
    End Get
  End Property

  Public Property Value() As Object Implements IValueModel.Value
    Get
      Return Primitive_Get()
    End Get
    Set(ByVal value As Object)
      If AreEqual(Primitive_Get(), value) Then
        Exit Property
      End If
      Primitive_Set(value)
      ValueChanged.Raise(Me)
    End Set
  End Property

  Protected Function AreEqual(ByVal first As Object,
                              ByVal second As Object) As Boolean
    If first Is Nothing And second Is Nothing Then
      Return True
    End If
    If first Is Nothing Xor second Is Nothing Then
      Return False
    End If
    If Object.ReferenceEquals(first, second) Then
      Return True
    End If
    ' Example: a stored boxed Integer 1 compared with Long 1 is unequal under Equals, so the write
    ' goes through and ValueChanged is raised.
    Return first.Equals(second)
  End Function

#End Region

#Region " Protected Methods "

  Protected MustOverride Function Primitive_Get() As Object

  Protected MustOverride Sub Primitive_Set(ByVal value As Object)

#End Region
End Class
