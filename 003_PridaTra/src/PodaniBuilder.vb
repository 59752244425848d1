''' <summary>
''' Collects the data for one submission of a given type: a header item, optional row items, the ids
''' of submissions that already exist, and summary text. Shared factory functions create an instance
''' for one submission type and fill Header fields, and some also add a first item. The Add...Item
''' methods then append further rows through AddItem. Each item packs its values into ValueDef plus
''' up to three numeric slots, read back as one string by PodaniCreatorItem.Value. GetDetail,
''' GetSummary and GetHtml turn the summaries into display text, and ItemsCount prefers the rows to
''' correct when PolozkyKOprave is filled.
''' </summary>
Public Class PodaniCreator

	Private _Header As PodaniCreatorItem
	Private _CorrectionHeader As PodaniCreatorItem
	Private _AllItems As Boolean
	Private _DisableItemsCheck As Boolean
	Private _TypPodani As GlobalFunctions.TypPodaniEnum
	Private _ExistPodani As Integer()
	Private _EntityId As String
	Private _EntityName As String
	Private _Items As Collections.Generic.List(Of PodaniCreatorItem)
	''' <summary>
	''' Gives every instance an empty item list and fresh header items. Both constructors run it, so
	''' header values can only be set after construction, which is what the factories do.
	''' </summary>
	Private Sub Init()
		_Items = New Collections.Generic.List(Of PodaniCreatorItem)
		Header = New PodaniCreatorItem()
		CorrectionHeader = New PodaniCreatorItem()
	End Sub

	Public Sub New()
		Init()
	End Sub
	''' <summary>
	''' TypPodani is assigned before Init, which is safe because Init touches only the list and the
	''' two headers.
	''' </summary>
	Public Sub New(Typ As GlobalFunctions.TypPodaniEnum)
		TypPodani = Typ
		Init()
	End Sub

	Public Property Header() As PodaniCreatorItem
		Get
			Return _Header
		End Get
		Set(ByVal Value As PodaniCreatorItem)
			_Header = Value
		End Set
	End Property

	Public Property CorrectionHeader() As PodaniCreatorItem
		Get
			Return _CorrectionHeader
		End Get
		Set(ByVal Value As PodaniCreatorItem)
			_CorrectionHeader = Value
		End Set
	End Property

	Public Property AllItems() As Boolean
		Get
			Return _AllItems
		End Get
		Set(ByVal Value As Boolean)
			_AllItems = Value
		End Set
	End Property

	Public Property DisableItemsCheck() As Boolean
		Get
			Return _DisableItemsCheck
		End Get
		Set(ByVal Value As Boolean)
			_DisableItemsCheck = Value
		End Set
	End Property

	Public Property TypPodani() As GlobalFunctions.TypPodaniEnum
		Get
			Return _TypPodani
		End Get
		Set(ByVal Value As GlobalFunctions.TypPodaniEnum)
			_TypPodani = Value
		End Set
	End Property

	Public Property ExistPodani() As Integer()
		Get
			Return _ExistPodani
		End Get
		Set(ByVal Value As Integer())
			_ExistPodani = Value
		End Set
	End Property

	Public Property EntityId() As String
		Get
			Return _EntityId
		End Get
		Set(ByVal Value As String)
			_EntityId = Value
		End Set
	End Property

	Public Property EntityName() As String
		Get
			Return _EntityName
		End Get
		Set(ByVal Value As String)
			_EntityName = Value
		End Set
	End Property

	''' <summary>
	''' Matches a request by comparing its WorkerTaskId with the one a new NewPodaniQuery carries. A
	''' Nothing request never matches.
	''' </summary>
	Public Shared Function IsNewPodaniRequest(req As ApiWorkerRequest) As Boolean
		If req Is Nothing Then Return False
		If req.WorkerTaskId = New NewPodaniQuery().WorkerTaskId Then Return True
		Return False
	End Function


	Public Function GetSummary() As String
		Return "Podání " & TypPodani.ToString & ": " & GetDetail()
	End Function

	''' <summary>
	''' True only for a non-empty ExistPodani array. Assigning has no effect.
	''' </summary>
	Public Property HasPodanis() As Boolean
		Get
			If _ExistPodani Is Nothing Then Return False
			If _ExistPodani.Length = 0 Then Return False
			Return True
		End Get
		Set(ByVal Value As Boolean)

		End Set
	End Property

	Public Property DefaultBlobId As Integer?
	Public Property WaitForIt As Boolean = True

	''' <summary>
	''' True when ExistPodani holds exactly one id. For example, {5} gives True, while {5, 6} or
	''' Nothing gives False. Assigning has no effect.
	''' </summary>
	Public Property IsSingle() As Boolean
		Get
			If HasPodanis AndAlso _ExistPodani.Length = 1 Then Return True
			Return False
		End Get
		Set(ByVal Value As Boolean)

		End Set
	End Property

	''' <summary>
	''' Builds the text line by line: first the instance Summary, then the summaries of items that
	''' IsNullString does not treat as null, capped at ten. With twelve such items, ten lines are
	''' written, and the eleventh adds "..." and stops the loop. With exactly ten, no "..." is
	''' added. If nothing was written at all, only the type name is returned.
	''' </summary>
	Public Function GetDetail() As String
		Dim SB As New System.Text.StringBuilder
		If Not GlobalFunctions.IsNullString(_Summary) Then
			SB.AppendLine(_Summary)
		End If

		Dim ItemsWithSummary = Items.Where(Function(e) Not GlobalFunctions.IsNullString(e.Summary)).ToList
		If ItemsWithSummary.Any Then
			Dim c As Integer = 0
			For Each Item In ItemsWithSummary
				c += 1
				If c > 10 Then
					SB.AppendLine("...")
					Exit For
				End If
				SB.AppendLine(Item.Summary)
			Next
		End If
		Dim s As String = SB.ToString
		If GlobalFunctions.IsNullString(s) Then
			GetDetail = "Podaní typ: " & TypPodani.ToString
		Else
			GetDetail = s
		End If
	End Function

	Private _Summary As String
	Public Property Summary() As String
		Get
			Return _Summary
		End Get
		Set(ByVal Value As String)
			_Summary = Value
		End Set
	End Property


	''' <summary>
	''' Reuses GetDetail and swaps each Environment.NewLine for a br tag, so the lines written by
	''' AppendLine become HTML line breaks.
	''' </summary>
	Public Function GetHtml() As String
		Return GetDetail.Replace(Environment.NewLine, "<br>")
	End Function

	Public Property PodaniKOprave() As PodaniBlazor

	Public Property PolozkyKOprave() As PodaniPolozkaBlazor()

	Public Property Odeslat() As Boolean

	''' <summary>
	''' The getter returns a new array copied from the list, so editing that array does not change
	''' the stored items. The setter copies the given array into a new list, and Nothing sets the
	''' list to Nothing.
	''' </summary>
	Public Property Items() As PodaniCreatorItem()
		Get
			Return _Items?.ToArray
		End Get
		Set(ByVal Value As PodaniCreatorItem())
			_Items = If(Value Is Nothing, Nothing, Value.ToList)
		End Set
	End Property

	''' <summary>
	''' The one path the factories and the Add...Item methods use to append rows. A Nothing item
	''' raises ArgumentNullException before the list changes.
	''' </summary>
	Private Sub AddItem(item As PodaniCreatorItem)
		If item Is Nothing Then Throw New ArgumentNullException("item")
		_Items.Add(item)
	End Sub

	''' <summary>
	''' When PolozkyKOprave has at least one entry, its length is returned; otherwise the count of
	''' created items is used. Assigning has no effect.
	''' </summary>
	Public Property ItemsCount() As Integer
		Get
			'Podání může být buď vytvářeno nebo opravováno
			'kdýž opravované, pak v sobě obsahuje položky k opravě v PolozkyKOprave.... 
			If If(PolozkyKOprave?.Any(), False) Then
				ItemsCount = PolozkyKOprave.Length
			Else
				ItemsCount = _Items.Count
			End If
		End Get
		Set(ByVal Value As Integer)

		End Set
	End Property


	''' <summary>
	''' The NEMPRI header carries only EnumId; rows are added afterwards with AddNEMPRI_HZUPNItem.
	''' </summary>
	Shared Function CreateNempri(exPodani As Integer()) As PodaniCreator
		Dim O As New PodaniCreator(GlobalFunctions.TypPodaniEnum.NEMPRI)
		O.ExistPodani = exPodani
		O.Header.EnumId = 104
		Return O
	End Function

	''' <summary>
	''' ValueDef names map to the slots in order, so ZauctovaniMezd goes to ParValue and AdresaZP
	''' goes to TypValue.
	''' </summary>
	Shared Function CreatePPPZ(ZauctovaniMezd As Long, AdresaZP As Long, Summary As String) As PodaniCreator
		Dim O As New PodaniCreator(GlobalFunctions.TypPodaniEnum.PPPZ)
		O.Header.ValueDef = "ZauctovaniMezd;AdresaZP;"
		O.Header.ParValue = ZauctovaniMezd
		O.Header.TypValue = AdresaZP
		O.Summary = Summary
		Return O
	End Function

	''' <summary>
	''' Both ids arrive as text and are parsed with Convert.ToInt64, which throws FormatException
	''' for non-numeric text before the item is added. PPZId fills ParValue and Neshopenka fills
	''' TypValue, matching the order of names in ValueDef.
	''' </summary>
	Public Sub AddNEMPRI_HZUPNItem(p_Summary As String, Neshopenka As String, PPZId As String)
		Dim Item As New PodaniCreatorItem
		Item.ValueDef = "PPZId;Neschopenka;"
		Item.ParValue = Convert.ToInt64(PPZId)
		Item.TypValue = Convert.ToInt64(Neshopenka)
		Item.Summary = p_Summary
		AddItem(Item)
	End Sub


	''' <summary>
	''' Sets only the type and the existing ids; the header keeps its default values.
	''' </summary>
	Shared Function CreateHzupn(exPodani As Integer()) As PodaniCreator
		Dim O As New PodaniCreator(GlobalFunctions.TypPodaniEnum.HZUPN)
		O.ExistPodani = exPodani
		Return O
	End Function


	''' <summary>
	''' The year goes into ParValue under the single name "Rok;".
	''' </summary>
	Shared Function CreateELDP(Rok As Integer, exPodani As Integer()) As PodaniCreator
		Dim O As New PodaniCreator(GlobalFunctions.TypPodaniEnum.ELDP)
		O.ExistPodani = exPodani
		O.Header.ValueDef = "Rok;"
		O.Header.ParValue = Rok
		O.Header.EnumId = 39
		Return O
	End Function

	''' <summary>
	''' PPZId goes to ParValue and ELDPId to TypValue, each parsed from text with Convert.ToInt64.
	''' </summary>
	Public Sub AddELDPItem(p_Summary As String, ELDPId As String, PPZId As String)
		Dim Item As New PodaniCreatorItem
		Item.ValueDef = "PPZId;ELDPId;"
		Item.ParValue = Convert.ToInt64(PPZId)
		Item.TypValue = Convert.ToInt64(ELDPId)
		Item.Summary = p_Summary
		AddItem(Item)
	End Sub

	''' <summary>
	''' Builds the header and a single item in one call. The header takes Doklad in ParValue under
	''' the name ZauctovaniMezd. DisableItemsCheck is set to True here, as it also is in CreateONZ
	''' and CreateHOZ.
	''' </summary>
	Shared Function CreateOZUSPOJ(Doklad As Long, PPZ As Integer, p_Summary As String, EnumId As Integer, exPodani As Integer()) As PodaniCreator
		Dim O As New PodaniCreator(GlobalFunctions.TypPodaniEnum.OZUSPOJ)
		O.ExistPodani = exPodani
		O.Header.EnumId = EnumId
		O.DisableItemsCheck = True
		O.Header.ValueDef = "ZauctovaniMezd;"
		O.Header.ParValue = Doklad

		Dim Item As New PodaniCreatorItem
		Item.ValueDef = "PPZId;"
		' Convert.ToInt64 on an Integer only widens the value, so it cannot fail here.
		Item.ParValue = Convert.ToInt64(PPZ)
		Item.Summary = p_Summary
		O.AddItem(Item)

		Return O
	End Function
	''' <summary>
	''' EnumId is 18 unless the caller passes another value, including Nothing.
	''' </summary>
	Shared Function CreateONZ(Zamestanec As String, PPZ As String, p_Summary As String, Optional EnumId As Integer? = 18) As PodaniCreator

		Dim O As New PodaniCreator(GlobalFunctions.TypPodaniEnum.ONZ)
		O.Header.EnumId = EnumId
		O.DisableItemsCheck = True

		Dim Item As New PodaniCreatorItem
		Item.ValueDef = "PPZId;Zamenstanec;"
		Item.ParValue = Convert.ToInt64(PPZ)
		' Zamestanec and PPZ arrive as text and are parsed, so non-numeric text throws before
		' AddItem runs.
		Item.TypValue = Convert.ToInt64(Zamestanec)
		Item.Summary = p_Summary
		O.AddItem(Item)

		Return O
	End Function
	Shared Function CreateDPH(PriznaniDPH As String, DruhId As Int16, p_Summary As String, exPodani As Integer()) As PodaniCreator
		Dim O As New PodaniCreator(GlobalFunctions.TypPodaniEnum.DPH)
		O.ExistPodani = exPodani
		O.Header.ValueDef = "PriznaniDPH;DruhId;"
		' PriznaniDPH is parsed from text, while DruhId is widened from Int16 into TypValue.
		O.Header.ParValue = Convert.ToInt64(PriznaniDPH)
		O.Header.TypValue = Convert.ToInt64(DruhId)

		O.Summary = p_Summary
		Return O
	End Function
	Shared Function CreateDPSVD2(Rok As Integer, p_Summary As String) As PodaniCreator
		Dim O As New PodaniCreator(GlobalFunctions.TypPodaniEnum.DPSVD2)
		O.Header.ValueDef = "Rok;DruhId;"
		O.Header.ParValue = Convert.ToInt64(Rok)
		O.Summary = p_Summary
		Return O
	End Function
	Shared Function CreateDPZVD6(Rok As Integer, p_Summary As String) As PodaniCreator
		Dim O As New PodaniCreator(GlobalFunctions.TypPodaniEnum.DPZVD6)
		O.Header.ValueDef = "Rok;DruhId;"
		O.Header.ParValue = Convert.ToInt64(Rok)

		O.Summary = p_Summary
		Return O
	End Function
	''' <summary>
	''' Creates a DPPDP8 submission, with the UcetniObdobi text parsed into ParValue.
	''' </summary>
	Shared Function CreateDPP(UcetniObdobi As String, p_Summary As String) As PodaniCreator
		Dim O As New PodaniCreator(GlobalFunctions.TypPodaniEnum.DPPDP8)
		O.Header.ValueDef = "UcetniObdobi;"
		O.Header.ParValue = Convert.ToInt64(UcetniObdobi)
		O.Summary = p_Summary
		Return O
	End Function
	''' <summary>
	''' CreateKH and CreateSHV build identical headers and differ only in TypPodani.
	''' </summary>
	Shared Function CreateKH(KHMesicni As String, p_Summary As String) As PodaniCreator
		Dim O As New PodaniCreator(GlobalFunctions.TypPodaniEnum.KH1DPH)
		O.Header.ValueDef = "KHMesicni;"
		O.Header.ParValue = Convert.ToInt64(KHMesicni)
		O.Summary = p_Summary
		Return O
	End Function
	Shared Function CreateSHV(KHMesicni As String, p_Summary As String) As PodaniCreator
		Dim O As New PodaniCreator(GlobalFunctions.TypPodaniEnum.SHV)
		O.Header.ValueDef = "KHMesicni;"
		O.Header.ParValue = Convert.ToInt64(KHMesicni)
		O.Summary = p_Summary
		Return O
	End Function
	''' <summary>
	''' The header holds AdresaZP in ParValue and Druh as EnumId. Rows are added afterwards with
	''' AddHOZItem.
	''' </summary>
	Shared Function CreateHOZ(AdresaZP As Long, Druh As Integer, exPodani As Integer()) As PodaniCreator
		Dim O As New PodaniCreator(GlobalFunctions.TypPodaniEnum.HOZ)
		O.ExistPodani = exPodani
		O.Header.ValueDef = "AdresaZP;"
		O.Header.ParValue = AdresaZP
		O.Header.EnumId = Druh

		O.DisableItemsCheck = True


		Return O
	End Function
	''' <summary>
	''' Fills all three slots in ValueDef order: PPZId, the original row id through
	''' GlobalFunctions.ConvertToLong, and CisloPoj. DatumZmeny goes to Datum, which Value does not
	''' include.
	''' </summary>
	Public Sub AddHOZItem(p_Summary As String, PPZId As String, PuvodniPolozka As String, CisloPoj As String, DatumZmeny As Date)
		Dim Item As New PodaniCreatorItem
		Item.ValueDef = "PPZId;PodaniPolozkaIdKOprave;CisloPoj;"
		Item.ParValue = Convert.ToInt64(PPZId)
		Item.TypValue = GlobalFunctions.ConvertToLong(PuvodniPolozka)
		Item.DetailValue = Convert.ToInt64(CisloPoj)
		Item.Datum = DatumZmeny
		Item.Summary = p_Summary
		AddItem(Item)
	End Sub
	''' <summary>
	''' Unlike CreateVPDPP, this also stores the existing ids and a fixed EnumId of 45.
	''' </summary>
	Shared Function CreatePVPOJ(ZauctovaniMezd As Long, Summary As String, exPodani As Integer()) As PodaniCreator
		Dim O As New PodaniCreator(GlobalFunctions.TypPodaniEnum.PVPOJ)
		O.ExistPodani = exPodani
		O.Header.ValueDef = "ZauctovaniMezd;"
		O.Header.ParValue = ZauctovaniMezd
		O.Header.EnumId = 45
		O.Summary = Summary
		Return O
	End Function
	Shared Function CreateVPDPP(ZauctovaniMezd As Long, Summary As String) As PodaniCreator
		Dim O As New PodaniCreator(GlobalFunctions.TypPodaniEnum.VPDPP)
		O.Header.ValueDef = "ZauctovaniMezd;"
		O.Header.ParValue = ZauctovaniMezd

		O.Summary = Summary
		Return O
	End Function
	''' <summary>
	''' PPZId is parsed into ParValue, the only name in ValueDef.
	''' </summary>
	Public Sub AddVPDPPItem(p_Summary As String, PPZId As String)
		Dim Item As New PodaniCreatorItem
		Item.ValueDef = "PPZId;"
		Item.ParValue = Convert.ToInt64(PPZId)
		Item.Summary = p_Summary
		AddItem(Item)
	End Sub

End Class

''' <summary>
''' One header or row of a submission. ValueDef lists semicolon-separated names for ParValue,
''' TypValue and DetailValue in that order, as the factories fill them.
''' </summary>
Public Class PodaniCreatorItem
	Public Property EnumId() As Integer?
	Public Property ValueDef() As String
	Public Property ParValue() As Long?
	Public Property TypValue() As Long?
	Public Property DetailValue() As Long?
	Public Property Datum() As Date?
	Public Property Summary() As String
	Public Property Value() As String
		Get
			' Joins the four parts with "*", and a Nothing slot becomes empty text. For example,
			' ValueDef "PPZId;ELDPId;" with ParValue 12, TypValue 7 and no DetailValue gives
			' "PPZId;ELDPId;*12*7*". Assigning has no effect.
			Return String.Concat(ValueDef, "*", ParValue?.ToString, "*", TypValue?.ToString, "*", DetailValue?.ToString)
		End Get
		Set(ByVal Value As String)

		End Set
	End Property
End Class
