' Stand-in for the MetroFramework control library: its controls are the plain WinForms controls
' with the extra designer properties the forms set.
Namespace MetroFramework
    Public Enum MetroColorStyle
        [Default] = 0
        Blue = 4
    End Enum

    Public Enum MetroThemeStyle
        [Default] = 0
        Light = 1
        Dark = 2
    End Enum

    Public Enum MetroCheckBoxSize
        Small = 0
        Medium = 1
        Tall = 2
    End Enum

    Public Enum MetroTextBoxSize
        Small = 0
        Medium = 1
        Tall = 2
    End Enum
End Namespace

Namespace MetroFramework.Controls
    Public Class MetroButton
        Inherits Button
        Public Property UseSelectable As Boolean = True
        Public Property Highlight As Boolean
    End Class

    Public Class MetroLabel
        Inherits Label
    End Class

    Public Class MetroCheckBox
        Inherits CheckBox
        Public Property UseSelectable As Boolean = True
        Public Property FontSize As MetroCheckBoxSize
    End Class

    Public Class MetroTextBox
        Inherits TextBox

        Public Class MetroTextButton
            Inherits Button
            Public Property Style As MetroColorStyle
            Public Property Theme As MetroThemeStyle
            Public Property UseSelectable As Boolean = True
        End Class

        Public ReadOnly Property CustomButton As New MetroTextButton With {.Visible = False}
        Public Property UseSelectable As Boolean = True
        ''' <summary>
        ''' These watermark properties are only stored here, unlike MetroFramework's MetroTextBox,
        ''' which shows the watermark while the box is empty.
        ''' </summary>
        Public Property WaterMark As String = ""
        Public Property WaterMarkColor As Color = SystemColors.GrayText
        Public Property WaterMarkFont As Font
        Public Property FontSize As MetroTextBoxSize
    End Class
End Namespace
