' Stand-in for the data layer's expression checker: SQLite prepares each expression against the
' tables of the stand-in database, so a bad table, field or syntax is refused for real.
Imports System.Text.RegularExpressions

''' <summary>What an expression is for; the checker reads a filter condition as a WHERE clause.</summary>
Public Enum Enum_esExpUseFor
    Enum_esExpUseFor_FilterCond = 3
    Enum_esExpUseFor_RepoFields = 5
    ESEXPUSEFOR_Attch_Comput = 7
End Enum

''' <summary>Expression data types; numbered as CESEnum_BaseType.</summary>
Public Enum Enum_ExpDataType
    Enum_ExpDataType_Vary = 0
    EXDT_VALUE = 0
    EXDT_NUMBER = 2
    Enum_ExpDataType_Boolean = 4
End Enum

Public Enum CESEnum_BaseType
    Vary = 0
    Text = 1
    Number = 2
    DateTime = 3
    [Boolean] = 4
End Enum

Public Structure CESType_ExpOptionExists
    Public hasDT_SysVar_Rep As Boolean
    Public hasInputVar As Boolean
    Public hasSysVar_Rep As Boolean
    Public hasSysVar_User As Boolean
End Structure

Public Class cExpressionWrapper
    Private m_Conn As Object
    Private m_Dts As String = ""

    Public Property expOptionExists As CESType_ExpOptionExists
    Public Property ErrNumber As Integer
    Public Property ErrDescription As String = ""

    Public Sub Conn(server As Object)
        m_Conn = server
        ErrNumber = 0
        ErrDescription = ""
    End Sub

    ''' <summary>The tables (comma list) the expressions may use.</summary>
    Public Sub setDts(tableNames As String)
        m_Dts = If(tableNames, "")
    End Sub

    Private Function Tables() As String()
        Return m_Dts.Split({","c}, StringSplitOptions.RemoveEmptyEntries).Select(Function(t) t.Trim()).ToArray()
    End Function

    ''' <summary>
    ''' Checks the expression against the tables set by setDts. multi tells that it is one
    ''' "Table.Field"; baseType is the CESEnum_BaseType of its result.
    ''' </summary>
    Public Function Verify(useFor As Integer, ByRef expr As String, ByRef errStr As String, ByRef multi As Boolean, ByRef baseType As Integer) As Boolean
        ErrNumber = 0
        ErrDescription = ""
        expr = Trim(If(expr, ""))
        If expr = "" Then Return Failed("The expression is empty.", errStr)
        Dim from As String = String.Join(", ", Tables())
        If from = "" Then Return Failed("No table is chosen for the expression.", errStr)
        Dim isFilter As Boolean = (useFor = Enum_esExpUseFor.Enum_esExpUseFor_FilterCond)
        Try
            Using cn = EsDb.Open(m_Conn)
                Dim sql As String = If(isFilter, "SELECT 1 FROM " & from & " WHERE (" & expr & ") LIMIT 0",
                                                 "SELECT (" & expr & ") FROM " & from & " LIMIT 0")
                Using cmd = EsDb.Command(cn, sql), rd = cmd.ExecuteReader()
                End Using
                Dim m As Match = Regex.Match(expr, "^([\p{L}_][\p{L}\p{Nd}_]*)\.([\p{L}_][\p{L}\p{Nd}_]*)$")
                multi = m.Success
                If isFilter Then
                    baseType = CESEnum_BaseType.Boolean
                ElseIf multi Then
                    Dim decl = EsDb.Columns(cn, m.Groups(1).Value).FirstOrDefault(Function(c) String.Equals(c.Key, m.Groups(2).Value, StringComparison.OrdinalIgnoreCase)).Value
                    baseType = BaseTypeOf(If(decl, "").ToUpperInvariant())
                Else
                    Dim t As Object = EsDb.Scalar(cn, "SELECT typeof((" & expr & ")) FROM " & from & " LIMIT 1")
                    baseType = If(t Is Nothing, CESEnum_BaseType.Vary, BaseTypeOf(CStr(t).ToUpperInvariant()))
                End If
            End Using
            errStr = ""
            Return True
        Catch ex As Exception
            Return Failed(ex.Message.Replace(vbCrLf, " "), errStr)
        End Try
    End Function

    Public Shared Function BaseTypeOf(decl As String) As CESEnum_BaseType
        If decl.Contains("INT") OrElse decl.Contains("NUM") OrElse decl.Contains("DEC") OrElse decl.Contains("REAL") OrElse decl.Contains("DOUB") OrElse decl.Contains("FLOA") Then Return CESEnum_BaseType.Number
        If decl.Contains("DATE") OrElse decl.Contains("TIME") Then Return CESEnum_BaseType.DateTime
        If decl = "" OrElse decl = "NULL" Then Return CESEnum_BaseType.Vary
        Return CESEnum_BaseType.Text
    End Function

    Private Function Failed(message As String, ByRef errStr As String) As Boolean
        ErrNumber = -1
        ErrDescription = message
        errStr = message
        Return False
    End Function

    ''' <summary>
    ''' Drops from a condition every AND/OR term that uses one of the named tables, e.g. removing
    ''' "B" from "A.x = 1 AND B.y = 2 OR A.z = 3" leaves "A.x = 1 OR A.z = 3".
    ''' </summary>
    Public Sub removeDt(tableNames As String, ByRef expr As String, dataType As Enum_ExpDataType)
        If String.IsNullOrEmpty(expr) Then Return
        Dim removed = tableNames.Split({","c}, StringSplitOptions.RemoveEmptyEntries).Select(Function(t) Regex.Escape(t.Trim())).ToArray()
        If removed.Length = 0 Then Return
        Dim uses As New Regex("(?<![\p{L}\p{Nd}_])(" & String.Join("|", removed) & ")\s*\.", RegexOptions.IgnoreCase)
        Dim kept As New System.Text.StringBuilder
        Dim connector As String = ""
        Dim depth As Integer = 0, inQuote As Boolean = False, start As Integer = 0
        Dim i As Integer = 0
        While i <= expr.Length
            Dim atEnd As Boolean = (i = expr.Length)
            Dim conn As Match = Nothing
            If Not atEnd Then
                Dim ch As Char = expr(i)
                If ch = "'"c Then inQuote = Not inQuote
                If Not inQuote Then
                    If ch = "("c Then depth += 1
                    If ch = ")"c Then depth -= 1
                    If depth = 0 Then conn = Regex.Match(expr.Substring(i), "^\s+(AND|OR)\s+", RegexOptions.IgnoreCase)
                End If
            End If
            If atEnd OrElse (conn IsNot Nothing AndAlso conn.Success) Then
                Dim term As String = expr.Substring(start, i - start).Trim()
                If term <> "" AndAlso Not uses.IsMatch(term) Then
                    If kept.Length > 0 Then kept.Append(" " & connector & " ")
                    kept.Append(term)
                End If
                If atEnd Then Exit While
                connector = conn.Groups(1).Value.ToUpperInvariant()
                i += conn.Length
                start = i
            Else
                i += 1
            End If
        End While
        expr = kept.ToString()
    End Sub
End Class
