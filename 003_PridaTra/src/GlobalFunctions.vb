' Shared, stateless helpers for the rest of the program: null-tolerant conversions between strings
' and decimals, integers and dates in Czech-style formats, string trimming and splitting, fuzzy
' word matching, random token generation, and reflection-based copying and comparison of entity
' properties, plus enums used across the program. The class declares its own IsNothing,
' IsNullString, Left and Right, and inside the class these calls bind to them rather than to the
' Visual Basic built-ins. ConvertStringToDecimal wraps TryConvertStringToDecimal.
' RelativeDLDistance builds on RemoveDiacritics and DamerauLevenshteinDistance. CompareEntity
' relies on IsEqual. No method keeps data between calls.
Imports System.Reflection
Imports System.Text
Imports System.Globalization
Imports System.Text.RegularExpressions
Imports System.Security.Cryptography

Public Class GlobalFunctions

#Region "Public Supporting Functions"
    ''' <summary>
    ''' Holds one pattern word and its edit distance to the aligned value word while
    ''' RelativeDLDistance averages the per-word ratios.
    ''' </summary>
    Private Class DLDStruct
        Public Property Word As String
        Public Property Distance As Integer
    End Class

    ''' <summary>
    ''' Values start at 1, so a variable left at its default of 0 matches no member.
    ''' </summary>
    Public Enum SendByEnum
        Zakladni = 1
        SMTP_server = 2
        Office_365 = 3
    End Enum

    Public Enum BlazorEnum As Integer
        Language = -1
        ApiAnalyse = -2
        FileType = -3
        UIColor = -4
        Pdf_Action = -5
        FolderMenu = -6
        EmailMode = -7
        CertSetting = -8
        ApiAnalysePerms = -9
        ApiAnalyseLocs = -10
        ZmenitStavPodani = -11
        AnoNe = -12
        ImportAction = -13
        ActionEvent = -14
        AllTextNoChoose = -15
    End Enum

    ''' <summary>
    ''' Query names; the name is sent as the query.
    ''' </summary>
    Public Enum BlazorData
        All
    End Enum

    ''' <summary>
    ''' None is -1, so a PdfAction variable left at its default of 0 means Download, not None.
    ''' </summary>
    Public Enum PdfAction
        None = -1
        Download = 0
        Preview = 1
        Print = 2
    End Enum

    Public Enum AkcePodaniEnum
        Dotaz
        Vytvorit
        Odeslat
        ZmenitStav
    End Enum

    ''' <summary>
    ''' The numbers are explicit and not in declaration order, so stored or sent values depend on
    ''' the number and not on the position; the default 0 is Neznamy.
    ''' </summary>
    Public Enum TypPodaniEnum
        Neznamy = 0
        PVPOJ = 4
        ELDP = 3
        DPH = 1
        ONZ = 2
        EVD = 6
        SHV = 7
        NEMPRI = 9
        KVDPH = 10
        HOZ = 12
        PPPZ = 13
        KH1DPH = 14
        DPPDP8 = 15
        HZUPN = 16
        OZUSPOJ = 18
        DPZVD6 = 19
        DPSVD2 = 20
        VPDPP = 21
    End Enum

    ''' <summary>
    ''' None is 0, so an uninitialised ImportAction reads as None.
    ''' </summary>
    Public Enum ImportAction As Integer
        None = 0
        Insert = 1
        InsertOrUpdate = 2
        InsertAll = 3
        InsertOnlyCorrect = 4
    End Enum
#End Region

