Public Class VatTests
    Private Shared Function D(value As Double?) As Decimal?
        Return CType(value, Decimal?)
    End Function

    Private Shared Function Row(rate As Double) As DPHdokladuBlazor
        Return New DPHdokladuBlazor With {.SazVal = CDec(rate), .VypocitatDPH = True, .DoSouctu = True}
    End Function

    ' From a base, VAT = round(base * rate); from a total the base is rounded first and VAT is the
    ' rest, so base + VAT gives the total back.
    <Theory>
    <InlineData(0.0, 100.0, 0.0, 100.0, 0.0)>
    <InlineData(0.12, 100.0, 12.0, 100.0, 10.71)>
    <InlineData(0.21, 82.64, 17.35, 100.0, 17.36)>
    Public Sub VatFromBaseAndFromTotal(rate As Double, base As Double, vatFromBase As Double, total As Double, vatFromTotal As Double)
        Dim r = Row(rate)
        Assert.Equal(D(vatFromBase), r.GetVATFromBase(CDec(base)))
        Dim vat = r.GetVATFromTotal(CDec(total))
        Assert.Equal(D(vatFromTotal), vat)
        Assert.Equal(D(total), r.GetTotal(vat, r.GetBase(vat, CDec(total))))
    End Sub

    ' VypocitatDPH off gives 0; no rate gives no VAT at all; without DoSouctu the VAT of a total is
    ' counted on top of it and totals and bases leave VAT out.
    <Theory>
    <InlineData(False, True, 0.21, 0.0, 0.0, 100.0)>
    <InlineData(True, True, Nothing, Nothing, Nothing, Nothing)>
    <InlineData(True, False, 0.21, 21.0, 21.0, 100.0)>
    Public Sub VatRules(calc As Boolean, inTotal As Boolean, rate As Double?, fromBase As Double?, fromTotal As Double?, rest As Double?)
        Dim r As New DPHdokladuBlazor With {.VypocitatDPH = calc, .DoSouctu = inTotal, .SazVal = D(rate)}
        Assert.Equal(D(fromBase), r.GetVATFromBase(100D))
        Assert.Equal(D(fromTotal), r.GetVATFromTotal(100D))
        Assert.Equal(D(rest), r.GetTotal(r.GetVATFromBase(100D), 100D))
        Assert.Equal(D(rest), r.GetBase(r.GetVATFromTotal(100D), 100D))
        Assert.Null(r.GetVATFromTotal(Nothing))
    End Sub

    ' The checks allow 0.01 and report diff = actual - expected; both column sets behave alike.
    <Theory>
    <InlineData(21.01, 121.02, True, Nothing, True, Nothing)>
    <InlineData(21.0, 121.02, False, 0.02, True, Nothing)>
    <InlineData(20.0, 121.0, False, 1.0, False, -1.0)>
    Public Sub ChecksAllowOneHundredth(vat As Double, total As Double, totalOk As Boolean, totalDiff As Double?, vatOk As Boolean, vatDiff As Double?)
        Dim r = Row(0.21)
        r.Zaklad = 100D : r.DPH = CDec(vat) : r.Celkem = CDec(total)
        r.Zaklad2 = r.Zaklad : r.DPH2 = r.DPH : r.Celkem2 = r.Celkem
        Dim d1, d2, d3, d4 As Decimal?
        Assert.Equal(totalOk, r.CheckTotal(d1))
        Assert.Equal(totalOk, r.CheckTotal2(d2))
        Assert.Equal(vatOk, r.CheckVat(d3))
        Assert.Equal(vatOk, r.CheckVat2(d4))
        Assert.Equal({D(totalDiff), D(totalDiff), D(vatDiff), D(vatDiff)}, {d1, d2, d3, d4})
    End Sub

    ' Zaklad/Zaklad2 to 3 places; Celkem/Celkem2 when the base pair is unusable or Smer is not 1;
    ' 1 when neither pair is usable.
    <Theory>
    <InlineData(1, 2500.0, 100.0, 3000.0, 100.0, 25.0)>
    <InlineData(2, 2500.0, 100.0, 3000.0, 100.0, 30.0)>
    <InlineData(1, 100.0, 0.0, 100.0, 3.0, 33.333)>
    <InlineData(1, Nothing, Nothing, Nothing, Nothing, 1.0)>
    Public Sub ExchangeRate(smer As Integer, zaklad As Double?, zaklad2 As Double?, celkem As Double?, celkem2 As Double?, kurs As Double)
        Dim r As New DPHdokladuBlazor With {.Zaklad = D(zaklad), .Zaklad2 = D(zaklad2), .Celkem = D(celkem), .Celkem2 = D(celkem2)}
        Assert.Equal(D(kurs), r.GetKursPolozky(smer))
    End Sub

    <Theory>
    <InlineData(Nothing, Nothing, False)>
    <InlineData(True, Nothing, True)>
    <InlineData(Nothing, "R1", True)>
    Public Sub SettingsFlagNeedsOneOfTheSettings(par44 As Boolean?, refDph As String, expected As Boolean)
        Dim r As New DPHdokladuBlazor With {.RezimPlneni = "0", .Par44 = par44, .RefDPH = refDph}
        Assert.Equal(expected, r.MaNastaveni)
    End Sub
End Class
