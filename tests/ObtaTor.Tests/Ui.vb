''' <summary>Drives modal dialogs in-process: an action runs on the next shown form of a type, from inside its modal loop.</summary>
Public Module Ui
    Public Sub OnShown(Of T As Form)(action As Action(Of T))
        Dim started As Date = Now
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick,
            Sub()
                Dim f = Application.OpenForms.OfType(Of T)().FirstOrDefault(Function(x) x.Visible)
                If f Is Nothing Then
                    If (Now - started).TotalSeconds < 30 Then Return
                    ' A dialog that never came: close whatever is open so the test ends.
                    timer.Stop()
                    For Each o As Form In Application.OpenForms.Cast(Of Form)().ToList()
                        o.Close()
                    Next
                    Return
                End If
                timer.Stop()
                timer.Dispose()
                action(f)
            End Sub
        timer.Start()
    End Sub

    Public Function Find(Of T As Control)(parent As Control, name As String) As T
        Return DirectCast(parent.Controls.Find(name, True).Single(), T)
    End Function

    Public Sub Click(parent As Control, name As String)
        Find(Of Button)(parent, name).PerformClick()
    End Sub

    ''' <summary>The class picker through the given button: adds a class of that name and takes it.</summary>
    Public Sub PickNewClass(f As Form, button As String, className As String)
        OnShown(Of frmDgn_SelectViewClass)(Sub(c)
                                               SetText(c, "txtNewName", className)
                                               Click(c, "cmdAdd")
                                               Click(c, "cmdOk")
                                           End Sub)
        Click(f, button)
    End Sub

    Public Sub SetText(parent As Control, name As String, text As String)
        Find(Of Control)(parent, name).Text = text
    End Sub
End Module
