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
End Module

Partial Public Module PubFunc
    ''' <summary>The items of listA that are not in listB (ignoring case), in listA's order.</summary>
    Public Function SetMinus(listA As String, listB As String, separator As String) As String
        If String.IsNullOrEmpty(listA) Then Return ""
        Return String.Join(separator, Split(listA, separator).Where(Function(x) x <> "" AndAlso Not ItemExists(x, listB, separator)))
    End Function
End Module
