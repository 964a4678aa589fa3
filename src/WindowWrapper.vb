''' <summary>
''' Wraps a raw window handle so it can be passed where an IWin32Window owner is expected.
''' </summary>
Public Class WindowWrapper
	Implements System.Windows.Forms.IWin32Window

	Public Sub New(handle As IntPtr)
		m_hwnd = handle
	End Sub

	Public ReadOnly Property Handle() As IntPtr Implements System.Windows.Forms.IWin32Window.Handle
		Get
			Return m_hwnd
		End Get
	End Property

	Private m_hwnd As IntPtr
End Class
