' Builds and splits tree node keys of the form "N<id>" or "N<id>_<subKey>", and adds a chain of
' nodes to an Ocx11.MyTree from a comma-separated key list. Each item in the chain is keyed
' through MakeKey and passed on with the previous item's key. ParseKey reverses MakeKey, and
' Option Compare Text makes the underscore search and the key comparisons ignore case.
Option Compare Text

Public Class TvNodeKey
	Friend Shared Function MakeKey(tbID As Int32) As String
		Return MakeKey(tbID, "")
	End Function

	Friend Shared Function MakeKey(tbID As Int32, subKey As String) As String
		Dim ss As String

		' 只在ParseKey函数中，自行判断格式正确性，否则后面的报错提示信息没有用。

		ss = "N" & tbID
		' An empty subKey leaves just "N" followed by tbID, so MakeKey(5) and MakeKey(5, "") both
		' give "N5"; MakeKey(5, "ab") gives "N5_ab".
		If subKey <> "" Then
			ss = ss + "_" + subKey
		End If
		Return ss
	End Function

	Friend Shared Function MakeKey(tbID As Int32, subKey As Int32) As String
		Return MakeKey(tbID, CStr(subKey))
	End Function

	Friend Shared Sub ParseKey(key As String, ByRef tbID As Int32, ByRef subKey As String)
		Dim p As Int32
		p = InStr(1, key, "_", CompareMethod.Text)
		Dim ss As String

		' The key splits at the first underscore only, so "N5_ab_c" gives tbID 5 and subKey
		' "ab_c". The first character is dropped, and the rest must convert with CInt.
		If p > 0 Then
			ss = Mid(key, 1, p - 1)
			subKey = Mid(key, p + 1)
		Else
			ss = key
			subKey = ""
		End If

		tbID = CInt(Mid(ss, 2))
	End Sub

	Friend Shared Sub AddNodeLink(ByRef tree As Ocx11.MyTree,
						  keyList As String _
						 ,
						  Optional selKey As String = "" _
						 ,
						  Optional eType As CESEnum_DataTvType = CESEnum_DataTvType.Folder _
						 ,
						  Optional selTxt As String = "" _
						 )
		' The empty parent key and bRealKey False make every node key a cumulative path from the
		' first item.
		AddFullLinkNodes(tree, keyList, eType,
			 "" _
			, False, selKey, selTxt
			)
	End Sub

	''' <summary>
	''' Make Full-Link Key/Node
	''' </summary>
	''' <param name="tree"></param>
	''' <param name="keyList"></param>
	''' <param name="eType"></param>
	''' <param name="pKey"></param>
	''' <param name="bRealKey"></param>
	''' <param name="selKey"></param>
	''' <param name="selTxt"></param>
	''' <remarks></remarks>
	Friend Shared Sub AddFullLinkNodes(ByRef tree As Ocx11.MyTree,
						  keyList As String, eType As CESEnum_DataTvType _
						 ,
						  Optional pKey As String = "" _
						 ,
						  Optional bRealKey As Boolean = False _
						 ,
						  Optional selKey As String = "" _
						 ,
						  Optional selTxt As String = "" _
						 )
		Dim sKeyS() As String = Split(keyList, ",", -1, CompareMethod.Text)
		Dim i As Int32

		Dim node As TreeNode
		Dim fullkey As String = String.Empty
		Dim i2 As Int32
		Dim pKey2 As String = String.Empty
		Dim rKey As String = String.Empty
		Dim txt As String = String.Empty

		' selTxt, when given, replaces the image key derived from eType for all nodes added here.
		If Not String.IsNullOrEmpty(selTxt) Then
			txt = selTxt
		Else
			txt = DataKey.GetDataTypeImgKey(eType)
		End If

		Dim tt As String = String.Empty
		rKey = pKey
		For i = 0 To sKeyS.Length - 1
			' An item's shown text is the part before its first colon, or the whole item if it has
			' none.
			i2 = InStr(1, sKeyS(i), ":", CompareMethod.Text)
			If i2 > 0 Then
				tt = Mid(sKeyS(i), 1, i2 - 1)
			Else
				tt = sKeyS(i)
			End If

			' Without bRealKey the key path accumulates, so for "a,b:B" the keys are built from
			' "a" and then "a,b:B". With bRealKey, each key uses only its own item, followed by
			' "|" and the previous full key.
			pKey2 = IIf(i = 0, "", pKey2 & ",")
			pKey2 = pKey2 & sKeyS(i)
			If (bRealKey = True) Then
				pKey2 = sKeyS(i)
			End If

			' eType is passed as its numeric value into MakeKey's Int32 parameter.
			fullkey = MakeKey(eType, pKey2)
			If (bRealKey = True) Then
				fullkey = fullkey + IIf(rKey = "", "", "|" & rKey)
			End If
			' An existing node with the same key is reused, so repeated calls add only the missing
			' links.
			node = tree.GetNode(fullkey)

			If (node Is Nothing) Then
				tree.AddNode(fullkey, tt, rKey, txt, "", False, False, False, Nothing, -1)
			End If

			If (fullkey = selKey) Then
				tree.SelectedNode = tree.GetNode(fullkey)
			End If

			' rKey starts as pKey and, after each item, holds that item's key, which is passed to
			' AddNode with the next one.
			rKey = fullkey
		Next i
	End Sub

End Class
