' Binds any control's Text to a value model in both directions. Model changes are written into
' Text. TextChanged, and SelectedIndexChanged for a ComboBox, write Text back into Value, and the
' Value setter's equality check ends the round trip once both hold the same string.
Imports System.Windows

Public Class ElementalControlTextPresenter

#Region " Properties "

  Private _Model As IValueModel
  Public Property Model() As IValueModel
    Get
      Return _Model
    End Get
    Set(ByVal value As IValueModel)
      If _Model IsNot Nothing Then
        _Model.ValueChanged.Remove(Me)
      End If
      _Model = Nothing
      If View IsNot Nothing Then
        ' The Object is converted to String when assigned to Text. No model is bound yet, so the
        ' text is not written back.
        View.Text = value.Value
      End If
      _Model = value
      _Model.ValueChanged.Add(Me, "Model_Changed")
    End Set
  End Property

  Private _View As Control
  Public Property View() As Control
    Get
      Return _View
    End Get
    Set(ByVal value As Control)
      If _View IsNot Nothing Then
        RemoveHandler _View.TextChanged, AddressOf Control_TextChanged_EventHandler
        If TypeOf ([View]) Is ComboBox Then
          RemoveHandler DirectCast(_View, ComboBox).SelectedIndexChanged, AddressOf Control_TextChanged_EventHandler
        End If
      End If

      _View = value

      ' Text is loaded before the handlers are attached, so this first copy is not written back
      ' into the model.
      If Model IsNot Nothing Then View.Text = Model.Value
      AddHandler _View.TextChanged, AddressOf Control_TextChanged_EventHandler
      If TypeOf ([View]) Is ComboBox Then
        AddHandler DirectCast(_View, ComboBox).SelectedIndexChanged, AddressOf Control_TextChanged_EventHandler
      End If
    End Set
  End Property
#End Region

#Region " Methods "
  Public Sub [Model_Changed](ByVal ignored As Object)
    If View IsNot Nothing Then View.Text = Model.Value
  End Sub
  Public Sub [Control_TextChanged_EventHandler](ByVal sender As Object,
                                                ByVal e As EventArgs)
    ' Value receives a String, so a model holding Integer 5 becomes "5" once the text changes.
    If Model IsNot Nothing Then Model.Value = View.Text
  End Sub
#End Region

End Class
