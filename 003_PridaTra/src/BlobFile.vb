' Describes a stored file: its content, its type and metadata, plus properties that work the rest
' out. Extension, size label, expiry date and the image, certificate and uniqueness flags are all
' computed from FileName, Size, Created and TypeOfBlob. Setters on computed properties throw away
' whatever is assigned. Setting FileContent also caches a Base64 copy. Old integer type codes map
' to BlobType through a shared dictionary built on first use. Task results are kept in one string
' of "status§message" entries joined by "|", which GetTaskResults parses and AddTaskResult
' rebuilds.
Imports System.ComponentModel.DataAnnotations
Imports System.Security.Cryptography.X509Certificates

Public Class BlobFile
    Inherits ApiDataBase
    Public Overrides Property Id As String
    Public Property BlobPath As String
    <Required>
    Public Property FileName As String
    Public Property FileNameExt As String
        Get
            ' Gives the lower-case extension without its dot, so "Scan.PDF" yields "pdf" and a
            ' name with no extension yields an empty string. The setter discards its value.
            Return If(Me.FileName Is Nothing, Nothing, IO.Path.GetExtension(Me.FileName).Replace(".", "").ToLower)
        End Get
        Set(value As String)
        End Set
    End Property
    ''' <summary>
    ''' A match needs an enum member name equal to the lower-cased extension. Every dot is removed
    ''' first, so ".PNG" is compared as "png". Anything unmatched, null or empty gives none.
    ''' </summary>
    Public Shared Function GetFileType(FileExt As String) As ParamsHelper.FileTypeEnum
        If IsNullString(FileExt) Then Return ParamsHelper.FileTypeEnum.none
        FileExt = FileExt.Replace(".", "")
        For Each item As ParamsHelper.FileTypeEnum In [Enum].GetValues(GetType(ParamsHelper.FileTypeEnum))
            If item.ToString = FileExt.ToLower Then Return item
        Next
        Return ParamsHelper.FileTypeEnum.none
    End Function
    ''' <summary>
    ''' Takes a "|"-separated list and maps each item through GetFileType. Unrecognised items appear
    ''' as ".none" in the result. The items are joined as ".a,.b". Null or empty input returns
    ''' Nothing, not an empty string.
    ''' </summary>
    Public Shared Function GetFileFilterString(FileExt As String) As String
        Dim LIstExt As New List(Of ParamsHelper.FileTypeEnum)
        If Not IsNullString(FileExt) Then
            For Each ext As String In FileExt.Split("|"c)
                LIstExt.Add(GetFileType(ext))
            Next
        End If
        Dim ret As String = Nothing
        For Each ext As ParamsHelper.FileTypeEnum In LIstExt
            If ret Is Nothing Then
                ret = "." & ext.ToString
            Else
                ret = ret & ",." & ext.ToString
            End If
        Next
        Return ret
    End Function
    Private _FileContent As Byte()
    <Required>
    Public Property FileContent As Byte()
        Set(value As Byte())
            _FileContent = value
            If value IsNot Nothing Then
                _FileContentString = Convert.ToBase64String(value)
            Else
                _FileContentString = Nothing
            End If
        End Set
        Get
            Return _FileContent
        End Get
    End Property
    Private _FileContentString As String
    Public Function GetContentString() As String
        Return _FileContentString
    End Function


    Public Property Size As Integer?
    Public Property CanSend As Boolean = True
    Public Property SizeName As String
        Get
            ' Divides by 1000 and rounds to two places before formatting, so a Size of 1536
            ' becomes 1.54 KB. A missing Size shows "? KB".
            Return If(Me.Size Is Nothing, "? KB", ConvertStringFromDecimal(Math.Round(Convert.ToDecimal(Me.Size / 1000), 2), ".", 2) & " KB")
        End Get
        Set(value As String)
        End Set
    End Property
    <Required>
    Public Property TypeOfBlob As BlobType = BlobType.none
    Public Property TypeOfBlobName As String
    Public Property TypeOfBlobId As String
        Get
            ' The numeric enum value as text, so logoCompany gives "3". The setter ignores text
            ' that does not parse as an integer. CShort throws for numbers outside the Int16
            ' range. Numbers not defined in BlobType are stored as they are.
            Return Convert.ToInt32(Me.TypeOfBlob).ToString
        End Get
        Set(value As String)
            Dim id As Integer
            If Integer.TryParse(value, id) Then
                Me.TypeOfBlob = CType(CShort(id), BlobType)
            End If
        End Set
    End Property
    <Required>
    Public Property EntityId As Long?
    Public Property Created As DateTimeOffset?
    Public Property UserId As Int16?
    Public Property UserName As String
    Public Property FileDescription As String


    Public Property CertificatePassword As String
    Private m_cert As X509Certificate2
    ''' <summary>
    ''' Nothing is ignored, so this method can replace a stored certificate but never clear it.
    ''' </summary>
    Public Sub SetCertificate(cert As X509Certificate2)
        If cert IsNot Nothing Then
            m_cert = cert
        End If
    End Sub
    Public Function GetCertificate() As X509Certificate2
        Return m_cert
    End Function
    Public Property ParamString As String
    Public Overrides Property Summary As String
        Get
            Return Me.FileName
        End Get
        Set(value As String)
        End Set
    End Property
    Public Property RequestAdded As String
    Public Overrides Property RowVersion As String
    Public Property StoredTo As DateTimeOffset?
        Get
            ' Only report and userExport have a retention period. For a report created on the 1st,
            ' this gives the 31st. Every other type gives Nothing.
            If Me.Created.HasValue And Me.DaysToDelete.HasValue Then
                Return Me.Created.Value.AddDays(Me.DaysToDelete.Value)
            End If
            Return Nothing
        End Get
        Set(value As DateTimeOffset?)
        End Set
    End Property
    Public Property DaysToDelete As Integer?
        Get
            Return GetDaysToDelete(Me.TypeOfBlob)
        End Get
        Set(value As Integer?)
        End Set
    End Property
    Public Property IsUnique As Boolean
        Get
            Return FileIsUnique(Me.TypeOfBlob)
        End Get
        Set(value As Boolean)
        End Set
    End Property
    Public Property IsFileNameUnique As Boolean
        Get
            Return FileNameIsUnique(Me.TypeOfBlob)
        End Get
        Set(value As Boolean)
        End Set
    End Property
    Public Property IsImage As Boolean
        Get
            ' The extension decides when there is one. The blob type is used only when the file
            ' name is missing or has no extension. So a picProdukt file named "a.gif" is not an
            ' image.
            If IsNullString(Me.FileNameExt) Then
                Return FileIsImage(Me.TypeOfBlob)
            Else
                Dim listExtImage As List(Of String) = New List(Of String)({"jpeg", "jpg", "png", "bmp"})
                If listExtImage.Contains(Me.FileNameExt) Then
                    Return True
                Else
                    Return False
                End If
            End If
        End Get
        Set(value As Boolean)
        End Set
    End Property
    Public Property IsCertificate As Boolean
        Get
            ' Same precedence as IsImage: a known extension wins, and the blob type is consulted
            ' only when there is no extension.
            If IsNullString(Me.FileNameExt) Then
                Return FileIsCertificate(Me.TypeOfBlob)
            Else
                Dim listExtCert As List(Of String) = New List(Of String)({"p12", "pfx", "pkcs12"})
                If listExtCert.Contains(Me.FileNameExt) Then
                    Return True
                Else
                    Return False
                End If
            End If
        End Get
        Set(value As Boolean)
        End Set
    End Property
    Public Property LogEntityName As String
        Get
            ' Maps the blob type to an entity name. Types not listed here give Nothing.
            If Me.TypeOfBlob = BlobFile.BlobType.picProdukt Then
                Return "Produkt"
            ElseIf Me.TypeOfBlob = BlobType.documentAttachment Then
                Return "DokladES"
            ElseIf Me.TypeOfBlob = BlobType.vyplatniListek Then
                Return "MKMzdoveUdaje"
            ElseIf Me.TypeOfBlob = BlobType.logoCarrier Then
                Return "Adresa"
            ElseIf Me.TypeOfBlob = BlobType.stampCompany Or Me.TypeOfBlob = BlobType.firmaSoubor Or Me.TypeOfBlob = BlobType.logoCompany Then
                Return "Firma"
            ElseIf Me.TypeOfBlob = BlobType.zamestanecSoubor Then
                Return "Zamestnanec"
            ElseIf Me.TypeOfBlob = BlobType.uzivatelCertifikat Then
                Return "Uzivatel"
            ElseIf Me.TypeOfBlob = BlobType.uzavekaSlozky Then
                Return "Slozka"
            ElseIf Me.TypeOfBlob = BlobType.kontrolniHlaseni Or Me.TypeOfBlob = BlobType.kontrolniHlaseniPolozkove Or Me.TypeOfBlob = BlobType.souhrnneHlaseni Then
                Return "KHMesicni"
            ElseIf Me.TypeOfBlob = BlobType.zaverkaPodani Or Me.TypeOfBlob = BlobType.uzaverkaSoubor Then
                Return "Zaverka"
            End If
            Return Nothing
        End Get
        Set(value As String)

        End Set
    End Property
    Public Property ExportedRowCount As Integer
    ''' <summary>
    ''' Stored as Int16. Members above 1000 also serve as legacy codes: the member value minus 1000
    ''' becomes an old code in DicOldNew. staraPriloha (1000) is excluded.
    ''' </summary>
    Public Enum BlobType As Int16
        none = 0
        userExport = 1
        logoCarrier = 2
        logoCompany = 3
        stampCompany = 4
        report = 5
        importData = 6
        picProdukt = 7
        picTrolley = 8
        cashdeskImport = 9
        documentAttachment = 11
        documentPrint = 19
        requestBlob = 12
        flightReceipts = 13
        flightDeliveryNote = 14
        footPrepReport = 15
        guidline = 16 'technicky priplatek k letistnimu datu
        translationErrors = 17
        print = 18
        vyplatniListek = 20
        emailsend = 21
        BasicFile = 22
        Podani = 23
        EPPDF = 24
        SubmissionSubmitFormData = 25
        'From eTrzba
        staraPriloha = 1000
        firmaSoubor = 1001
        uzaverkaSoubor = 1002
        zamestanecSoubor = 1003
        uzivatelCertifikat = 1004
        adresaSoubor = 1005
        mzdySoubor = 1007
        certEET = 1020
        uzavekaSlozky = 1021
        podaniCert = 1022
        archivSoubor = 1030
        uzivatelPodpis = 1042
        saldo = 1045
        predvaha = 1046
        soupisDokladuDPH = 1110
        priznaniDPH = 1111
        kontrolniHlaseni = 1120
        kontrolniHlaseniPolozkove = 1121
        souhrnneHlaseni = 1122
        zaverkaPodani = 1123
        podaniPriloha = 1124
        prikazPriloha = 1125
    End Enum
    ''' <summary>
    ''' Built once, on first access. The explicit entries are added first. Then each member above
    ''' 1000 is added under its value minus 1000, unless that key is already taken, so the explicit
    ''' entries win. For example, firmaSoubor 1001 maps to 1 and priznaniDPH 1111 maps to 111.
    ''' </summary>
    Private Shared ReadOnly Property DicOldNew As Dictionary(Of Integer, BlobType)
        Get
            If _DicOldNew Is Nothing Then
                _DicOldNew = New Dictionary(Of Integer, BlobType) From {{40, BlobType.logoCompany}, {41, BlobType.stampCompany}, {101, BlobType.userExport}, {0, BlobType.report}, {100, BlobType.documentAttachment}, {43, BlobType.picProdukt}, {6, BlobType.soupisDokladuDPH}}
                For Each item As BlobType In [Enum].GetValues(GetType(BlobType))
                    Dim t As Integer = item
                    If t > 1000 Then
                        If Not _DicOldNew.ContainsKey(t - 1000) Then
                            _DicOldNew.Add(t - 1000, item)
                        End If
                    End If
                Next
            End If
            Return _DicOldNew
        End Get
    End Property
    Private Shared Property _DicOldNew As Dictionary(Of Integer, BlobType)
    ''' <summary>
    ''' Old codes with no entry fall back to staraPriloha. So 40 gives logoCompany, 1 gives
    ''' firmaSoubor, and 999 gives staraPriloha.
    ''' </summary>
    Public Shared Function GetNewType(oldType As Integer) As BlobType
        If DicOldNew.ContainsKey(oldType) Then
            Return DicOldNew(oldType)
        End If
        Return BlobType.staraPriloha
    End Function
    ''' <summary>
    ''' A type can have several old codes. soupisDokladuDPH returns both 6 and 110, while none
    ''' returns an empty list.
    ''' </summary>
    Public Shared Function GetOldTypes(newType As BlobType) As List(Of Integer)
        If DicOldNew.ContainsValue(newType) Then
            Return DicOldNew.Where(Function(f) f.Value = newType).Select(Function(s) s.Key).ToList
        End If
        Return New List(Of Integer)
    End Function
    ''' <summary>
    ''' Only the picture, stamp, logo and signature types count as images.
    ''' </summary>
    Public Shared Function FileIsImage(TypeOfBlob As BlobType) As Boolean
        If TypeOfBlob = BlobFile.BlobType.picTrolley Or TypeOfBlob = BlobFile.BlobType.picProdukt Or TypeOfBlob = BlobFile.BlobType.stampCompany Or TypeOfBlob = BlobType.uzivatelPodpis Or TypeOfBlob = BlobType.logoCarrier Or TypeOfBlob = BlobType.logoCarrier Or TypeOfBlob = BlobType.logoCompany Then
            Return True
        End If
        Return False
    End Function
    Public Shared Function FileIsCertificate(TypeOfBlob As BlobType) As Boolean
        If TypeOfBlob = BlobFile.BlobType.certEET Or TypeOfBlob = BlobType.podaniCert Or TypeOfBlob = BlobType.uzivatelCertifikat Then Return True
        Return False
    End Function
    ''' <summary>
    ''' Returns False for the listed multi-instance types. Every other type, including none, counts
    ''' as unique.
    ''' </summary>
    Public Shared Function FileIsUnique(TypeOfBlob As BlobType) As Boolean
        If TypeOfBlob = BlobType.report Or TypeOfBlob = BlobType.userExport Or TypeOfBlob = BlobType.picProdukt Or TypeOfBlob = BlobType.adresaSoubor Or TypeOfBlob = BlobFile.BlobType.picTrolley Or TypeOfBlob = BlobType.staraPriloha Or TypeOfBlob = BlobType.archivSoubor Or TypeOfBlob = BlobType.zamestanecSoubor Or TypeOfBlob = BlobType.documentAttachment Or TypeOfBlob = BlobType.mzdySoubor Or TypeOfBlob = BlobType.saldo Or TypeOfBlob = BlobType.predvaha Or TypeOfBlob = BlobType.kontrolniHlaseniPolozkove Or TypeOfBlob = BlobType.soupisDokladuDPH Or TypeOfBlob = BlobType.uzaverkaSoubor Or TypeOfBlob = BlobType.firmaSoubor Or TypeOfBlob = BlobType.prikazPriloha Then Return False
        Return True
    End Function
    Public Shared Function FileNameIsUnique(TypeOfBlob As BlobType) As Boolean
        ' Only mzdySoubor requires a unique file name.
        If TypeOfBlob = BlobFile.BlobType.mzdySoubor Then Return True
        Return False
    End Function
    ''' <summary>
    ''' report is kept 30 days and userExport 7. Nothing means no computed expiry, which also leaves
    ''' StoredTo as Nothing.
    ''' </summary>
    Public Shared Function GetDaysToDelete(TypeOfBlob As BlobType) As Integer?
        Dim days As Integer? = Nothing
        If TypeOfBlob = BlobType.report Then days = 30
        If TypeOfBlob = BlobType.userExport Then days = 7
        Return days
    End Function
    Public Property TaskResultString As String
    ''' <summary>
    ''' Each "|"-separated entry is split at "§" into status and message. An entry with no "§"
    ''' throws IndexOutOfRangeException, and a status that is not a number throws FormatException.
    ''' Each call gives every result a fresh Guid Id, so Ids are not stable between calls.
    ''' </summary>
    Public Function GetTaskResults() As IEnumerable(Of ApiData)
        Dim res As New List(Of ApiData)
        If Me.TaskResultString IsNot Nothing Then
            Dim data As String() = Me.TaskResultString.Split("|"c)
            For Each item As String In data
                Dim t() As String = item.Split("§"c)
                res.Add(New ApiData With {.Id = Guid.NewGuid.ToString, .Res = Convert.ToInt32(t(0)), .Inf = t(1), .Summary = t(1), .IsNew = False, .RowVersion = "no"})
            Next
        End If
        Return res
    End Function
    Public Sub AddTaskResult(Status As Integer, Message As String)
        If IsNullString(Message) Then Exit Sub
        ' Removing both delimiter characters keeps one message from splitting into extra entries
        ' or fields. For example, adding (1, "a|b") to "0§ok" gives "0§ok|1§ab".
        Message = Message.Replace("|", "").Replace("§", "")
        ' Rebuilds the whole string from the parsed entries, then appends the new one. A null or
        ' empty message leaves the string unchanged.
        Dim allData As IEnumerable(Of ApiData) = Me.GetTaskResults
        Dim txt As String = ""
        For Each item As ApiData In allData
            If txt <> "" Then txt = txt & "|"
            txt = txt & item.Res & "§" & item.Inf
        Next
        If txt <> "" Then txt = txt & "|"
        txt = txt & Status & "§" & Message
        Me.TaskResultString = txt
    End Sub
    Public Property EmailString As String
    Public Property TaskObjectString As String
End Class
