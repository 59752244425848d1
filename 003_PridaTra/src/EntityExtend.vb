''' <summary>
''' Base for API entities that carry per-field warnings and a list of fields to validate, both
''' stored as flat strings. AddWarrning parses WarningString through GetWarrnings, appends the
''' message, then writes back the whole dictionary; AddValidationField does the same for a |-joined
''' list. Derived types must supply BlazorEntityName.
''' </summary>
Public MustInherit Class EntityChange
    Inherits ApiDataBase

    Public Overrides Property Id As String

    ''' <summary>
    ''' The separators are stripped from the message so it cannot break the encoding. A Nothing
    ''' field name files the message under "all".
    ''' </summary>
    Public Sub AddWarrning(FieldName As String, Message As String)
        If Not IsNullString(Message) Then
            Message = Message.Replace("|", "").Replace("§", "").Replace("*", "")

            If FieldName Is Nothing Then
                FieldName = "all"
            End If
            Dim l As Dictionary(Of String, String()) = GetWarrnings()
            If Not l.ContainsKey(FieldName) Then
                l.Add(FieldName, New List(Of String)().ToArray())
            End If

            Dim ll As List(Of String) = l(FieldName).ToList()
            ll.Add(Message)

            l(FieldName) = ll.ToArray()

            ' Rebuilt from the full dictionary, so messages stay grouped by field. For example,
            ' Name with a and b, plus all with c, serialises as Name§a*b|all§c.
            WarningString = ""
            For Each k As KeyValuePair(Of String, String()) In l
                Dim s As String = ""
                For Each sIn As String In k.Value
                    If s = "" Then
                        s = sIn
                    Else
                        s = (s + ("*" + sIn))
                    End If
                Next
                If WarningString = "" Then
                    WarningString = (k.Key + ("§" + s))
                Else
                    WarningString = (WarningString + ("|" + (k.Key + ("§" + s))))
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Removing | keeps the name from splitting the stored list, and a name already present is not
    ''' added again.
    ''' </summary>
    Public Sub AddValidationField(fieldName As String)
        If Not IsNullString(fieldName) Then
            fieldName = fieldName.Replace("|", "")

            Dim ll As List(Of String) = GetValidationFields().ToList()
            If Not ll.Contains(fieldName) Then
                ll.Add(fieldName)
            End If

            ValidationFieldsString = ""
            For Each k As String In ll
                If ValidationFieldsString = "" Then
                    ValidationFieldsString = k
                Else
                    ValidationFieldsString = (ValidationFieldsString + ("|" + k))
                End If
            Next
        End If
    End Sub

    Public Function GetWarrnings() As Dictionary(Of String, String())
        Return GetWarrnings(WarningString)
    End Function

    Public Function HasWarrnings() As Boolean
        Return GetWarrnings(WarningString).Any()
    End Function

    ''' <summary>
    ''' Nothing or an empty string yields an empty dictionary. Each |-segment is split on §: the
    ''' part before it is the field, and the part after it, split on *, gives the messages.
    ''' </summary>
    Public Shared Function GetWarrnings(WarningString As String) As Dictionary(Of String, String())
        Dim l As New Dictionary(Of String, String())
        If Not String.IsNullOrEmpty(WarningString) Then
            For Each fW As String In WarningString.Split("|"c)
                Dim fS As String() = fW.Split("§"c)
                l.Add(fS(0), fS(1).Split("*"c))
            Next
        End If
        Return l
    End Function

    Public Function GetValidationFields() As IEnumerable(Of String)
        Dim l As New List(Of String)
        If ValidationFieldsString IsNot Nothing Then
            For Each fW As String In ValidationFieldsString.Split("|"c)
                l.Add(fW)
            Next
        End If
        Return l
    End Function

    Public Property ValidationFieldsString As String

    Public Property WarningString As String

    Public Overrides Property Summary As String

    Public Overrides Property RowVersion As String

    Public MustOverride Property BlazorEntityName As String
End Class

Public Class EntityLog
    Inherits ApiDataBase

    Public Overrides Property Id As String

    Public Property UserId As String

    Public Property UserName As String

    Public Property EntityName As String

    Public Property LogDate As DateTimeOffset?

    Public Property StndEvent As Short?
    Public Property StndEventName As String

    Public Property LogMessage As String

    Public Property ChangedColumns As String

    ''' <summary>
    ''' Summary always returns Id, and the empty setter discards anything assigned to it.
    ''' </summary>
    Public Overrides Property Summary As String
        Get
            Return Id
        End Get
        Set(value As String)
        End Set
    End Property

    Public Overrides Property RowVersion As String
End Class
