Public Module PubFunc
    ''' <summary>Whether item is a whole item of the separated list, ignoring case.</summary>
    Public Function ItemExists(item As String, list As String, separator As String) As Boolean
        If String.IsNullOrEmpty(list) Then Return False
        Return Array.Exists(Split(list, separator), Function(x) String.Equals(x, item, StringComparison.OrdinalIgnoreCase))
    End Function

    ''' <summary>Appends item to the separated list (unless noRepeat and it is there) and returns the list.</summary>
    Public Function AppItemToList(item As String, ByRef list As String, separator As String, noRepeat As Boolean) As String
        If noRepeat AndAlso ItemExists(item, list, separator) Then Return list
        list = If(String.IsNullOrEmpty(list), item, list & separator & item)
        Return list
    End Function

    ''' <summary>The text trimmed, without control characters, quotes, angle brackets, commas or "|" (the characters that break the lists and markup names go into).</summary>
    Public Function ClearSpecChar(s As String) As String
        If s Is Nothing Then Return ""
        Return New String(s.Where(Function(c) Not Char.IsControl(c) AndAlso "'""<>,|".IndexOf(c) < 0).ToArray()).Trim()
    End Function

    ''' <summary>The attribute of the node, or the default when the node or the attribute is missing.</summary>
    Public Function getNodeAttr(node As XmlNode, attrName As String, defaultValue As String) As String
        Dim a = If(node Is Nothing OrElse node.Attributes Is Nothing, Nothing, node.Attributes(attrName))
        Return If(a Is Nothing, defaultValue, a.Value)
    End Function
End Module

Partial Public Module PubFunc
    ''' <summary>The items of listA that are not in listB (ignoring case), in listA's order.</summary>
    Public Function SetMinus(listA As String, listB As String, separator As String) As String
        If String.IsNullOrEmpty(listA) Then Return ""
        Return String.Join(separator, Split(listA, separator).Where(Function(x) x <> "" AndAlso Not ItemExists(x, listB, separator)))
    End Function
End Module
