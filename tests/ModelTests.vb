' MainForm is shared by every raise, so tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Records what each raise hands to it.
''' </summary>
Public Class Recorder
  ''' <summary>
  ''' Holds each argument in arrival order, so a test can check both how many raises arrived and
  ''' what each one passed.
  ''' </summary>
  Public Calls As New List(Of Object)
  Public Sub Handle(ByVal argument As Object)
    Calls.Add(argument)
  End Sub
End Class

Public Class ModelTests

  <Fact>
  Public Sub ValueModel_RaisesOnceForARealChange()
    Dim model As New ValueModel
    Dim recorder As New Recorder
    ' Registered before the first write, so the recorder sees every raise from the start.
    model.ValueChanged.Add(recorder, "Handle")
    Assert.Null(model.Value)
    model.Value = "a"
    model.Value = "a"
    Assert.Equal("a", model.Value)
    ' Assigning an equal value a second time adds no call, and the single recorded argument is the
    ' model itself, not the new value.
    Assert.Same(model, Assert.Single(recorder.Calls))
  End Sub

  <Fact>
  Public Sub ValueModel_SurvivesBinaryRoundTripWhileWatched()
    Dim model As New ValueModel
    model.Value = "kept"
    ' The presenter subscribes to the model before serialization, so the round trip runs while the
    ' model has a live listener.
    Dim presenter As New ElementalControlTextPresenter With {.View = New TextBox, .Model = model}
    Dim formatter As New Runtime.Serialization.Formatters.Binary.BinaryFormatter
    Dim stream As New IO.MemoryStream
    formatter.Serialize(stream, model)
    ' Rewind so Deserialize reads from the start of what Serialize just wrote.
    stream.Position = 0
    Dim copy As ValueModel = formatter.Deserialize(stream)
    Assert.Equal("kept", copy.Value)
    Dim recorder As New Recorder
    copy.ValueChanged.Add(recorder, "Handle")
    copy.Value = "changed"
    ' One change on the copy reaches a handler added after deserialization exactly once.
    Assert.Single(recorder.Calls)
  End Sub

  <Fact>
  Public Sub MVPEvent_CallsByNameUntilRemoved()
    Dim changed As New MVPEvent
    Dim recorder As New Recorder
    changed.Add(recorder, "Handle")
    ' A name with no matching method is rejected when added, and the earlier "Handle" registration
    ' stays in place.
    Assert.Throws(Of ArgumentException)(Sub() changed.Add(recorder, "Missing"))
    changed.Raise("first")
    ' After Remove, the second raise reaches nothing, so only "first" is recorded.
    changed.Remove(recorder)
    changed.Raise("second")
    Assert.Equal("first", Assert.Single(recorder.Calls))
  End Sub

  <Fact>
  Public Sub MVPEvent_HoldsTargetsWeakly()
    Dim changed As New MVPEvent
    Dim target As WeakReference = AddUnreferencedTarget(changed)
    ' Collecting and waiting for finalizers lets the recorder go, since the event is its only
    ' remaining holder.
    GC.Collect()
    GC.WaitForPendingFinalizers()
    Assert.False(target.IsAlive)
    ' Raising after the target is collected must finish without throwing.
    changed.Raise("after collection")
  End Sub

  ''' <summary>
  ''' NoInlining keeps the recorder's only strong reference in this separate frame, so it is out of
  ''' scope once the caller collects.
  ''' </summary>
  <Runtime.CompilerServices.MethodImpl(Runtime.CompilerServices.MethodImplOptions.NoInlining)>
  Private Function AddUnreferencedTarget(ByVal changed As MVPEvent) As WeakReference
    Dim recorder As New Recorder
    changed.Add(recorder, "Handle")
    Return New WeakReference(recorder)
  End Function

  <Fact>
  Public Sub MVPEvent_MarshalsToMainForm()
    Dim changed As New MVPEvent
    Dim recorder As New Recorder
    changed.Add(recorder, "Handle")
    Using form As New Form
      ' Reading Handle forces the form's window handle to exist before it becomes MainForm.
      Assert.NotEqual(IntPtr.Zero, form.Handle)
      MVPEvent.MainForm = form
      Try
        changed.Raise("queued")
        ' With MainForm set, Raise only queues the call; nothing is recorded until DoEvents pumps
        ' the queued message.
        Assert.Empty(recorder.Calls)
        Application.DoEvents()
      Finally
        ' Reset in Finally so a failed assertion cannot leave the shared MainForm pointing at a
        ' disposed form for later tests.
        MVPEvent.MainForm = Nothing
      End Try
    End Using
    Assert.Equal("queued", Assert.Single(recorder.Calls))
  End Sub

  <Fact>
  Public Sub XmlAttributeValueModel_StoresTextAndRejectsMissingAttribute()
    Dim document As New XmlDocument
    document.LoadXml("<a n=""1""/>")
    Dim model As New XmlAttributeValueModel(document.DocumentElement.Attributes("n"))
    model.Value = 5
    Assert.Equal("5", document.DocumentElement.GetAttribute("n"))
    ' An absent attribute indexes to Nothing, which the constructor rejects with
    ' ArgumentNullException.
    Assert.Throws(Of ArgumentNullException)(Function() New XmlAttributeValueModel(document.DocumentElement.Attributes("m")))
  End Sub

  <Fact>
  Public Sub XmlElementValueModel_AppendsThenRewritesFirstText()
    Dim document As New XmlDocument
    document.LoadXml("<a><![CDATA[c]]></a>")
    Dim model As New XmlElementValueModel(document.DocumentElement)
    ' The CDATA child does not count as text, so the value starts empty; the first write appends a
    ' text node and the second rewrites it.
    Assert.Equal("", model.Value)
    model.Value = "one"
    model.Value = "two"
    Assert.Equal("<a><![CDATA[c]]>two</a>", document.DocumentElement.OuterXml)
  End Sub

  <Fact>
  Public Sub XmlCDataSectionValueModel_AppendsThenRewritesFirstSection()
    Dim document As New XmlDocument
    document.LoadXml("<a>t</a>")
    Dim model As New XmlCDataSectionValueModel(document.DocumentElement)
    Assert.Equal("", model.Value)
    model.Value = "one"
    model.Value = "two"
    ' The existing text node is left alone: one CDATA section is appended, then rewritten.
    Assert.Equal("<a>t<![CDATA[two]]></a>", document.DocumentElement.OuterXml)
    Dim empty As New XmlCDataSectionValueModel(document.CreateElement("b"))
    ' Nothing is stored as an empty CDATA section rather than leaving the element without one.
    empty.Value = Nothing
    Assert.Equal("<b><![CDATA[]]></b>", empty.XmlElement.OuterXml)
  End Sub

  <Fact>
  Public Sub CellValueModel_WritesCellAndFollowsOnlyItsOwnCell()
    Dim table As New DataTable
    table.Columns.Add("Name", GetType(String))
    table.Columns.Add("Age", GetType(Integer))
    Dim row As DataRow = table.Rows.Add("Ann", 1)
    Dim other As DataRow = table.Rows.Add("Bob", 2)
    Dim model As New CellValueModel(row, "Name")
    Dim recorder As New Recorder
    model.ValueChanged.Add(recorder, "Handle")
    model.Value = "Anna"
    Assert.Equal("Anna", row("Name"))
    Assert.Equal("Anna", model.Value)
    ' Changing another column of this row, or this column of another row, must not raise.
    row("Age") = 3
    other("Name") = "Bea"
    Assert.Single(recorder.Calls)
    ' Writing the cell directly through the row updates the model and raises a second time.
    row("Name") = "Annie"
    Assert.Equal("Annie", model.Value)
    Assert.Equal(2, recorder.Calls.Count)
  End Sub

End Class
