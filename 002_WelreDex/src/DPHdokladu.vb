' Defines three API data classes derived from ApiDataBase: a VAT line of a document and two named
' code-list entries. The VAT line holds three sets of base, VAT and total amounts along with rate
' and mode settings. Its helpers derive VAT, base and total from the fractional rate SazVal and
' the flags VypocitatDPH and DoSouctu. The Check methods compare stored amounts with the derived
' ones and return the gap through a ByRef argument. Every class keeps Id and RowVersion in private
' fields, and each Summary getter returns a display text while ignoring assignments.
Imports System.ComponentModel.DataAnnotations
Imports PridaTra

''' <summary>
''' Also serves as a log item: the entity name is fixed as "DokladES", the entity id comes from
''' Doklad, and IsDependent is always True.
''' </summary>
Public Class DPHdokladuBlazor
    Inherits ApiDataBase
    Implements PridaTra.ILogItem
    ''' <summary>
    ''' These fields back the overridden Id and RowVersion, which just store and return them.
    ''' </summary>
    Private _Id As String
    Private _RowVersion As String
    <Required>
    <ToExport(Hide:=True)>
    Public Property Doklad As Long?
    <ToExport(Hide:=True)>
    Public Property DDES As String
    <Required>
    Public Property Zaklad As Decimal?
    <Required>
    Public Property DPH As Decimal?
    Public Property Celkem As Decimal?
    Public Property Zaklad2 As Decimal?
    Public Property DPH2 As Decimal?
    Public Property Celkem2 As Decimal?
    <ToExport(Hide:=True)>
    Public Property RezimPlneni As String
    Public Property KursDodavatele As Decimal?
    Public Property PomernaCast As Boolean?
    Public Property Par44 As Boolean?
    <ToExport(Hide:=True)>
    Public Property Zaklad3 As Decimal?
    <ToExport(Hide:=True)>
    Public Property DPH3 As Decimal?
    <ToExport(Hide:=True)>
    Public Property Celkem3 As Decimal?
    <Required>
    <ToExport(Hide:=True)>
    Public Property SazbaDPHproc As String
    <ToExport(Hide:=True)>
    Public Property RadekDPH As String
    <ToExport(Hide:=True)>
    Public Property PredmetPlneni As String
    <ToExport(Hide:=True)>
    Public Property SazbyDPH As String
    <ToExport(Hide:=True)>
    Public Property SazVal As Decimal?
    <ToExport(SerialNumber:=1)>
    Public Property VyseSazbyDPHoznaceni As String
    Public Property RadekDPH1oznaceni As String
    Public Property RadekDPHCislo As String
    Public Property PredmetPlneniOznaceni As String
    <ToExport(Hide:=True)>
    Public Property PredmetPlneniCislo As String
    Public Property RezimPlneniNazev As String
    <ToExport(Hide:=True)>
    Public Property MaMenuDokladu As Boolean
        Get
            ' True as soon as any amount of the second set is filled; the empty setter discards
            ' assigned values.
            If Zaklad2.HasValue Or DPH2.HasValue Or Celkem2.HasValue Then
                Return True
            Else
                Return False
            End If
        End Get
        Set(value As Boolean)
        End Set
    End Property
    <ToExport(Hide:=True)>
    Public Property MaNastaveni As Boolean
        Get
            ' Par44 and PomernaCast are nullable, so the Or chain is three-valued and a Nothing
            ' result takes the Else branch as False. An unset RezimPlneni compares as an empty
            ' string, so it counts as different from "0".
            Dim mp1 = Me.Par44 Or Me.RadekDPH IsNot Nothing Or Me.PredmetPlneni IsNot Nothing Or Me.RezimPlneni <> "0"
            Dim mp2 = Me.PomernaCast
            Dim mppp = mp1 Or mp2
            ' Filled settings are also reported when GlobalFunctions.IsNullString does not see
            ' RefDPH as null.
            mppp = mppp Or Not GlobalFunctions.IsNullString(RefDPH)
            If mppp Then
                Return True
            Else
                Return False
            End If
        End Get
        Set(value As Boolean)
        End Set
    End Property
    Public Overrides Property Id As String
        Get
            Return _Id
        End Get
        Set(value As String)
            _Id = value
        End Set
    End Property
    <ToExport(Hide:=True)>
    Public Overrides Property Summary As String
        Get
            Return Me.VyseSazbyDPHoznaceni
        End Get
        Set(value As String)
        End Set
    End Property
    Public Overrides Property RowVersion As String
        Get
            Return _RowVersion
        End Get
        Set(value As String)
            _RowVersion = value
        End Set
    End Property
    <ToExport(Hide:=True)>
    Public Property SmerVypoctu As Integer?
    <ToExport(Hide:=True)>
    Public Property VypocitatDPH As Boolean
    <ToExport(Hide:=True)>
    Public Property DoSouctu As Boolean
    Public Property MenaDokladu As String
    Public Property MenaUcetni As String
    Public Property RefDPH As String
    <ToExport(Hide:=True)>
    Public Property EntityId As String Implements ILogItem.EntityId
        Get
            Return Me.Doklad
        End Get
        Set(value As String)
        End Set
    End Property
    <ToExport(Hide:=True)>
    Public Property EntityName As String Implements ILogItem.EntityName
        Get
            Return "DokladES"
        End Get
        Set(value As String)
        End Set
    End Property
    <ToExport(Hide:=True)>
    Public Property LogMessage As String Implements ILogItem.LogMessage
        Get
            Return "rate: " & Me.VyseSazbyDPHoznaceni
        End Get
        Set(value As String)
        End Set
    End Property
    <ToExport(Hide:=True)>
    Public Property IsDependent As Boolean Implements ILogItem.IsDependent
        Get
            Return True
        End Get
        Set(value As Boolean)
        End Set
    End Property
    ''' <summary>
    ''' Returns a rate between the first and second amount sets, rounded to 3 decimals. With Smer =
    ''' 1 it first tries Zaklad / Zaklad2, then falls back to Celkem / Celkem2 if that gave no
    ''' value. With no usable divisor it returns 1.
    ''' </summary>
    Public Function GetKursPolozky(Optional Smer As Integer = 1) As Decimal?
        Dim lResu As Decimal?
        ' A zero or unset Zaklad2 makes Bzm False. An unset Zaklad makes the quotient Nothing, so
        ' the total ratio is tried next. Example: Zaklad 2500, Zaklad2 100 gives 25.000.
        Dim Bzm As Boolean? = (Me.Zaklad2 <> 0) AndAlso (Me.Zaklad2.HasValue)
        If (Bzm And Smer = 1) Then
            lResu = Me.Zaklad / Me.Zaklad2
        End If
        Bzm = (Me.Celkem2 <> 0) AndAlso (Me.Celkem2.HasValue)
        If (Bzm) AndAlso Not lResu.HasValue Then
            lResu = Me.Celkem / Me.Celkem2
        End If
        If lResu.HasValue Then
            Return Math.Round(lResu.Value, 3)
        Else
            Return 1
        End If
    End Function
    ''' <summary>
    ''' Returns Nothing for no total or no rate, and 0 when VAT is not to be calculated. If DoSouctu
    ''' holds, the total includes VAT: with SazVal 0.21 and total 121, the base rounds to 100.00 and
    ''' VAT is 21.00. Otherwise VAT is the rounded product of the total and the rate.
    ''' </summary>
    Public Function GetVATFromTotal(Total As Decimal?) As Decimal?
        If Total.HasValue = False Then
            Return Nothing
        End If
        If Me.VypocitatDPH = False Then
            Return 0
        End If
        If Me.SazVal.HasValue Then
            If (Me.DoSouctu) Then
                Dim LBase = Math.Round(Total.Value / (1 + Me.SazVal.Value), 2)
                Return (Total - LBase)
            Else
                Return Math.Round(Total.Value * Me.SazVal.Value, 2)
            End If
        End If
        Return Nothing
    End Function
    ''' <summary>
    ''' Same outcomes for missing input or disabled calculation as GetVATFromTotal. Otherwise VAT is
    ''' base times the fractional rate, rounded to 2 places, so 100 at 0.21 gives 21.00.
    ''' </summary>
    Public Function GetVATFromBase(Base As Decimal?) As Decimal?
        If Base.HasValue = False Then
            Return Nothing
        End If
        If Me.VypocitatDPH = False Then
            Return 0
        End If
        If Me.SazVal.HasValue Then
            Return Math.Round(Base.Value * Me.SazVal.Value, 2)
        End If
        Return Nothing
    End Function
    ''' <summary>
    ''' When DoSouctu holds, VAT is added to the base; otherwise the total equals the base. Nullable
    ''' addition yields Nothing if either side is Nothing.
    ''' </summary>
    Public Function GetTotal(VAT As Decimal?, Base As Decimal?) As Decimal?
        If (Me.DoSouctu) Then
            Return VAT + Base
        Else
            Return Base
        End If
    End Function
    ''' <summary>
    ''' Inverse of GetTotal: subtracts VAT only when DoSouctu holds, otherwise returns the total
    ''' unchanged.
    ''' </summary>
    Public Function GetBase(VAT As Decimal?, Total As Decimal?) As Decimal?
        If (Me.DoSouctu) Then
            Return Total - VAT
        Else
            Return Total
        End If
    End Function
    ''' <summary>
    ''' Recomputes the total from DPH and Zaklad and compares it with Celkem via
    ''' GlobalFunctions.IsSimilar at 2 decimals. diff is written only on a mismatch and left
    ''' untouched on success. Example: 100 + 21 against a stored 121.50 sets diff to 0.50.
    ''' </summary>
    Public Function CheckTotal(ByRef diff As Decimal?) As Boolean
        Dim tot = GetTotal(Me.DPH, Me.Zaklad)
        If GlobalFunctions.IsSimilar(tot, Me.Celkem, 2) = False Then
            diff = Me.Celkem - tot
            Return False
        End If
        Return True
    End Function
    ''' <summary>
    ''' Same check as CheckTotal, applied to the second amount set.
    ''' </summary>
    Public Function CheckTotal2(ByRef diff As Decimal?) As Boolean
        Dim tot = GetTotal(Me.DPH2, Me.Zaklad2)
        If GlobalFunctions.IsSimilar(tot, Me.Celkem2, 2) = False Then
            diff = Me.Celkem2 - tot
            Return False
        End If
        Return True
    End Function
    ''' <summary>
    ''' Compares DPH with VAT derived from Zaklad. When VypocitatDPH is False, the expected VAT is
    ''' 0, so any nonzero DPH mismatches.
    ''' </summary>
    Public Function CheckVat(ByRef diff As Decimal?) As Boolean
        Dim vat = GetVATFromBase(Me.Zaklad)
        If GlobalFunctions.IsSimilar(vat, Me.DPH, 2) = False Then
            diff = Me.DPH - vat
            Return False
        End If
        Return True
    End Function
    ''' <summary>
    ''' Same check as CheckVat, applied to the second amount set.
    ''' </summary>
    Public Function CheckVat2(ByRef diff As Decimal?) As Boolean
        Dim vat = GetVATFromBase(Me.Zaklad2)
        If GlobalFunctions.IsSimilar(vat, Me.DPH2, 2) = False Then
            diff = Me.DPH2 - vat
            Return False
        End If
        Return True
    End Function
    <ToExport(Hide:=True)>
    Public Property Document As DokladESBlazor
