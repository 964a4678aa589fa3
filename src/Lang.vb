''' <summary>
''' Looks up the user-interface text of a key ("R37036", "37036" and 37036 are one key). A key
''' given without a default text is read from Strings.xml; an unknown key reads as itself.
''' </summary>
Public Class Lang
    Private Shared s_Texts As Dictionary(Of String, String)

    Private Shared Function Texts() As Dictionary(Of String, String)
        If s_Texts Is Nothing Then
            Dim d As New Dictionary(Of String, String)
            Using st = GetType(Lang).Assembly.GetManifestResourceStream("ObtaTor.Strings.xml")
                Dim xd As New XmlDocument
                xd.Load(st)
                For Each e As XmlElement In xd.DocumentElement.ChildNodes.OfType(Of XmlElement)()
                    d(e.GetAttribute("k")) = e.InnerText
                Next
            End Using
            s_Texts = d
        End If
        Return s_Texts
    End Function

    Public Shared Function Sug(key As String, Optional defaultText As String = "") As String
        If Not String.IsNullOrEmpty(defaultText) Then Return defaultText
        Dim text As String = Nothing
        If Texts().TryGetValue(key.TrimStart("R"c, "r"c), text) Then Return text
        Return key
    End Function

    ''' <summary>Fills each "@" of the template with the next value.</summary>
    Public Shared Function Format(template As String, ParamArray args() As Object) As String
        Return ErrorControl.GetErrMsg(template, args)
    End Function
End Class

''' <summary>The same lookup as Lang.Sug.</summary>
Public Class hd
    Public Shared Function sug(key As String, Optional defaultText As String = "") As String
        Return Lang.Sug(key, defaultText)
    End Function
End Class