#Region "Public Extensions"

    ''' <summary>
    ''' Returns the numeric value of the enum member as text rather than its name, e.g.
    ''' PdfAction.Print gives "2" and BlazorEnum.Language gives "-1".
    ''' </summary>
    Public Shared Function GetEnumString(enm As [Enum]) As String
        Return Convert.ToInt32(enm).ToString()
    End Function

    ''' <summary>
    ''' Result lies in 0 to max - 1, with max excluded.
    ''' </summary>
    Public Shared Function GetRandom(Optional max As Integer = 100) As Integer
        Dim R As New Random
        Return R.Next(max)
    End Function

    ''' <summary>
    ''' Also catches an empty Nullable passed in, because boxing a Nullable without a value yields
    ''' Nothing; the date, decimal and int helpers below rely on this.
    ''' </summary>
    Public Shared Function IsNothing(value As Object) As Boolean
        If value Is Nothing Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Delegates to this class's Left, which clamps length to the string length instead of
    ''' throwing.
    ''' </summary>
    Public Shared Function StringLeft(value As String, length As Integer) As String
        If value Is Nothing Then
            Return Nothing
        End If

        Return Left(value, length)
    End Function

    ''' <summary>
    ''' Values are compared by their text form, so objects of different types can be equal, e.g.
    ''' Integer 1 and String "1" give True. A Decimal is written with six decimals first, so 1.5D
    ''' and 1.50D match but Decimal 1 ("1.000000") and Integer 1 ("1") do not.
    ''' </summary>
    Public Shared Function IsEqual(value1 As Object, value2 As Object) As Boolean
        If IsNothing(value1) And IsNothing(value2) Then
            Return True
        End If
        If IsNothing(value1) And IsNothing(value2) = False Then
            Return False
        End If
        If IsNothing(value1) = False And IsNothing(value2) Then
            Return False
        End If

        Dim str1 As String, str2 As String
        str1 = value1.ToString()
        ' The six-decimal format uses the current culture and rounds, so decimals differing only
        ' after the sixth place compare as equal.
        If TypeOf value1 Is Decimal Then
            str1 = String.Format("{0:0.000000}", value1)
        End If
        str2 = value2.ToString()
        If TypeOf value2 Is Decimal Then
            str2 = String.Format("{0:0.000000}", value2)
        End If
        If str1 = str2 Then
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' Returns a two-letter Czech weekday abbreviation, or Nothing for an empty date.
    ''' </summary>
    Public Shared Function GetDayOfWeekCZ(DayDate As Date?) As String
        If IsNothing(DayDate) Then
            Return Nothing
        End If
        Select Case DayDate.Value.DayOfWeek
            Case DayOfWeek.Monday
                Return "PO"
            Case DayOfWeek.Tuesday
                Return "ÚT"
            Case DayOfWeek.Wednesday
                Return "ST"
            Case DayOfWeek.Thursday
                Return "ČT"
            Case DayOfWeek.Friday
                Return "PA"
            Case DayOfWeek.Saturday
                Return "SO"
            Case DayOfWeek.Sunday
                Return "NE"
        End Select
        Return Nothing
    End Function

    ''' <summary>
    ''' Computes 10 to the power -decimalPlaces by repeated division in Double, e.g. 2 gives 0.01
    ''' and 0 gives 1.
    ''' </summary>
    Private Shared Function MinValueByDecimalPlaces(decimalPlaces As Integer) As Decimal
        Dim minValue As Double = 1.0
        Dim temp As Double = 1.0
        For i = 1 To decimalPlaces
            temp = temp / 10.0
        Next
        minValue = minValue * temp
        Return minValue
    End Function

    ''' <summary>
    ''' Both values are rounded to Decimals places (Math.Round on Decimal rounds half to even) and
    ''' count as similar when they differ by at most one unit of the last place. With Decimals = 2,
    ''' 1.004 and 1.014 round to 1.00 and 1.01, a difference of 0.01, so the result is True; 1.00
    ''' and 1.02 give False.
    ''' </summary>
    Public Shared Function IsSimilar(value1 As Decimal?, value2 As Decimal?, Optional Decimals As Integer = 2) As Boolean
        If IsNothing(value1) And IsNothing(value2) Then
            Return True
        End If
        If IsNothing(value1) And IsNothing(value2) = False Then
            Return False
        End If
        If IsNothing(value1) = False And IsNothing(value2) Then
            Return False
        End If
        Dim v1 = Math.Round(value1.Value, Decimals)
        Dim v2 = Math.Round(value2.Value, Decimals)
        Dim X = Math.Abs(v1 - v2)
        Dim min = MinValueByDecimalPlaces(Decimals)
        ' Uses strictly greater, so a difference of exactly one unit in the last place still
        ' counts as similar.
        If X > min Then
            Return False
        End If
        Return True
    End Function

#End Region

#Region "Public Functions"
    ''' <summary>
    ''' Parses a chain of Base64 segments, each ended by SplitBy, and decodes each one as UTF-8. Any
    ''' text after the last separator is ignored. An empty segment becomes Nothing, and an invalid
    ''' segment throws FormatException. The default "?" is outside the Base64 alphabet, so it cannot
    ''' appear inside a segment.
    ''' </summary>
    Public Shared Function GetParamList(value As String, Optional SplitBy As String = "?") As IEnumerable(Of String)
        Dim lst As New List(Of String)
        If IsNothing(value) Then
            Return lst
        End If

        Dim indx = value.IndexOf(SplitBy)
        While indx > -1
            Dim val As String = System.Text.Encoding.UTF8.GetString(System.Convert.FromBase64String(value.Substring(0, indx)))
            If val = "" Then
                lst.Add(Nothing)
            Else
                lst.Add(val)
            End If
            ' Drops the decoded segment and its separator so the next IndexOf finds the following
            ' one.
            value = value.Substring(indx + 1, value.Length - indx - 1)
            indx = value.IndexOf(SplitBy)
        End While
        Return lst
    End Function

    ''' <summary>
    ''' Chunks Values into lists of splitBy items in original order, with a shorter last chunk; five
    ''' items with splitBy 2 give [[1,2],[3,4],[5]]. An empty input gives an empty result.
    ''' </summary>
    Public Shared Function SplitList(Values As IEnumerable(Of Object), splitBy As Integer) As List(Of List(Of Object))
        If IsNothing(Values) Then
            Throw New ArgumentNullException("Values")
        End If
        If splitBy <= 0 Then
            Throw New Exception("Min splitBy value is 1")
        End If

        Dim result As New List(Of List(Of Object))
        Dim tempList As New List(Of Object)
        Dim counter As Integer = 1

        For Each Item In Values
            ' The counter runs 1..splitBy and wraps, so a chunk is closed and a new one started
            ' each time it returns to 1.
            If counter = 1 Then
                If tempList.Any() Then result.Add(tempList)
                tempList = New List(Of Object)
            End If
            tempList.Add(Item)
            counter += 1
            If counter > splitBy Then
                counter = 1
            End If
        Next

        If tempList.Any() Then
            result.Add(tempList)
        End If
        Return result
    End Function

    ''' <summary>
    ''' Decomposes characters (FormD) and drops the combining marks, so "č" becomes "c" and "Ž"
    ''' becomes "Z". A null argument throws.
    ''' </summary>
    Public Shared Function RemoveDiacritics(s As String) As String
        'const
        Const NON_SPACING_MARK As UnicodeCategory = UnicodeCategory.NonSpacingMark

        Dim input As String

        input = s.Normalize(NormalizationForm.FormD)
        Dim str As New StringBuilder()
        For i As Integer = 0 To input.Length - 1
            If CharUnicodeInfo.GetUnicodeCategory(input(i)) <> NON_SPACING_MARK Then
                str.Append(input(i))
            End If
        Next
        Return str.ToString()
    End Function

    ''' <summary>
    ''' Lists the messages of the exception and all inner exceptions, outermost first, then a blank
    ''' line and the stack trace of the outermost exception only.
    ''' </summary>
    Public Shared Function PrintError(ex As Exception) As String
        Dim str As New StringBuilder()
        ' Captured before the loop because ex is reassigned to the inner exceptions.
        Dim stackTrace As String = ex.StackTrace
        While ex IsNot Nothing
            str.AppendLine(ex.Message)
            ex = ex.InnerException
        End While
        str.AppendLine(" ")
        str.AppendLine(stackTrace)
        Return str.ToString()
    End Function

    ''' <summary>
    ''' Same parsing as TryConvertStringToDecimal, but throws ArgumentException on failure; blank
    ''' input returns Nothing.
    ''' </summary>
    Public Shared Function ConvertStringToDecimal(dec As String) As Decimal?
        Dim d0 As Decimal? = 0D
        If TryConvertStringToDecimal(dec, d0) Then
            Return d0
        End If
        Throw New ArgumentException("Decimal conversion error: " & dec)
    End Function

    ''' <summary>
    ''' Accepts either comma or dot as the decimal mark and spaces or dots as thousands separators,
    ''' e.g. "1 234,56" gives 1234.56 and "1.234.567,89" gives 1234567.89. Null or blank input sets
    ''' Nothing and still returns True. A leading minus negates the result.
    ''' </summary>
    Public Shared Function TryConvertStringToDecimal(dec As String, ByRef decValue As Decimal?) As Boolean
        If IsNullString(dec) Then
            decValue = Nothing
            Return True
        End If

        If dec = "-" Then
            Return False
        End If

        Dim isNegative As Integer = 1I
        If Left(dec, 1) = "-" Then
            isNegative = -1I
        End If

        ' Rejects digits joined by a minus inside the text, such as "12-3", instead of silently
        ' dropping the minus.
        Dim str As String = "\d+-\d+"
        Dim regEx As New Regex(str)
        If regEx.IsMatch(dec) Then
            decValue = Nothing
            Return False
        End If

        ' After the sign is recorded, every minus is removed; commas become dots and spaces
        ' disappear, leaving only dots as separators.
        dec = dec.Replace("-", "")
        dec = dec.Replace(",", ".")
        dec = dec.Replace(" ", "")
        Dim dec_1 As List(Of String) = dec.Split(".").ToList
        ' With more than one dot, only the last dot is kept as the decimal point: parts [1, 234,
        ' 567, 89] rebuild as "1234567.89".
        If dec_1.Count > 2 Then
            Dim s As String = ""
            For i = 0 To dec_1.Count - 1
                Dim val As String = dec_1(i)
                If i = dec_1.Count - 1 Then
                    s = s & "." & val
                Else
                    s = s & val
                End If
            Next
            dec = s
        End If

        Dim d0 As Decimal = Nothing
        ' Parsing uses the invariant culture so the dot is always the decimal mark, whatever the
        ' thread culture.
        If Decimal.TryParse(dec, NumberStyles.Any, CultureInfo.InvariantCulture, d0) Then
            decValue = d0 * isNegative
            Return True
        End If
        decValue = Nothing
        Return False
    End Function

    ''' <summary>
    ''' Formats with a dot first and swaps in DecimalSeparator at the end. With Decimals set, the
    ''' value is rounded and padded to exactly that many places (12.5 with 2 gives "12.50"; with 0
    ''' no point is written). Without Decimals, up to 24 places are printed and trailing zeros and a
    ''' bare point are removed (12.5 gives "12.5", 3 gives "3").
    ''' </summary>
    Public Shared Function ConvertStringFromDecimal(dec As Decimal?,
                         Optional DecimalSeparator As String = ".",
                         Optional Decimals? As Integer = Nothing) As String
        If IsNothing(dec) Then
            Return Nothing
        End If

        Dim ZeroS As String = "000000000000000000000000"
        If IsNothing(Decimals) = False Then
            dec = Math.Round(dec.Value, Decimals.Value)
            ' Decimals must be between 0 and 24, the length of ZeroS, or Substring throws.
            ZeroS = ZeroS.Substring(0, Decimals.Value)
        End If
        If ZeroS.Length > 0 Then ZeroS = "." & ZeroS
        Dim tempText As String = String.Format(CultureInfo.InvariantCulture, "{0:0" & ZeroS & "}", dec)
        ' Trimming runs only in the variable-precision case, so an explicit precision keeps its
        ' trailing zeros.
        If IsNothing(Decimals) Then
            Dim lastChar As Char = tempText.Last
            While lastChar = "0"
                tempText = tempText.Substring(0, tempText.Length - 1)
                lastChar = tempText.Last
            End While
            If tempText.Last = "." Then
                tempText = tempText.Substring(0, tempText.Length - 1)
            End If
        End If
        tempText = tempText.Replace(".", DecimalSeparator)
        Return tempText
    End Function

    ''' <summary>
    ''' Clamps length to the string length, so asking for more characters returns the whole string;
    ''' a negative length throws.
    ''' </summary>
    Public Shared Function Left(ByVal str As String, ByVal length As Integer) As String
        If str Is Nothing Then
            Return Nothing
        End If

        Return str.Substring(0, Math.Min(str.Length, length))
    End Function

    ''' <summary>
    ''' Takes the last length characters, e.g. "abcdef" with 2 gives index 4 and "ef". A length
    ''' beyond the string clamps the index to 0 and returns the whole string.
    ''' </summary>
    Public Shared Function Right(ByVal str As String, ByVal length As Integer) As String
        If str Is Nothing Then
            Return Nothing
        End If

        Dim index As Integer = str.Length - length
        If index < 0 Then index = 0
        Return str.Substring(index, Math.Min(str.Length, length))
    End Function

    ''' <summary>
    ''' Expects day, month and year in that order, separated by Separator. Spaces inside parts are
    ''' ignored. Fewer than three parts or non-numeric parts throw, as does an invalid calendar
    ''' date.
    ''' </summary>
    Public Shared Function ConvertDateFromString(DateString As String, Optional Separator As String = ".") As Date?
        If IsNullString(DateString) Then
            Return Nothing
        End If
        Dim DS() = DateString.Split(Separator)
        Dim Day As Integer = Convert.ToInt32(DS(0).Replace(" ", ""))
        Dim Month As Integer = Convert.ToInt32(DS(1).Replace(" ", ""))
        ' Only the first four characters of the year part are used, so a time that follows the
        ' year is cut off once the spaces are gone.
        Dim Year As Integer = Convert.ToInt32(Left(DS(2).Replace(" ", ""), 4))
        Return New Date(Year, Month, Day)
    End Function

    ''' <summary>
    ''' True for null, empty and whitespace-only strings; most helpers here treat all three as "no
    ''' value".
    ''' </summary>
    Public Shared Function IsNullString(value As String) As Boolean
        If (String.IsNullOrEmpty(value) Or String.IsNullOrWhiteSpace(value)) Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Joins the items with splitter: null items become empty, strings are used as is, and anything
    ''' else goes through Convert.ToInt64, so it must be numeric or an enum, and fractional numbers
    ''' are rounded. ArrayStringToList reverses the default "|" form.
    ''' </summary>
    Public Shared Function ListToArrayString(Of T)(lst As IEnumerable(Of T), Optional splitter As String = "|") As String
        If IsNothing(lst) Then
            Return Nothing
        End If

        Dim arr As New StringBuilder
        For Each Val As T In lst
            Dim ValOut As String
            If IsNothing(Val) Then
                ValOut = String.Empty
            ElseIf TypeOf Val Is String Then
                ValOut = Val.ToString
            Else
                ' An enum is written as its numeric value here, not its name.
                ValOut = Convert.ToInt64(Val)
            End If
            If arr.Length = 0 Then
                arr.Append(ValOut)
            Else
                arr.Append(splitter & Convert.ToString(ValOut))
            End If
        Next

        Return arr.ToString()
    End Function

    ''' <summary>
    ''' Always splits on "|" whatever splitter was used to build the string. Empty or whitespace
    ''' entries become Nothing, so "a||b" gives a, Nothing, b. Null input gives an empty list.
    ''' </summary>
    Public Shared Function ArrayStringToList(lst As String) As IEnumerable(Of String)
        If IsNothing(lst) Then
            Return New List(Of String)
        End If

        'res = [P0]|[P1]|[P2]
        Dim lst1 = lst.Split(New Char() {"|"}).ToList
        Dim lst2 As New List(Of String)
        For Each str As String In lst1
            If IsNullString(str) Then
                lst2.Add(Nothing)
            Else
                lst2.Add(str)
            End If
        Next

        Return lst2
    End Function

    ''' <summary>
    ''' Strips any leading run of characters outside ASCII letters and digits, e.g. "  #12abc"
    ''' becomes "12abc"; accented letters at the start are stripped as well.
    ''' </summary>
    Public Shared Function RemoveInvalidCharactersAtTheBeginning(str As String)
        If IsNullString(str) Then
            Return str
        End If

        Const pattern = "^[^a-zA-Z0-9]+"
        Return Regex.Replace(str, pattern, "")
    End Function

    ''' <summary>
    ''' Accepts only the listed day-first layouts, parsed exactly with the Czech culture; two-digit
    ''' years are expanded by that culture's calendar. On blank input parsedDate is left untouched
    ''' and False is returned.
    ''' </summary>
    Public Shared Function TryParseCZDate(dtm As String, ByRef parsedDate As Date) As Boolean
        If IsNullString(dtm) Then
            Return False
        End If

        Dim czCulture = New CultureInfo("cs-CZ")
        Dim ValidFormats = {
            "dd.MM.yyyy",
            "d.M.yyyy",
            "d.M.yy",
            "d/M/yy",
            "dd. MM. yyyy",
            "d. M. yyyy",
            "d. M. yy",
            "d/M/yyyy",
            "dd.MM. yyyy",
            "d.M. yyyy",
            "d.M. yy"
        }

        If Date.TryParseExact(dtm, ValidFormats, czCulture, DateTimeStyles.None, parsedDate) Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Returns a dissimilarity percentage, 0 for a match and up to 100. Both strings are
    ''' lower-cased, trimmed and stripped of diacritics, then split on spaces. The value word
    ''' closest to the first pattern word is found, and the pattern words are then aligned with
    ''' consecutive value words from there. Example: pattern "red car", value "a red cat" anchors at
    ''' "red", so the distances are 0 and 1/3, the mean is about 0.1667, and the result is 17.
    ''' </summary>
    Public Shared Function RelativeDLDistance(pattern As String, value As String) As Integer
        If pattern Is Nothing Then
            pattern = ""
        End If
        If value Is Nothing Then
            value = ""
        End If

        pattern = RemoveDiacritics(pattern.ToLower.TrimEnd.TrimStart)
        value = RemoveDiacritics(value.ToLower.TrimEnd.TrimStart)

        Dim patternwords = pattern.Split({" "c})
        Dim valuewords = value.Split({" "c})

        'find first word
        'adjust index for cut array
        Dim minvalue As Integer? = Nothing
        Dim minindx As Integer = Nothing
        Dim valuelength As Integer
        ' On a tie the earliest value word wins, because only a strictly smaller distance replaces
        ' the minimum.
        If patternwords.Length > 0 Then
            Dim i As Integer = 0
            For Each v In valuewords
                valuelength = DamerauLevenshteinDistance(patternwords(0), v)
                If (minvalue Is Nothing OrElse valuelength < minvalue) Then
                    minvalue = valuelength
                    minindx = i
                End If
                i += 1
            Next
        End If

        Dim cutIndex As Integer = minindx
        'cut array
        'count relative
        Dim dldS As New List(Of DLDStruct)
        ' Pattern words are matched one-to-one with the value words that follow the anchor; value
        ' words before the anchor are never used.
        For Each word In patternwords
            If cutIndex < valuewords.Count Then
                dldS.Add(New DLDStruct With {.Word = word, .Distance = DamerauLevenshteinDistance(word, valuewords(cutIndex))})
            Else
                ' A pattern word with no value word left to match counts its full length, which
                ' gives a ratio of 1.
                dldS.Add(New DLDStruct With {.Word = word, .Distance = word.Length})
            End If
            cutIndex += 1
        Next
        If dldS.Any() Then
            Dim relative As Decimal = 0
            For Each DL In dldS
                ' Each word's ratio is distance divided by length, capped at 1 so a very different
                ' word cannot outweigh the others. An empty word from a double space counts as a
                ' full mismatch.
                If DL.Word.Length > 0 Then
                    Dim isRelative As Double = DL.Distance / DL.Word.Length
                    If isRelative > 1 Then isRelative = 1
                    relative += isRelative
                Else
                    relative += 1
                End If
            Next
            ' The mean ratio times 100 is converted to Integer, which rounds (half to even) rather
            ' than truncating.
            Return CType((relative / dldS.Count) * 100, Integer)
        End If
        Return 0
    End Function

    ''' <summary>
    ''' Computes the edit distance with insertions, deletions, substitutions and swaps of adjacent
    ''' characters, each costing 1, using a full (n+1) by (m+1) table. Null is treated as empty;
    ''' "car" vs "cat" gives 1 and "ab" vs "ba" gives 1.
    ''' </summary>
    Public Shared Function DamerauLevenshteinDistance(str1 As String, str2 As String) As Integer
        If str1 Is Nothing Then
            str1 = ""
        End If
        If str2 Is Nothing Then
            str2 = ""
        End If

        Dim n As Integer = str1.Length
        Dim m As Integer = str2.Length
        Dim DldMatrix As Integer(,) = New Integer(n, m) {}
        For i As Integer = 0 To n
            DldMatrix(i, 0) = i
        Next i
        Dim i2 As Integer = 0
        While i2 <= m
            DldMatrix(0, i2) = i2
            i2 += 1
        End While
        For i3 As Integer = 1 To n
            For i4 As Integer = 1 To m
                Dim cost As Integer = If(str1(i3 - 1) = str2(i4 - 1), 0, 1)
                DldMatrix(i3, i4) = Math.Min(DldMatrix(i3 - 1, i4) + 1, Math.Min(
                        DldMatrix(i3, i4 - 1) + 1, DldMatrix(i3 - 1, i4 - 1) + cost))
                ' Transposition check: when the last two characters are swapped between the
                ' strings, the cell may instead come from two rows and columns back.
                If i3 > 1 AndAlso i4 > 1 AndAlso str1(i3 - 1) = str2(i4 - 2) AndAlso str1(i3 - 2) = str2(i4 - 1) Then
                    DldMatrix(i3, i4) = Math.Min(DldMatrix(i3, i4), DldMatrix(i3 - 2, i4 - 2) + cost)
                End If
            Next i4
        Next i3
        Return DldMatrix(n, m)
    End Function

    ''' <summary>
    ''' Shortens a name to one or two words after removing diacritics. A leading one-letter word is
    ''' skipped. With fewer than four words and a first word longer than three letters, only that
    ''' word is returned. Example: "A Big Company" skips "A", and because "Big" has only three
    ''' letters it returns "Big Company".
    ''' </summary>
    Public Shared Function GetHalfWordsString(input As String) As String
        If IsNullString(input) Then
            Return input
        End If

        input = RemoveDiacritics(input)
        Dim words = input.Split(" ")
        If words.Length = 1 Then
            Return input
        Else
            Dim word0 As String = words(0)
            Dim word1 As String = words(1)
            ' When the first word is skipped, the second kept word becomes the third original word
            ' if there is one.
            If word0.Length = 1 Then
                word0 = words(1)
                If words.Length > 2 Then
                    word1 = words(2)
                End If
            End If

            ' Uses the total word count, including any skipped one-letter word, when deciding
            ' between one and two words.
            If words.Length < 4 And word0.Length > 3 Then
                Return word0
            Else
                Return word0 & " " & word1
            End If
        End If
    End Function

    ''' <summary>
    ''' Null and blank strings give Nothing. Other values go through Convert.ToInt32, which rounds
    ''' fractional numbers and throws on non-numeric text or overflow.
    ''' </summary>
    Public Shared Function ConvertToInt(value As Object) As Integer?
        If IsNothing(value) Then
            Return Nothing
        End If

        If TypeOf (value) Is String AndAlso IsNullString(value) Then
            Return Nothing
        End If
        Return Convert.ToInt32(value)
    End Function

    ''' <summary>
    ''' Appends ToAdd to Cstring with Splitter, updating the caller's variable and returning it too.
    ''' A blank Cstring is replaced rather than prefixed, so no leading splitter appears.
    ''' </summary>
    Public Shared Function ComposeString(ByRef Cstring As String, ToAdd As String, Optional Splitter As String = ", ")
        If GlobalFunctions.IsNullString(Cstring) Then
            Cstring = ToAdd
        Else
            Cstring &= Splitter & ToAdd
        End If
        Return Cstring
    End Function

    ''' <summary>
    ''' Only null maps to Nothing here; a blank string reaches Convert.ToInt64 and throws, unlike
    ''' ConvertToInt.
    ''' </summary>
    Public Shared Function ConvertToLong(value As Object) As Long?
        If value Is Nothing Then
            Return Nothing
        End If

        Return Convert.ToInt64(value)
    End Function

    Public Shared Function ConvertToDecimal(value As Object) As Decimal?
        If value Is Nothing Then
            Return Nothing
        End If

        Return Convert.ToDecimal(value)
    End Function

#End Region

#Region "Substitutions for Reflection"

    ''' <summary>
    ''' Builds a token of length characters drawn from the 62 letters and digits using a
    ''' cryptographic generator. By default a new Guid and a dash are put in front, adding 37
    ''' characters.
    ''' </summary>
    Public Shared Function GenerateToken(Optional length As Integer = 100, Optional inclGuid As Boolean = True) As String
        Dim chars As String = "ABCDEFGHIJKLMNOPQRSTUVWXYZabcdefghijklmnopqrstuvwxyz0123456789"
        Dim token As New StringBuilder()
        ' Bytes at or above 248 (4 * 62) are redrawn, so that byte Mod 62 hits every character
        ' equally often.
        Dim limit As Integer = (256 \ chars.Length) * chars.Length
        Dim buffer(0) As Byte
        Using r As RandomNumberGenerator = RandomNumberGenerator.Create()
            For i = 1 To length
                Do
                    r.GetBytes(buffer)
                Loop While buffer(0) >= limit
                Dim fromIndex As Integer = buffer(0) Mod chars.Length
                token.Append(chars.Substring(fromIndex, 1))
            Next
        End Using

        If Not inclGuid Then
            Return token.ToString
        End If

        Dim gd As Guid = Guid.NewGuid()
        Return gd.ToString & "-" & token.ToString
    End Function

    ''' <summary>
    ''' Copy content from Base entity to apropriate properties of derived entity
    ''' </summary>
    ''' <param name="Base">Base entity</param>
    ''' <returns>Derived entity</returns>
    Public Shared Function Construct(Of F, T As {New, F})(Base As F) As T
        ' T must derive from F. Every public F property that T has with the same name and type, is
        ' writable and is not indexed is copied. Reference-type values are assigned, not cloned,
        ' so both objects then share them.
        Dim M As T = New T
        Dim SProperties = GetType(F).GetProperties()
        For Each SourceProperty In SProperties
            Dim TargetProperty = GetType(T).GetProperty(SourceProperty.Name, SourceProperty.PropertyType)
            If TargetProperty IsNot Nothing AndAlso TargetProperty.GetSetMethod IsNot Nothing Then
                If SourceProperty.GetIndexParameters.Length = 0 AndAlso TargetProperty.GetIndexParameters.Length = 0 Then
                    TargetProperty.SetValue(M, SourceProperty.GetValue(Base, Nothing), Nothing)
                End If
            End If
        Next
        Return M
    End Function

    ''' <summary>
    ''' Turns "&lt;br/&gt;" and "&lt;br&gt;" into line breaks and "&amp;nbsp;" into spaces, then
    ''' removes every remaining tag. Other entities stay as they are, and a "&lt;br /&gt;" with a
    ''' space is removed, not turned into a line break.
    ''' </summary>
    Public Shared Function RemoveHTMLTags(val As String) As String
        If IsNullString(val) Then
            Return val
        End If

        val = val.Replace("<br/>", Environment.NewLine)
        val = val.Replace("<br>", Environment.NewLine)
        val = val.Replace("&nbsp;", " ")
        ' The lazy ".*?" ends each match at the first ">", so the text between separate tags is
        ' kept.
        Return Regex.Replace(val,
        "<.*?>", String.Empty)
    End Function

    ''' <summary>
    ''' Gives the short type name, writing Nullable(Of X) as "X?", e.g. "Int32?". A nullable of a
    ''' non-System type gives "[unknown]".
    ''' </summary>
    Public Shared Function GetPropertyTypeName(prop As PropertyInfo) As String
        If IsNothing(prop) Then
            Throw New ArgumentNullException("prop")
        End If

        If IsNothing(prop.PropertyType) Then
            Throw New Exception("Property type is missing")
        End If

        If prop.PropertyType.Name.Contains("Nullable") Then
            ' The Nullable FullName embeds the argument as "[System.Int32, mscorlib, ...]".
            ' Skipping the 8 characters of "[System." and cutting at the comma leaves "Int32".
            Dim i As Integer = prop.PropertyType.FullName.IndexOf("[System.")
            If i = -1 Then
                Return "[unknown]"
            End If
            Dim s As String = prop.PropertyType.FullName.Substring(i + 8)
            i = s.IndexOf(",")
            If i = -1 Then
                Return s
            Else
                Return s.Substring(0, i) & "?"
            End If
        Else
            Return prop.PropertyType.Name
        End If
    End Function

    ''' <summary>
    ''' Empty strings count as Nothing, so "" vs Nothing is no change. Other pairs are compared by
    ''' ToString, so Integer 1 vs String "1" is also no change.
    ''' </summary>
    Public Shared Function ValueHasChanged(origval As Object, newval As Object) As Boolean
        Dim hasChanged As Boolean = False

        If TypeOf (origval) Is String Then
            If CType(origval, String) = String.Empty Then origval = Nothing
        End If
        If TypeOf (newval) Is String Then
            If CType(newval, String) = String.Empty Then newval = Nothing
        End If

        If Not origval Is Nothing AndAlso newval Is Nothing Then
            hasChanged = True
        ElseIf origval Is Nothing AndAlso Not newval Is Nothing Then
            hasChanged = True
        ElseIf origval Is Nothing AndAlso newval Is Nothing Then
            hasChanged = False
        ElseIf origval.ToString <> newval.ToString Then
            hasChanged = True
        End If

        Return hasChanged
    End Function

    ''' <summary>
    ''' Copies from Source to Target every writable, non-indexed public property of Source's runtime
    ''' type whose type lies in the System namespace (primitives, String, Date, Decimal, Nullable,
    ''' arrays). Collections from other namespaces and nested entities are left alone. Target must
    ''' be of Source's runtime type, or SetValue throws.
    ''' </summary>
    Public Shared Sub SyncEntity(Of T)(Source As T, Target As T)
        If Source Is Nothing Then
            Throw New ArgumentNullException("Source")
        End If
        If Target Is Nothing Then
            Throw New ArgumentNullException("Target")
        End If

        Dim type1 As Type = Source.GetType
        Dim sourceProp = type1.GetProperties
        For Each s1 In sourceProp
            Dim s2 = type1.GetProperty(s1.Name, s1.PropertyType)
            If s2 IsNot Nothing AndAlso s2.GetSetMethod IsNot Nothing Then
                If s1.GetIndexParameters.Length = 0 Then
                    'must be realtime
                    If s1.PropertyType.Namespace = "System" Then
                        ' Values are assigned directly, so an array property ends up shared by
                        ' both objects.
                        s2.SetValue(Target, s2.GetValue(Source, Nothing), Nothing)
                    End If
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Uses the same property filter as SyncEntity and compares each pair with IsEqual, returning
    ''' False at the first difference; properties outside the System namespace are never compared.
    ''' </summary>
    Public Shared Function CompareEntity(Of T)(Source As T, Target As T) As Boolean
        If Source Is Nothing Then
            Throw New ArgumentNullException("Source")
        End If
        If Target Is Nothing Then
            Throw New ArgumentNullException("Target")
        End If

        Dim type1 As Type = Source.GetType
        Dim sourceProp = type1.GetProperties
        For Each s1 In sourceProp
            Dim s2 = type1.GetProperty(s1.Name, s1.PropertyType)
            If s2 IsNot Nothing AndAlso s2.GetSetMethod IsNot Nothing Then
                If s1.GetIndexParameters.Length = 0 Then
                    'must be realtime
                    If s1.PropertyType.Namespace = "System" Then
                        If IsEqual(s2.GetValue(Source, Nothing), s2.GetValue(Target, Nothing)) = False Then Return False
                    End If
                End If
            End If
        Next
        Return True
    End Function

    ''' <summary>
    ''' Null equals only null. Otherwise the elements are compared pairwise in order with default
    ''' equality, so both the lengths and the order must match.
    ''' </summary>
    Public Shared Function CompareArrays(Source As Object(), Target As Object()) As Boolean
        If Source Is Nothing And Target IsNot Nothing Then Return False
        If Source IsNot Nothing And Target Is Nothing Then Return False
        If Source Is Nothing And Target Is Nothing Then Return True
        Return Source.SequenceEqual(Target)
    End Function

    ''' <summary>
    ''' Walks the inheritance chain starting at the parent, so a type is not counted as its own
    ''' base; interfaces are not checked, and a null type throws.
    ''' </summary>
    Public Shared Function CheckBaseType(type As Type, baseTypeToFind As Type) As Boolean
        type = type.BaseType

        While type IsNot Nothing
            If type Is baseTypeToFind Then
                Return True
            End If
            type = type.BaseType
        End While
        Return False
    End Function

    ''' <summary>
    ''' Matches any ancestor whose short name contains baseTypeName, so a generic base such as
    ''' "EntityBase`1" is found by "EntityBase".
    ''' </summary>
    Public Shared Function CheckBaseType(type As Type, baseTypeName As String) As Boolean
        type = type.BaseType

        While type IsNot Nothing
            If type.Name.Contains(baseTypeName) Then
                Return True
            End If
            type = type.BaseType
        End While
        Return False
    End Function

    ''' <summary>
    ''' True when both dates fall in the same calendar month of the same year; day and time are
    ''' ignored.
    ''' </summary>
    Public Shared Function IsInMonth(month As Date, dateValue As Date)
        If month.Month = dateValue.Month And month.Year = dateValue.Year Then
            Return True
        End If
        Return False
    End Function

#End Region

End Class