End Class

''' <summary>
''' Code-list entry whose display summary is its Nazev.
''' </summary>
Public Class DruhDanovehoDokladuBlazor
    Inherits ApiDataBase
    Private _Id As String
    Private _RowVersion As String
    Public Overrides Property Id As String
        Get
            Return _Id
        End Get
        Set(value As String)
            _Id = value
        End Set
    End Property
    Public Property Nazev As String
    Public Overrides Property Summary As String
        Get
            Return Me.Nazev
        End Get
        Set(value As String)
        End Set
    End Property
    Public Overrides Property RowVersion As String
        Get
            Return _RowVersion
        End Get
        Set(value As String)
            _RowVersion = value
        End Set
    End Property
End Class

''' <summary>
''' Code-list entry with a full and a shortened name; only Nazev is used as the summary.
''' </summary>
Public Class DruhDokladuBlazor
    Inherits ApiDataBase
    Private _Id As String
    Private _RowVersion As String
    Public Overrides Property Id As String
        Get
            Return _Id
        End Get
        Set(value As String)
            _Id = value
        End Set
    End Property
    Public Property Nazev As String
    Public Property ZkracenyNazev As String
    Public Overrides Property Summary As String
        Get
            Return Me.Nazev
        End Get
        Set(value As String)
        End Set
    End Property
    Public Overrides Property RowVersion As String
        Get
            Return _RowVersion
        End Get
        Set(value As String)
            _RowVersion = value
        End Set
    End Property
End Class
