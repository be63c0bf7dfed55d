''' <summary>
''' Tests the two presenters with real WinForms controls: the text presenter copies the model's
''' value into a TextBox and typed text back, even into an Integer DataRow cell, and lets go of a
''' replaced view or model. The combo presenter selects the item whose value equals the model's,
''' clears the selection when none does, and writes a picked item's value back to the model.
''' </summary>
Public Class PresenterTests

  <Fact>
  Public Sub TextPresenter_BindsBothWaysAndUnhooksOldModelAndView()
    Dim oldModel As New ValueModel, model As New ValueModel
    Dim oldBox As New TextBox, box As New TextBox
    oldModel.Value = "a"
    Dim presenter As New ElementalControlTextPresenter With {.View = oldBox, .Model = oldModel}
    Assert.Equal("a", oldBox.Text)
    presenter.View = box
    presenter.Model = model
    box.Text = "typed"
    Assert.Equal("typed", model.Value)
    model.Value = "set"
    Assert.Equal("set", box.Text)
    ' Writes to the replaced model and view must not reach the current pair, which both still hold
    ' "set".
    oldModel.Value = "old model"
    oldBox.Text = "old view"
    Assert.Equal("set", box.Text)
    Assert.Equal("set", model.Value)
  End Sub

  <Fact>
  Public Sub TextPresenter_TypesIntoAnIntegerCell()
    Dim table As New DataTable
    table.Columns.Add("Age", GetType(Integer))
    Dim row As DataRow = table.Rows.Add(1)
    Dim box As New TextBox
    Dim presenter As New ElementalControlTextPresenter With {.View = box, .Model = New CellValueModel(row, "Age")}
    Assert.Equal("1", box.Text)
    box.Text = "33"
    Assert.Equal(33, row("Age"))
  End Sub

  <Fact>
  Public Sub ComboPresenter_SelectsMatchClearsOtherwiseAndWritesPick()
    Dim model As New ValueModel
    model.Value = 2
    Dim combo As New ComboBox
    combo.Items.Add(New ComboBoxItem("One", 1))
    combo.Items.Add(New ComboBoxItem("Two", 2))
    Dim presenter As New ComboBoxValuePresenter With {.View = combo, .Model = model}
    Assert.Equal(1, combo.SelectedIndex)
    model.Value = 3
    Assert.Equal(-1, combo.SelectedIndex)
    combo.SelectedIndex = 0
    Assert.Equal(1, model.Value)
  End Sub

End Class
