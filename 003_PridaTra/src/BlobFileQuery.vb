''' <summary>
''' Builds query parameters for blob files attached to an entity. Each value is also registered
''' through AddValue, so it is sent alongside the typed properties. Several blob types can be
''' requested by appending their integer codes to a pipe-separated string, which GetBlobTypes parses
''' back into a list.
''' </summary>
Public Class BlobFileQuery
    Inherits MyQueryParams
    Public Sub New()

    End Sub
    Public Sub New(p_EntityId As String, p_BlobType As BlobFile.BlobType, Optional DownloadFile As Boolean = False)
        ' A non-numeric id such as "12a" throws before any value is registered. AddValue then
        ' receives the original string, not the parsed Long.
        If Not Long.TryParse(p_EntityId, EntityId) Then
            Throw New Exception("EntityId is not in correct format")
        End If
        BlobType = p_BlobType
        DownloadOne = DownloadFile
        AddValue(NameOf(EntityId), p_EntityId)
        AddValue(NameOf(BlobType), BlobType)
        If DownloadOne Then
            AddValue(NameOf(DownloadOne), "true")
        Else
            AddValue(NameOf(DownloadOne), "false")
        End If
    End Sub

    Public Property EntityId As Long
    Public Property BlobType As Short
    Public Property DownloadOne As Boolean
    Public Property AddedTypesString As String
    ''' <summary>
    ''' A type code is appended only if it is absent, so adding types 3, then 5, then 3 yields
    ''' "3|5". The whole string is re-registered on every call.
    ''' </summary>
    Public Sub AddType(BlobType As BlobFile.BlobType)
        Dim types = GetBlobTypes(AddedTypesString).ToArray
        If Not types.Contains(BlobType) Then
            If IsNullString(AddedTypesString) Then AddedTypesString = ""
            If AddedTypesString = "" Then
                AddedTypesString = CInt(BlobType).ToString
            Else
                AddedTypesString = $"{AddedTypesString}|{CInt(BlobType).ToString}"
            End If
        End If
        AddValue(NameOf(AddedTypesString), AddedTypesString)
    End Sub
    Public Shared Function GetBlobTypes(AddedTypesString As String) As IEnumerable(Of BlobFile.BlobType)
        Dim outL As New List(Of BlobFile.BlobType)
        If IsNullString(AddedTypesString) Then Return outL
        Dim vals = AddedTypesString.Split("|"c)
        For Each s In vals
            ' Each piece must be an integer string. An empty piece, as from a trailing pipe, makes
            ' Convert.ToInt32 throw.
            outL.Add(CShort(Convert.ToInt32(s)))
        Next
        Return outL
    End Function
End Class
