''' <summary>Base of the program's dialogs.</summary>
Public Class BaseDialogForm
    Inherits Form

    Public Sub New()
        StartPosition = FormStartPosition.CenterScreen
    End Sub

    ''' <summary>Whether the user may resize the dialog.</summary>
    Public Property Resizable As Boolean
        Get
            Return FormBorderStyle = FormBorderStyle.Sizable
        End Get
        Set(value As Boolean)
            FormBorderStyle = If(value, FormBorderStyle.Sizable, FormBorderStyle.FixedDialog)
        End Set
    End Property
End Class
