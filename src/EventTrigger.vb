''' <summary>
''' One subscription for MVPEvent: a weak reference to the subscriber, so it can still be collected,
''' and the public method found by name; an unknown name throws ArgumentException.
''' </summary>
Friend Class EventTrigger
  Public Target As WeakReference
  Public Method As System.Reflection.MethodInfo

  Public Sub New(ByVal target As Object, _
      ByVal methodName As String)
    Me.Target = New WeakReference(target)
    Me.Method = target.GetType.GetMethod(methodName)
    If Me.Method Is Nothing Then _
        Throw New ArgumentException(String.Format(
        "The specified method {0} could not be located in the object {1}", _
        methodName, target.GetType.FullName))
  End Sub
End Class
