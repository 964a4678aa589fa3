''' <summary>Base of the state objects that describe the current data-tree node.</summary>
Public Class CurrentNodeBase
End Class
