' Keeps a ComboBox selection in step with a value model, and the list must hold only ComboBoxItem
' objects. A model change selects the item whose ModelValue equals the model value, or clears the
' selection if none does. A user's choice writes the chosen ModelValue into the model. Each setter
' resyncs when the other side is already set.
Imports System.Windows

Public Class ComboBoxValuePresenter

#Region " Properties "

  Private _Model As IValueModel
  Public Property Model() As IValueModel
    Get
      Return _Model
    End Get
    Set(ByVal value As IValueModel)
      If _Model IsNot Nothing Then _Model.ValueChanged.Remove(Me)
      _Model = value
      Model_Changed(Nothing)
      _Model.ValueChanged.Add(Me, "Model_Changed")
    End Set
  End Property

  Private _View As ComboBox
  Public Property View() As ComboBox
    Get
      Return _View
    End Get
    Set(ByVal value As ComboBox)
      If _View IsNot Nothing Then
        RemoveHandler _View.TextChanged, AddressOf Control_TextChanged_EventHandler
        If TypeOf ([View]) Is ComboBox Then
          RemoveHandler _View.SelectedIndexChanged, AddressOf Control_TextChanged_EventHandler
        End If
      End If
      _View = value

      If Model IsNot Nothing Then Model_Changed(Nothing)
      AddHandler _View.TextChanged, AddressOf Control_TextChanged_EventHandler
      If TypeOf ([View]) Is ComboBox Then
        AddHandler _View.SelectedIndexChanged, AddressOf Control_TextChanged_EventHandler
      End If
    End Set
  End Property

#End Region

#Region " Methods "
  Public Sub [Model_Changed](ByVal ignored As Object)
    If View Is Nothing Then Exit Sub
    ' Matching uses Equals, so a boxed Integer 1 does not match a model holding Long 1.
    For Each item As ComboBoxItem In View.Items
      If item.ModelValue.Equals(Model.Value) Then
        View.SelectedItem = item
        Exit Sub
      End If
    Next
    View.SelectedIndex = -1
  End Sub

  Public Sub [Control_TextChanged_EventHandler](ByVal sender As Object,
                                                ByVal e As EventArgs)
    If Model Is Nothing Then Exit Sub
    ' Clearing the selection in Model_Changed raises SelectedIndexChanged with no item, which
    ' stops here instead of writing to the model.
    If View.SelectedItem Is Nothing Then Exit Sub
    Model.Value = View.SelectedItem.ModelValue
  End Sub
#End Region

End Class
