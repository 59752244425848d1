' Translates text keys through per-language dictionaries read from embedded resources, and
' collects per-page report data such as screen titles and exceptions. The constructor makes one
' LanguageClass per language, but each file is only read and parsed when its Dic is first used,
' through GetEmbeddedResource and then ReadDicFile. GetTrans turns a numeric language id into a
' code with GetLangCode, then looks up the key with GeTransByCode. A key that is not found comes
' back unchanged. Report data is stored under the part of the page URI before the first "/", and
' ClearReportData replaces all three report dictionaries with new empty ones.
Imports System.IO
Imports System.Reflection

Public Class Localizator

	''' <summary>
	''' Keyed by enum name ("en", "cs"); none and user never get an entry.
	''' </summary>
	Private Property Dic As New Dictionary(Of String, LanguageClass)

	Public Property ScreenSearchDic As New Dictionary(Of String, List(Of String))
	Public Property ScreenTitleDic As New Dictionary(Of String, String)
	Public Property ScreenErrorDic As New Dictionary(Of String, List(Of Exception))

	Public Sub ClearReportData()
		ScreenSearchDic = New Dictionary(Of String, List(Of String))
		ScreenErrorDic = New Dictionary(Of String, List(Of Exception))
		ScreenTitleDic = New Dictionary(Of String, String)
	End Sub

	Public Sub New()
		' Only en and cs are added, so lookups for none or user fall through to the empty or
		' key-returning branches.
		For Each s As LanguageEnum In [System].Enum.GetValues(GetType(LanguageEnum))
			If Not (s = LanguageEnum.none) And Not (s = LanguageEnum.user) Then
				Dic.Add(s.ToString, New LanguageClass With {.Id = s})
			End If
		Next
	End Sub

	Public Enum LanguageEnum
		user = -2
		none = -1
		en = 0
		cs = 1
	End Enum

	''' <summary>
	''' Maps a numeric string to an enum name: "0" gives "en", "-2" gives "user". Null, non-numeric
	''' or unmatched input such as "5" falls back to "cs". "-1" gives "none", which has no Dic
	''' entry, so GeTransByCode then returns the key untranslated.
	''' </summary>
	Public Function GetLangCode(langId As String) As String
		Dim result As String
		If Not (IsNullString(langId)) Then
			Dim LangNumber As Integer = 0
			If Integer.TryParse(langId, LangNumber) Then
				For Each s In [System].Enum.GetValues(GetType(LanguageEnum))
					If CInt(s) = LangNumber Then
						Return s.ToString
					End If
				Next
			End If
		End If

		'Return Default language code
		result = LanguageEnum.cs.ToString
		Return result
	End Function


	Private Class LanguageClass

		Public Property Id As LanguageEnum

		''' <summary>
		''' For Id = en this is "PridaTra.client.lang-en.resjson".
		''' </summary>
		Public ReadOnly Property FileName As String
			Get
				Return "PridaTra.client.lang-" & Me.Id.ToString & ".resjson"
			End Get
		End Property

		Private m_Dic As Dictionary(Of String, String)
		Public ReadOnly Property Dic As Dictionary(Of String, String)
			Get
				' Loaded on first access and cached. A missing resource yields Nothing, which
				' ReadDicFile turns into an empty dictionary, and that empty result is cached too.
				If m_Dic Is Nothing Then
					Dim json As String = GetEmbeddedResource(Me.FileName)
					m_Dic = Localizator.ReadDicFile(json)
				End If
				Return m_Dic
			End Get
		End Property
	End Class

	''' <summary>
	''' Known languages return the live cached dictionary. Others get a fresh empty one that is not
	''' stored.
	''' </summary>
	Public Function GetDictionary(ByVal lang As LanguageEnum) As Dictionary(Of String, String)
		If Dic.ContainsKey(lang.ToString) Then
			Return Dic(lang.ToString).Dic
		Else
			Return New Dictionary(Of String, String)
		End If
	End Function

	Public Function GeTransByCode(ByVal key As String, ByVal langCode As String) As String
		' Empty or null keys return a visible marker, and a single space is passed through
		' unchanged.
		If String.IsNullOrEmpty(key) Then Return "[nothing]"
		If key = " " Then Return " "

		If Dic.ContainsKey(langCode) Then
			Dim langObj As LanguageClass = Dic(langCode)
			If langObj.Dic.ContainsKey(key) Then
				Return langObj.Dic(key)
			End If
		End If
		Return key
	End Function

	Private Function HomeUri(pageUri As String) As String
		' VB string equality treats Nothing as "", so both Nothing and "" become "Home".
		If pageUri = "" Then pageUri = "Home"
		Return pageUri
	End Function

	Public Function GetTrans(ByVal key As String, ByVal Language As String, Optional ByVal pageUri As String = Nothing, Optional ByVal screenTitle As String = Nothing) As String
		pageUri = HomeUri(pageUri)
		' A title is recorded only when key and title are present, and the first title seen for a
		' page is kept. For example, "Orders/Edit/5" is stored as "Orders".
		If Not (IsNullString(pageUri) Or IsNullString(key) Or IsNullString(screenTitle)) Then
			If pageUri.Contains("/") Then
				pageUri = pageUri.Substring(0, pageUri.IndexOf("/"))
			End If
			If Not (Me.ScreenTitleDic.ContainsKey(pageUri)) Then
				Me.ScreenTitleDic.Add(pageUri, screenTitle)
			End If
		End If

		Dim langCode As String = GetLangCode(Language)
		Return GeTransByCode(key, langCode)
	End Function

	''' <summary>
	''' Appends the exception to the list for the page's first URI segment, creating that list on
	''' the first call for the page.
	''' </summary>
	Public Sub AddException(ByVal pageuri As String, ByVal ex As Exception)
		pageuri = HomeUri(pageuri)
		If pageuri Is Nothing Or ex Is Nothing Then Return
		If pageuri.Contains("/") Then
			pageuri = pageuri.Substring(0, pageuri.IndexOf("/"))
		End If

		Dim el As New List(Of Exception)
		Dim first As Boolean = True
		If ScreenErrorDic.ContainsKey(pageuri) Then
			el = ScreenErrorDic(pageuri)
			first = False
		End If

		el.Add(ex)
		If first Then
			ScreenErrorDic.Add(pageuri, el)
		Else
			ScreenErrorDic(pageuri) = el
		End If
	End Sub

	''' <summary>
	''' Reading .Dic here forces every language file to be loaded and parsed.
	''' </summary>
	Public Function GetAllKeys() As Dictionary(Of String, IEnumerable(Of String))
		Dim l As New Dictionary(Of String, IEnumerable(Of String))
		For Each kvp As KeyValuePair(Of String, LanguageClass) In Dic
			l.Add(kvp.Value.Id.ToString, kvp.Value.Dic.Keys)
		Next
		Return l
	End Function


