' A reflection-based event whose subscribers are held weakly and called by method name. When a
' form is available, Raise queues delivery on its UI thread with BeginInvoke, so handlers run
' later; otherwise they run at once on the caller's thread. Collected subscribers are dropped
' during Remove and during delivery.
Imports System.Xml.Serialization
Imports System.Collections

Public Class MVPEvent
#Region " Private Members "
  Private _triggers As ArrayList = New ArrayList

#End Region

#Region " Methods "
  Private Delegate Sub RaiseImplementationHandler(ByVal parameters() As Object)
#End Region

#Region " Properties "

  Private Shared _MainForm As Form
  Public Shared Property MainForm() As Form
    Get
      Return _MainForm
    End Get
    Set(ByVal value As Form)
      _MainForm = value
    End Set
  End Property

#End Region

  Public Sub Add(ByVal target As Object, ByVal methodName As String)
    If target Is Nothing Then Throw New ArgumentNullException("target")
    If methodName Is Nothing Then Throw New ArgumentNullException("methodName")
    _triggers.Add(New EventTrigger(target, methodName))
  End Sub

  Public Sub Remove(ByVal target As Object)
    Dim i As Integer = 0
    While i < _triggers.Count
      Dim trigger As EventTrigger = _triggers(i)

      Dim triggerTarget As Object = trigger.Target.Target
      If triggerTarget Is Nothing OrElse triggerTarget Is target Then
        _triggers.RemoveAt(i)

      Else
        ' The index moves on only when nothing was removed, since RemoveAt shifts the next trigger
        ' into slot i.
        i += 1
      End If
    End While
  End Sub

  Public Overloads Sub Raise(ByVal ParamArray parameters() As Object)
    Dim targetForm As Form = MainForm
    If targetForm Is Nothing Then
      targetForm = Form.ActiveForm
    End If
    If targetForm Is Nothing Then
      RaiseImplementation(parameters)
    Else
      ' The parameters array is wrapped in another array so BeginInvoke passes it as the handler's
      ' single argument rather than spreading it.
      targetForm.BeginInvoke(New RaiseImplementationHandler(AddressOf RaiseImplementation), New Object() {parameters})
    End If
  End Sub

  Private Overloads Sub RaiseImplementation(ByVal ParamArray parameters() As Object)
    Dim i As Integer = 0
    While i < _triggers.Count
      Dim trigger As EventTrigger = _triggers(i)

      Dim triggerTarget As Object = trigger.Target.Target
      If triggerTarget Is Nothing Then
        _triggers.RemoveAt(i)

      Else
        Try
          trigger.Method.Invoke(triggerTarget, parameters)
        Catch ex As Exception
          ' A failing handler is reported and skipped, and later subscribers are still called.
          MessageBox.Show(String.Format("Object: {0}. Method: {1}. Error: {2}.", _
              triggerTarget.GetType.FullName, trigger.Method.Name, ex.Message), _
              "Cannot invoke the operation handler.", _
              MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        i += 1
      End If
    End While
  End Sub

End Class
