''' <summary>
''' A TextBox and a ComboBox bound to one ValueModel: each follows the other through the model.
''' </summary>
Module Program
  Sub Main()
    Dim model As New ValueModel
    model.Value = "green"
    Dim form As New Form With {.Text = "MVPCore example"}
    Dim combo As New ComboBox With {.Dock = DockStyle.Top, .DropDownStyle = ComboBoxStyle.DropDownList}
    For Each colour As String In {"red", "green", "blue"}
      combo.Items.Add(New ComboBoxItem(colour.ToUpper, colour))
    Next
    Dim box As New TextBox With {.Dock = DockStyle.Top}
    form.Controls.Add(combo)
    form.Controls.Add(box)
    ' The controls' event handlers keep the presenters alive.
    Dim textPresenter As New ElementalControlTextPresenter With {.View = box, .Model = model}
    Dim comboPresenter As New ComboBoxValuePresenter With {.View = combo, .Model = model}
    MVPEvent.MainForm = form
    Application.Run(form)
  End Sub
End Module