#Region "EmbeddedResourceHelper"

	Public Shared Function GetEmbeddedResource(name As String) As String
		Return GetEmbeddedResource(Assembly.GetExecutingAssembly(), name)
	End Function

	Public Shared Function GetEmbeddedResourceNames() As String()
		Return Assembly.GetExecutingAssembly().GetManifestResourceNames()
	End Function

	''' <summary>
	''' Returns Nothing when no resource has this exact name; otherwise returns the whole resource
	''' as text.
	''' </summary>
	Public Shared Function GetEmbeddedResource(assembly As Assembly, name As String) As String
		Dim result As String = ""
		Using stream As Stream = assembly.GetManifestResourceStream(name)
			If stream Is Nothing Then Return Nothing
			Using reader = New StreamReader(stream)
				result = reader.ReadToEnd()
				reader.Close()
			End Using
			stream.Close()
		End Using
		Return result
	End Function

	''' <summary>
	''' A minimal parser for a flat {"key":"value",...} object, not general JSON. It keeps the text
	''' between the first "{" and the first "}", splits it on double quotes, and reads ":" pieces as
	''' value markers and "," pieces as pair ends. Example: "a":"x","b":"y" splits into a, :, x,
	''' ",", b, :, y; a=x is added at the comma and b=y after the loop. Duplicate keys keep their
	''' first value. If any brace or comma is absent, the result is empty.
	''' </summary>
	Public Shared Function ReadDicFile(ByVal FileContent As String) As Dictionary(Of String, String)

		Dim result As New Dictionary(Of String, String)

		If String.IsNullOrEmpty(FileContent) Then
			Return result
		End If

		FileContent = FileContent.Replace(vbNewLine, "")
		Dim OpenBr As Integer = FileContent.IndexOf("{"c)
		Dim CloseBr As Integer = FileContent.IndexOf("}"c)
		Dim ComBr As Integer = FileContent.IndexOf(","c)

		If OpenBr = -1 Or CloseBr = -1 Or ComBr = -1 Then
			Return result
		End If

		Dim val_Key As String = Nothing
		Dim val_Def As String = Nothing
		Dim key As Boolean = False
		Dim Array() As String = FileContent.Substring(OpenBr + 1, CloseBr - (OpenBr + 1)).Split(""""c)

		For Each s As String In Array
			If Not (IsNullString(s)) Then
				Select Case s.Trim
					Case ":"
						key = True
					Case ","
						If val_Key IsNot Nothing And val_Def IsNot Nothing Then
							If Not (result.ContainsKey(val_Key)) Then
								result.Add(val_Key, val_Def)
							End If
							val_Key = Nothing
							val_Def = Nothing
							key = False
						Else
							' Raised when a comma arrives before both a key and a value are set,
							' for example a key with no value.
							Throw New Exception("Dictionary deserialization error (localization): " & val_Key)
						End If
					Case Else
						If key Then
							val_Def = s
						Else
							val_Key = s
						End If
				End Select
			End If
		Next
		' The last pair has no trailing comma, so it is added here.
		If val_Key IsNot Nothing And val_Def IsNot Nothing Then
			If Not (result.ContainsKey(val_Key)) Then
				result.Add(val_Key, val_Def)
			End If
		End If

		Return result
	End Function

#End Region

End Class
