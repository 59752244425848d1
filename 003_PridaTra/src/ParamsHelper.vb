' Holds a set of named query parameters, each kept both as a string in ParamsDic and as the
' original object in Parameters, and turns the whole set into a URL query string and back, along
' with paging, query-kind, file-type and language settings. Values come in through AddValue, or
' through ChangeValue, AddDefaultValue and AddParam, which wrap it; AddValue raises OnParamsAdded
' only when the stored string really changes. ChangeValue then calls Load, which copies the value
' to bound helpers and raises OnParamsChange so listeners can reload. CreateParamString writes the
' reserved keys "0" to "11" and ReadQueryParams reads the same keys, so any change to one must be
' matched in the other.
Imports System.Text
Public Class ParamsHelper
    ''' <summary>
    ''' The numeric value of a member is what CreateParamString writes under key "7" and what
    ''' ReadQueryParams casts back, so existing numbers must not be renumbered.
    ''' </summary>
    Public Enum FileTypeEnum As Integer
        none = 0
        pdf = 1
        xlsx = 2
        txt = 3
        gpc = 4
        sta = 5
        xml = 6
        kpc = 7
        html = 8
        xls = 9
        isdoc = 10
        ace = 11
        json = 12
    End Enum
    Public Const PrintOrExport As String = "PrintOrExport"
    Public Const SendEmail As String = "SendEmail"
    Public Const CanSend As String = "CanSend"
    Public Const SampleImportFiles As String = "SampleImportFiles"
    Public Const NotInFolder As String = "NotInFolder"


    Public Property Id As String
    Public Property QueryNamespace As String
    Public Property FilterStringLenth As Integer
    Public Property ComboDetailDefaultOn As Boolean
    Public Property ActionName As String
    Public Property QueryName As String
    Public Property IsQueryParams As Boolean
    Public Property IsDefaultQuery As Boolean
    Public Property IsSQLParams As Boolean

    Public Property SaveDefault As Boolean
    Public Property HasFilter As Boolean
    Public Property IsBinded As Boolean

    Public Property FileType As FileTypeEnum
    ''' <summary>
    ''' Key "8" carries this value as its integer.
    ''' </summary>
    Public Property Language As Localizator.LanguageEnum = Localizator.LanguageEnum.none
    Public Property Path As String
    Public Property BindedParamName As String
    Public Property ComboSelectedString As String

    Public Property StopLoading As Boolean
    Public Property IsCompleted As Boolean

    Private m_HideFilter As Boolean
    Public Property HideFilter As Boolean
        Get
            Return m_HideFilter
        End Get
        Set(value As Boolean)
            ' The event is raised only on a real change, so setting the same value twice notifies
            ' once.
            If m_HideFilter <> value Then
                m_HideFilter = value
                RaiseEvent OnHideFilerChanged(Me, EventArgs.Empty)
            End If
        End Set
    End Property
    ''' <summary>
    ''' True when paging is on. CreateComboEnumParams sets Take to 0 so that enum lists come
    ''' unpaged.
    ''' </summary>
    Public Function ToPage() As Boolean
        If Take > 0 Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Index of the first item after the current page window. With Page 3 and Take 30, ItemsCount
    ''' is 90 and this returns 91.
    ''' </summary>
    Public Function TakePage() As Integer
        Return ItemsCount + 1
    End Function
    ''' <summary>
    ''' Central reload step. First every bound helper registered for ParamName receives the new
    ''' value through its own ChangeValue, which can cascade along chains of bindings. Then, unless
    ''' StopLoading is set, the change is announced. StopLoading stops only the event; the values
    ''' are still copied to bound helpers.
    ''' </summary>
    Public Sub Load(ParamName As String, Optional pageChanged As Boolean = False)
        Dim BindItems As List(Of ParamsBindItem) = Binded.Where(Function(e) e.ParamName = ParamName).ToList
        If BindItems.Any Then
            For Each bi As ParamsBindItem In BindItems
                ' Parameters(ParamName) is read directly here, so a bound name must already be in
                ' Parameters, or the indexer throws KeyNotFoundException.
                bi.Params.ChangeValue(bi.ParamName, Parameters(ParamName))
            Next
        End If
        If Not StopLoading Then

            Dim val As Object = Nothing
            If Not ParamName Is Nothing Then
                val = Parameters(ParamName)
            End If
            IsCompleted = True
            ' Any filter change sends the view back to page 1. Only a call from the Page setter
            ' passes pageChanged True, which keeps the page the user chose.
            If Not pageChanged Then
                m_Page = 1
            End If
            RaiseEvent OnParamsChange(Me, New ParamsChangedEventArgs(ParamName, pageChanged, val))
        End If
    End Sub
    Private m_Binded As List(Of ParamsBindItem)
    Public ReadOnly Property Binded As IEnumerable(Of ParamsBindItem)
        Get
            Return m_Binded
        End Get
    End Property
    ''' <summary>
    ''' Links ParamName on this helper to the same name on another helper, so that Load copies
    ''' changes across. Duplicates are detected by name together with the target's Id, and Init
    ''' gives each instance a new GUID.
    ''' </summary>
    Public Sub AddBind(ParamName As String, Params As ParamsHelper)
        Dim bi As New ParamsBindItem(ParamName, Params)
        If Not Binded.Where(Function(e) e.ParamName = ParamName And e.Params.Id = Params.Id).Any Then
            Params.IsBinded = True
            ' Makes sure the target already has the key. AddValue with Nothing stores "" in
            ' ParamsDic and Nothing in Parameters, and raises OnParamsAdded on the target.
            If Not Params.ParamsDic.ContainsKey(ParamName) Then
                Params.AddValue(ParamName, Nothing)
            End If
            m_Binded.Add(bi)
        End If
    End Sub

    ''' <summary>
    ''' Reload with no particular parameter: bindings match nothing, and the page goes back to 1.
    ''' </summary>
    Public Sub LoadData()
        Load(Nothing, pageChanged:=False)
    End Sub

    Public Property DataLoaded As Boolean
    Public Property Take As Integer
    Private m_Page As Integer
    Public Property Page As Integer
        Get
            Return m_Page
        End Get
        Set(value As Integer)
            ' A new page triggers Load with pageChanged True, so listeners reload without the page
            ' being reset. Writing the backing field, as ResetPage does, changes the page without
            ' any event.
            If value <> m_Page Then
                m_Page = value
                Load(Nothing, True)
            End If
        End Set
    End Property
    Public Sub ResetPage()
        m_Page = 1
    End Sub
    Public Property ComboSummary As String
    Public Property ComboId As String
    ''' <summary>
    ''' Number of items up to the end of the current page. Page 2 with Take 30 gives 60.
    ''' </summary>
    Public ReadOnly Property ItemsCount As Integer
        Get
            Return Page * Take
        End Get
    End Property

    Public Event OnParamsChange As EventHandler(Of ParamsChangedEventArgs)
    Public Event OnParamsAdded As EventHandler
    Public Event OnHideFilerChanged As EventHandler

    Protected Sub New()
        Init()
    End Sub
    ''' <summary>
    ''' Only for MyQueryParams instances: every public property declared beyond ParamsHelper's own
    ''' is copied into the dictionaries by reflection, so the typed properties of a derived query
    ''' become URL parameters. Of ParamsHelper's own properties, only Id is copied. Names already
    ''' present are left alone, so values set earlier through AddValue take priority over the
    ''' property values.
    ''' </summary>
    Protected Sub FillDic()
        If TypeOf Me Is MyQueryParams Then
            Dim QueryParamsFields = GetType(ParamsHelper).GetProperties.Select(Function(e) e.Name).ToList
            Dim AllProp As System.Reflection.PropertyInfo() = Me.GetType.GetProperties
            For Each prop In AllProp
                If Not QueryParamsFields.Contains(prop.Name) Then
                    If Not Parameters.ContainsKey(prop.Name) Then
                        AddValue(prop.Name, prop.GetValue(Me))
                    End If
                Else
                    If prop.Name = "Id" Then
                        If Not Parameters.ContainsKey(prop.Name) Then
                            AddValue(prop.Name, prop.GetValue(Me))
                        End If
                    End If
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' Runs from the protected constructor, so every instance starts with page 1, empty
    ''' dictionaries, no bindings and its own GUID Id.
    ''' </summary>
    Private Sub Init()
        m_Page = 1
        StopLoading = False
        m_Binded = New List(Of ParamsBindItem)
        Id = Guid.NewGuid.ToString
        m_AllowedValues = New List(Of String)
        ParamsDic = New Dictionary(Of String, String)
        Parameters = New Dictionary(Of String, Object)

    End Sub
    ''' <summary>
    ''' A single-record query. QueryName is "One", the record key goes in the "Id" parameter, and
    ''' the helper is marked completed because it needs no further input.
    ''' </summary>
    Public Shared Function CreateOne(Id As String) As ParamsHelper
        Dim Params As ParamsHelper = CreateQueryParams("One")
        Params.AddValue("Id", Id)
        Params.IsCompleted = True
        Return Params
    End Function
    Public Shared Function CreateOneParamString(value As Object) As String
        If value Is Nothing Then
            Throw New Exception("Value is missing")
        End If
        ' The Id is read by reflection from any object. If the object has no public Id property,
        ' GetProperty returns Nothing and the next call throws NullReferenceException.
        Dim val = Convert.ToString(value.GetType.GetProperty("Id").GetValue(value))
        Dim Par As ParamsHelper = ParamsHelper.CreateOne(val)
        Return Par.CreateParamString
    End Function
    ''' <summary>
    ''' When a query object is passed in, that same instance is changed and returned. T is created
    ''' through Activator only to read its filter length and combo-detail default, so T needs a
    ''' public parameterless constructor.
    ''' </summary>
    Public Shared Function CreateComboParams(Of T As ApiDataBase)(Optional query As MyQueryParams = Nothing) As ParamsHelper
        Dim params As ParamsHelper
        If query Is Nothing Then
            params = CreateQueryParams("All")
        Else
            params = query
        End If

        params.Path = GetType(T).Name
        ' Combo lists load 30 items per page.
        params.Take = 30
        Dim db As ApiDataBase = CType(Activator.CreateInstance(GetType(T)), ApiDataBase)
        params.FilterStringLenth = db.FilterStringLength
        params.ComboDetailDefaultOn = db.ComboDetailDefaultOn
        Return params
    End Function
    Public Shared Function CreateComboParams(Of T As ApiDataBase)(queryName As String) As ParamsHelper

        Dim params = CreateQueryParams(queryName)
        params.Path = GetType(T).Name
        params.Take = 30
        Dim db As ApiDataBase = CType(Activator.CreateInstance(GetType(T)), ApiDataBase)
        params.FilterStringLenth = db.FilterStringLength
        Return params
    End Function
    ''' <summary>
    ''' Enum lists are served from the "ApiData" path under the "Enums" namespace, with the enum's
    ''' text as the action name.
    ''' </summary>
    Public Shared Function CreateComboEnumParams(SQLEnumType As [Enum]) As ParamsHelper
        Dim params = CreateQueryParams("All")
        params.Path = "ApiData"
        params.QueryNamespace = "Enums"
        params.ActionName = SQLEnumType.ToString
        params.Take = 0
        Return params
    End Function
    ''' <summary>
    ''' No copy is made: a non-null query is returned as it is.
    ''' </summary>
    Public Shared Function CreateQueryParams(Optional query As MyQueryParams = Nothing) As ParamsHelper
        Dim params As ParamsHelper
        If query Is Nothing Then
            params = New ParamsHelper() With {.QueryName = "All"}
        Else
            params = query
        End If

        Return params
    End Function
    Public Shared Function CreateQueryParams(queryName As String) As ParamsHelper
        Return New ParamsHelper() With {.QueryName = queryName}
    End Function
    ''' <summary>
    ''' The target is given references to pa's dictionaries rather than copies, so later changes
    ''' through either object show up in both.
    ''' </summary>
    Public Shared Function CreateQueryFromParams(query As MyQueryParams, pa As ParamsHelper) As MyQueryParams
        If query Is Nothing Then
            Throw New ArgumentNullException("query")
        End If
        If pa Is Nothing Then
            Throw New ArgumentNullException("pa")
        End If
        query.Parameters = pa.Parameters
        query.ParamsDic = pa.ParamsDic
        query.FilterView = pa.FilterView
        Return query

    End Function
    ''' <summary>
    ''' SyncEntity handles the other members. The two dictionaries are then assigned by reference,
    ''' so the clone and the source share one set of parameter values.
    ''' </summary>
    Public Shared Function CreateClon(pa As ParamsHelper) As ParamsHelper
        If pa Is Nothing Then
            Throw New ArgumentNullException("pa")
        End If

        Dim ty As Type = pa.GetType
        Dim clon As ParamsHelper = Nothing
        Try
            ' Activator needs a parameterless constructor, public or not. If creation fails, the
            ' method returns Nothing.
            clon = CType(Activator.CreateInstance(ty, True), ParamsHelper)
        Catch
        End Try
        If Not clon Is Nothing Then
            Call SyncEntity(Of ParamsHelper)(pa, clon)
            clon.Parameters = pa.Parameters
            clon.ParamsDic = pa.ParamsDic
        End If

        Return clon
    End Function
    ''' <summary>
    ''' Parses the text made by CreateParamString. Entries are separated by "_" and key and value by
    ''' "!"; neither character occurs in Base64, so both split cleanly. Keys "0" to "8" are read
    ''' unconditionally, so text missing any of them throws KeyNotFoundException. Undecodable Base64
    ''' throws FormatException.
    ''' </summary>
    Public Shared Function ReadQueryParams([params] As String) As ParamsHelper
        If String.IsNullOrEmpty([params]) Or String.IsNullOrWhiteSpace([params]) Then
            Throw New Exception("Parameter string is missing")
        End If

        [params] = [params].Replace("?param=", "")
        ' Undoes the writer's swap. "+" is written as "-" because a "+" in a URL query is read as
        ' a space.
        [params] = [params].Replace("-", "+")
        Dim p As ParamsHelper = New ParamsHelper()


        Dim pars = [params].Split("_"c)
        For Each pa In pars

            Dim keyval = pa.Split("!"c)
            Dim key = Encoding.UTF8.GetString(Convert.FromBase64String(keyval(0)))
            Dim val = Encoding.UTF8.GetString(Convert.FromBase64String(keyval(1)))

            ' If a key appears twice, the first value wins. An empty value is stored as Nothing,
            ' so GetString returns Nothing for it either way.
            If Not p.ParamsDic.ContainsKey(key) Then
                If String.IsNullOrEmpty(val) Then
                    p.ParamsDic.Add(key, Nothing)
                Else
                    p.ParamsDic.Add(key, val)
                End If
            End If

        Next

        p.QueryName = p.ParamsDic("0")
        p.Take = Convert.ToInt32(p.ParamsDic("1"))
        ' This goes through the Page setter, so a page other than 1 calls Load. On a new instance
        ' nothing is subscribed yet, so no listener is notified.
        p.Page = Convert.ToInt32(p.ParamsDic("2"))
        p.ComboSummary = p.ParamsDic("3")
        p.QueryNamespace = p.ParamsDic("4")
        p.ActionName = p.ParamsDic("5")
        ' Query-kind code: 3 SQL, 2 default query, 1 query parameters, anything else none. Code
        ' "4" gives the same flags as "1". Key "9" (SaveDefault) is read only with code 2, which
        ' is the only case where the writer emits it.
        Select Case p.ParamsDic("6")
            Case "4"
                p.IsQueryParams = True
                p.IsDefaultQuery = False
                p.IsSQLParams = False
            Case "3" 'SQL
                p.IsQueryParams = True
                p.IsDefaultQuery = False
                p.IsSQLParams = True
            Case "2" 'IsDefaultQuery
                p.IsQueryParams = True
                p.IsDefaultQuery = True
                p.SaveDefault = Convert.ToBoolean(p.ParamsDic("9"))
                p.IsSQLParams = False
            Case "1" 'IsQueryParams
                p.IsQueryParams = True
                p.IsDefaultQuery = False
                p.IsSQLParams = False
            Case Else
                p.IsQueryParams = False
                p.IsDefaultQuery = False
                p.IsSQLParams = False
        End Select
        p.FileType = CType(Convert.ToInt32(p.ParamsDic("7")), FileTypeEnum)
        p.Language = CType(Convert.ToInt32(p.ParamsDic("8")), Localizator.LanguageEnum)
        If p.ParamsDic.ContainsKey("10") Then
            p.ComboId = p.ParamsDic("10")
            ' The writer puts "0" or "1" here. "0" means no combo id, and any other text is kept
            ' as the string itself.
            If p.ComboId = "0" Then
                p.ComboId = Nothing
            End If
        End If
        If p.ParamsDic.ContainsKey("11") Then
            p.FilterView = p.ParamsDic("11")
        End If
        ' Removes the reserved keys so that ParamsDic holds only user parameters. Parameters is
        ' not filled here, so values come back only through the string getters.
        For i As Integer = 0 To 11
            p.ParamsDic.Remove(i.ToString)
        Next
        Return p
    End Function
    Protected Property ParamsDic As Dictionary(Of String, String)
    Private Property WaitingForParamsDic As Dictionary(Of String, Integer)
    ''' <summary>
    ''' Registers a parameter that must arrive before the set is complete, with a timeout in
    ''' milliseconds. Registering again replaces the timeout. A null name is ignored.
    ''' </summary>
    Public Sub AddWaiting(ParamName As String, Optional Timeout As Integer = 10000)
        If Not IsNullString(ParamName) Then
            If WaitingForParamsDic Is Nothing Then
                WaitingForParamsDic = New Dictionary(Of String, Integer)
            End If
            If WaitingForParamsDic.ContainsKey(ParamName) Then
                WaitingForParamsDic(ParamName) = Timeout
            Else
                WaitingForParamsDic.Add(ParamName, Timeout)
            End If
        End If
    End Sub
    ''' <summary>
    ''' After one second, the name is dropped from the waiting list. OnParamsAdded is raised only if
    ''' something was pending before and nothing is pending afterwards, which means this was the
    ''' last awaited parameter. Because this is an Async Sub, callers cannot await it.
    ''' </summary>
    Public Async Sub StopWaiting(ParamName As String)
        Await Task.Delay(1000)
        If Not IsNullString(ParamName) Then
            ' Read before the removal below, so the before and after values can be compared.
            Dim RemainingTimeout As Integer = WaitingTimeout
            If Not WaitingForParamsDic Is Nothing Then
                If WaitingForParamsDic.ContainsKey(ParamName) Then
                    WaitingForParamsDic.Remove(ParamName)
                End If
            End If
            If RemainingTimeout > 0 Then
                If WaitingTimeout = 0 Then
                    RaiseEvent OnParamsAdded(Me, EventArgs.Empty)
                End If

            End If
        End If
    End Sub
    ''' <summary>
    ''' 0 when nothing is registered or every registered name is already in ParamsDic. Otherwise it
    ''' is the largest timeout of all registered entries, counting ones already satisfied. With
    ''' {A:5000 present, B:2000 missing} it returns 5000.
    ''' </summary>
    Public ReadOnly Property WaitingTimeout As Integer
        Get
            If WaitingForParamsDic Is Nothing Then
                Return 0
            Else
                Dim Waiting As Boolean = False
                For Each wait In WaitingForParamsDic
                    If Not HasParameter(wait.Key) Then
                        Waiting = True
                    End If
                Next
                If Not Waiting Then
                    Return 0
                Else
                    Return WaitingForParamsDic.OrderByDescending(Function(e) e.Value).First.Value
                End If

            End If
        End Get
    End Property
    Private m_AllowedValues As List(Of String)
    Public ReadOnly Property AllowedValues As IEnumerable(Of String)
        Get
            Return m_AllowedValues
        End Get
    End Property
    Public Sub SetAllowed(allowed As List(Of String))
        If allowed Is Nothing Then
            Throw New ArgumentNullException("allowed")
        End If
        ' Keeps the caller's list itself, so later changes to that list show through
        ' AllowedValues.
        m_AllowedValues = allowed
    End Sub
    ''' <summary>
    ''' Looks only at ParamsDic, so a name counts as present even when its stored value is "".
    ''' </summary>
    Public Function HasParameter(name As String) As Boolean
        If name Is Nothing Then
            Return False
        Else
            Return ParamsDic.ContainsKey(name)
        End If

    End Function

    ''' <summary>
    ''' FillDic runs first so that a derived query's properties are included. The reserved keys are
    ''' then added to a copy of ParamsDic. Dictionary.Add throws on a duplicate key, so a user
    ''' parameter named "0" to "11" (or "9" in a default query) makes this throw.
    ''' </summary>
    Public Function CreateParamString() As String
        Call FillDic()
        Dim dic As New Dictionary(Of String, String)(ParamsDic)
        dic.Add("0", Me.QueryName)
        dic.Add("1", CStr(Me.Take))
        dic.Add("2", CStr(Me.Page))
        ' A ComboSummary stored as a parameter moves into the property and out of ParamsDic. The
        ' copy taken above still holds it, so it is also sent as an ordinary entry.
        If ParamsDic.ContainsKey("ComboSummary") Then
            ComboSummary = ParamsDic("ComboSummary")
            ParamsDic.Remove("ComboSummary")
        End If
        If Me.ComboSummary Is Nothing Then
            dic.Add("3", "")
        Else
            dic.Add("3", Me.ComboSummary)
        End If
        If Me.QueryNamespace Is Nothing Then
            dic.Add("4", "")
        Else
            dic.Add("4", Me.QueryNamespace)
        End If
        If Me.ActionName Is Nothing Then
            dic.Add("5", "")
        Else
            dic.Add("5", Me.ActionName)
        End If
        ' Flags are checked in order of precedence: SQL, then default query, then query
        ' parameters. So IsSQLParams with IsDefaultQuery gives "3" and no "9".
        If IsSQLParams Then
            dic.Add("6", "3")
        ElseIf IsDefaultQuery Then
            If SaveDefault Then
                dic.Add("9", True.ToString)
            Else
                dic.Add("9", False.ToString)
            End If
            dic.Add("6", "2")
        ElseIf IsQueryParams Then
            dic.Add("6", "1")
        Else
            dic.Add("6", "0")
        End If
        dic.Add("7", CType(FileType, Integer).ToString)
        dic.Add("8", CType(Language, Integer).ToString)
        ' Only the presence of ComboId is sent, as "1", and not its value.
        If Me.ComboId Is Nothing Then
            dic.Add("10", "0")
        Else
            dic.Add("10", "1")
        End If
        If Not IsNullString(FilterView) Then
            dic.Add("11", FilterView)
        End If
        Dim sb = New StringBuilder()
        For Each v In dic
            If sb.Length > 0 Then
                sb.Append("_")
            End If
            If Not v.Key Is Nothing Then
                Dim val As String = ""
                If Not v.Value Is Nothing Then
                    val = v.Value
                End If
                ' Key and value are each UTF-8 and then Base64, so any text survives the "_" and
                ' "!" separators. A null value goes out as "", which the reader turns back into
                ' Nothing.
                Dim key As String = Convert.ToBase64String(Encoding.UTF8.GetBytes(v.Key))
                Dim v64 As String = Convert.ToBase64String(Encoding.UTF8.GetBytes(val))
                Call sb.Append(key & "!" & v64)
            End If

        Next
        Dim par = sb.ToString
        par = "?param=" & par.Replace("+", "-")

        Return par
    End Function
    ''' <summary>
    ''' Load runs only when the stored string changed, so setting the same value again does not
    ''' reload or notify bound helpers.
    ''' </summary>
    Public Sub ChangeValue(ByVal name As String, ByVal value As Object)
        If AddValue(name, value) Then
            Call Load(name)
        End If
    End Sub
    Public Async Function ChangeValueAsync(name As String, value As Object) As Task
        If AddValue(name, value) Then
            Call Load(name)
            ' The wait happens only if someone listens to OnParamsChange. It polls every 10 ms
            ' until DataLoaded is True. This class never sets DataLoaded, so the listener has to;
            ' if it is already True from an earlier load, this returns at once.
            If Not OnParamsChangeEvent Is Nothing Then
                While Not DataLoaded
                    Await Task.Delay(10)
                End While
            End If
        End If
    End Function
    Public Property FilterView As String
    Private Property Views As Dictionary(Of String, String)
    ''' <summary>
    ''' Records a readable text for one filter and rebuilds FilterView from all of them in
    ''' dictionary order. With a "Year" view of "2020" and a "Type" view of "A", it gives "Year:
    ''' 2020, Type: A". An empty name or view leaves Views unchanged, but FilterView is still
    ''' rebuilt.
    ''' </summary>
    Public Sub AddParamView(ByVal name As String, ByVal view As String)

        If Not IsNullString(name) And Not IsNullString(view) Then
            If Views Is Nothing Then
                Views = New Dictionary(Of String, String)
            End If
            If Views.ContainsKey(name) Then
                Views(name) = view
            Else
                Views.Add(name, view)
            End If
        End If
        FilterView = Nothing
        If Not Views Is Nothing Then
            If Views.Any Then
                For Each v In Views
                    If FilterView Is Nothing Then
                        FilterView = v.Key & ": " & v.Value
                    Else
                        FilterView = FilterView & ", " & v.Key & ": " & v.Value
                    End If
                Next

            End If
        End If
    End Sub
    ''' <summary>
    ''' Raises OnParamsChange directly instead of going through Load. It skips bound helpers, the
    ''' page reset, the StopLoading check and IsCompleted.
    ''' </summary>
    Public Sub AddDefaultValue(ByVal name As String, ByVal value As Object)
        If AddValue(name, value) Then
            RaiseEvent OnParamsChange(Me, New ParamsChangedEventArgs(name, False, Parameters(name)))
        End If
    End Sub
    Public Property Parameters As Dictionary(Of String, Object)
    ''' <summary>
    ''' Returns True only when the stored string changed. Only then are Parameters updated and
    ''' OnParamsAdded raised. Type is matched by text in the lower-cased full type name; boxed
    ''' nullables arrive as their underlying type. A name that is empty or only whitespace throws.
    ''' </summary>
    Public Function AddValue(ByVal name As String, ByVal value As Object) As Boolean
        If String.IsNullOrEmpty(name) Or String.IsNullOrWhiteSpace(name) Then
            Throw New Exception("Parameter name is missing")
        End If

        Dim returnValue As Boolean
        If value Is Nothing Then
            returnValue = AddString(name, "")
        Else
            Dim type As String = value.GetType.FullName.ToLower

            Select Case True
                Case type.Contains("int64") Or type.Contains("int32") Or type.Contains("int16")
                    returnValue = AddString(name, value.ToString)
                ' This must come before the "datetime" case, because "datetimeoffset" also
                ' contains "datetime".
                Case type.Contains("datetimeoffset")
                    returnValue = AddDatetimeOffset(name, CType(value, DateTimeOffset?))
                Case type.Contains("datetime")
                    ' ParamsDic gets the ticks, but Parameters gets a DateTimeOffset built with
                    ' the machine's current offset. Milliseconds are dropped, so 10:15:30.750 is
                    ' stored in Parameters as 10:15:30.
                    returnValue = AddDatetime(name, CType(value, DateTime?))
                    Dim a As DateTime = CType(value, DateTime)
                    value = New DateTimeOffset(a.Year, a.Month, a.Day, a.Hour, a.Minute, a.Second, DateTimeOffset.Now.Offset)
                Case type.Contains("decimal")
                    returnValue = AddDecimal(name, CType(value, Decimal?))
                Case Else
                    returnValue = AddString(name, CStr(value))

            End Select
        End If

        If returnValue Then
            If Parameters.ContainsKey(name) Then
                Parameters.Remove(name)
            End If
            Parameters.Add(name, value)
            RaiseEvent OnParamsAdded(Me, EventArgs.Empty)
        End If

        Return returnValue
    End Function
    ''' <summary>
    ''' Declares a parameter with no value. Parameters gets Nothing and ParamsDic gets "". No event
    ''' is raised, and a name already in Parameters is left as it is.
    ''' </summary>
    Public Sub AddParam(name As String)
        If String.IsNullOrEmpty(name) Then
            Throw New Exception("Parameter name is missing")
        End If
        If Not Parameters.ContainsKey(name) Then
            Parameters.Add(name, Nothing)
            Call AddString(name, "")
        End If

    End Sub
    ''' <summary>
    ''' Shared store for all typed adders. Nothing is stored as "". The result says whether the text
    ''' differs from what was stored: storing "5" over "5" returns False and leaves the entry alone.
    ''' </summary>
    Private Function AddString(ByVal name As String, ByVal value As String) As Boolean
        If String.IsNullOrEmpty(name) Or String.IsNullOrWhiteSpace(name) Then
            Throw New Exception("Parameter name is missing")
        End If
        If value Is Nothing Then
            value = ""
        End If
        Dim IsChanged As Boolean

        If ParamsDic.ContainsKey(name) Then
            If ParamsDic(name) = value Then
                IsChanged = False
            Else
                ParamsDic.Remove(name)
                ParamsDic.Add(name, value)
                IsChanged = True
            End If
        Else
            ParamsDic.Add(name, value)
            IsChanged = True
        End If

        Return IsChanged
    End Function
    Private Function AddLong(ByVal name As String, ByVal value As Long?) As Boolean
        Return AddString(name, value.ToString)
    End Function
    Private Function AddDecimal(ByVal name As String, ByVal value As Decimal?) As Boolean
        Dim sValue = ConvertStringFromDecimal(value, ".", 6)
        Return AddString(name, sValue)
    End Function
    ''' <summary>
    ''' Stored as "ticks;hours". A value of 10:30 at +05:30 becomes the ticks of 10:00 with ";5".
    ''' GetDatetimeOffset rebuilds 10:00+05:00, which is the same instant, although the half-hour
    ''' part of the offset is lost.
    ''' </summary>
    Private Function AddDatetimeOffset(ByVal name As String, ByVal value As DateTimeOffset?) As Boolean
        Dim sValue As String = Nothing
        If value.HasValue Then
            ' The ticks are taken at the whole-hour offset, so the instant is kept.
            Dim ticks As Long = value.Value.ToOffset(New TimeSpan(value.Value.Offset.Hours, 0, 0)).DateTime.Ticks
            Dim offset As String = value.Value.Offset.Hours.ToString
            sValue = ticks.ToString & ";" & offset
        End If
        Return AddString(name, sValue)
    End Function
    Private Function AddDatetime(ByVal name As String, ByVal value As DateTime?) As Boolean
        Dim sValue As String = Nothing
        If value.HasValue Then
            Dim ticks As Long = value.Value.Ticks
            sValue = ticks.ToString
        End If
        Return AddString(name, sValue)

    End Function

    ''' <summary>
    ''' A missing key and an empty stored value both return Nothing, so every typed getter below
    ''' treats them the same.
    ''' </summary>
    Public Function GetString(ByVal name As String) As String
        If String.IsNullOrEmpty(name) Or String.IsNullOrWhiteSpace(name) Then
            Throw New Exception("Parameter name is missing")
        End If

        If Not ParamsDic.ContainsKey(name) Then
            Return Nothing
        End If

        Dim val = ParamsDic(name)
        If val = String.Empty Then

            Return Nothing
        End If
        Return val

    End Function
    Public Function GetDatetimeOffset(ByVal name As String) As DateTimeOffset?
        Dim val = GetString(name)
        If Not String.IsNullOrEmpty(val) Then
            Dim splitted = val.Split(";"c)
            Return New DateTimeOffset(Convert.ToInt64(splitted(0)), New TimeSpan(Convert.ToInt32(splitted(1)), 0, 0))
        End If
        Return Nothing
    End Function
    Public Function GetDatetime(ByVal name As String) As DateTime?
        Dim val = GetString(name)
        If Not String.IsNullOrEmpty(val) Then
            ' Only the part before ";" is used, so a value stored by AddDatetimeOffset also reads,
            ' as its wall-clock time at the whole-hour offset. The result has DateTimeKind
            ' Unspecified.
            Dim splitted = val.Split(";"c)
            Return New DateTime(Convert.ToInt64(splitted(0)))
        End If
        Return Nothing
    End Function
    ''' <summary>
    ''' Convert throws FormatException for text that is not a number, and OverflowException when the
    ''' number is out of range. The same applies to GetInt and GetShort.
    ''' </summary>
    Public Function GetLong(ByVal name As String) As Long?
        Dim val = GetString(name)
        If Not String.IsNullOrEmpty(val) Then
            Return Convert.ToInt64(val)
        End If
        Return Nothing
    End Function
    Public Function GetInt(ByVal name As String) As Integer?
        Dim val = GetString(name)
        If Not String.IsNullOrEmpty(val) Then
            Return Convert.ToInt32(val)
        End If
        Return Nothing
    End Function
    Public Function GetShort(ByVal name As String) As Short?
        Dim val = GetString(name)
        If Not String.IsNullOrEmpty(val) Then
            Return Convert.ToInt16(val)
        End If
        Return Nothing
    End Function
    Public Function GetDecimal(ByVal name As String) As Decimal?
        Dim val = GetString(name)

        If Not String.IsNullOrEmpty(val) Then
            Return ConvertStringToDecimal(val)
        End If
        Return Nothing
    End Function
    ''' <summary>
    ''' Case is ignored, which matches the "True" and "False" written by Boolean.ToString. Any other
    ''' text returns Nothing instead of throwing.
    ''' </summary>
    Public Function GetBoolean(ByVal name As String) As Boolean?
        Dim val = GetString(name)

        If Not String.IsNullOrEmpty(val) Then
            If val.ToLower = "true" Then
                Return True
            ElseIf val.ToLower = "false" Then
                Return False
            Else
                Return Nothing
            End If

        End If
        Return Nothing

    End Function
End Class
