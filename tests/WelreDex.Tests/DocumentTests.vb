''' <summary>
''' Tests the derived properties of document-related Blazor records: type resolution from
''' DruhDokladuES codes, the warehouse, accounting and advance checks, the KH10tis flag over
''' DiscrepancyMode, and lock listing. It also covers the colour tables for document types, payment
''' kinds and card transactions, VAT rate labels, report row flags and the price deviation text.
''' </summary>
Public Class DocumentTests
    <Fact>
    Public Sub DocumentTypeAndColoursComeFromItsCodes()
        ' Code "38" resolves to Invoice, and with DruhDokladu "1" it counts as a warehouse
        ' document.
        Dim d As New DokladESBlazor With {.DruhDokladuES = "38", .DruhDokladu = "1", .ZpusobPlatbyDruh = DruhPlatbyEnum.Kartou}
        Assert.Equal(DruhDokladuESEnum.Invoice, d.DocEsType)
        Assert.True(d.IsWarehouseDocument)
        Assert.Equal("#FFC91E", d.Barva)
        Assert.Equal("blue", d.ZpusobPlatbyBarva)
    End Sub

    <Theory>
    <InlineData(DruhDokladuESEnum.DeliveryNote, Nothing, True)>
    <InlineData(DruhDokladuESEnum.InventoryChecks, Nothing, True)>
    <InlineData(DruhDokladuESEnum.ReceiptNote, Nothing, True)>
    <InlineData(DruhDokladuESEnum.TransferNote, Nothing, True)>
    <InlineData(DruhDokladuESEnum.Invoice, "01", False)>
    <InlineData(DruhDokladuESEnum.InvoiceReceived, "1", False)>
    Public Sub WarehouseDocuments(type As DruhDokladuESEnum, druh As String, expected As Boolean)
        ' The four warehouse types pass even with DruhDokladu Nothing. Invoice with "01" fails
        ' although "1" passes, so the code is compared as text.
        Assert.Equal(expected, DokladESBlazor.WarehouseDocumentCheck(type, druh))
    End Sub

    <Theory>
    <InlineData(DruhDokladuESEnum.Nabidky, "1", False)>
    <InlineData(DruhDokladuESEnum.Order, "1", False)>
    <InlineData(DruhDokladuESEnum.OrderReceived, "1", False)>
    <InlineData(DruhDokladuESEnum.Zauctovani_mezd, "1", False)>
    <InlineData(DruhDokladuESEnum.Upominky, "1", False)>
    <InlineData(DruhDokladuESEnum.VAT, "4", True)>
    <InlineData(DruhDokladuESEnum.Closure, "4", True)>
    <InlineData(DruhDokladuESEnum.Invoice, "4", False)>
    <InlineData(DruhDokladuESEnum.Invoice, "1", True)>
    Public Sub AccountingDocuments(type As DruhDokladuESEnum, druh As String, expected As Boolean)
        ' Invoice is an accounting document with "1" but not with "4", while VAT and Closure are
        ' with "4".
        Assert.Equal(expected, DokladESBlazor.AccountingDocumentCheck(type, druh))
    End Sub

    <Theory>
    <InlineData("4", "FAD", True)>
    <InlineData("4", "FES", True)>
    <InlineData("4", "FV", False)>
    <InlineData("1", "FAD", False)>
    Public Sub AdvanceInvoices(druh As String, nazev As String, expected As Boolean)
        ' JeZaloha needs DruhDokladu "4" together with the name FAD or FES.
        Assert.Equal(expected, New DokladESBlazor With {.DruhDokladu = druh, .DruhDokladuESNazev = nazev}.JeZaloha)
    End Sub

    <Fact>
    Public Sub KH10tisIsDiscrepancyModeOne()
        Dim d As New DokladESBlazor With {.DiscrepancyMode = "2"}
        ' KH10tis is true only for DiscrepancyMode "1". Setting it True writes "1", and setting it
        ' False writes Nothing, which also clears any other mode such as "2".
        Assert.False(d.KH10tis)
        d.KH10tis = True
        Assert.Equal("1", d.DiscrepancyMode)
        Assert.True(d.KH10tis)
        d.KH10tis = False
        Assert.Null(d.DiscrepancyMode)
    End Sub

    <Fact>
    Public Sub LocksAreListedOnePerLine()
        Dim d As New DokladESBlazor
        Assert.False(d.IsLocked)
        ' With Locks Nothing, GetLocks returns Nothing and IsLocked is False. An empty dictionary
        ' is still not locked.
        Assert.Null(d.GetLocks())
        d.Locks = New Dictionary(Of String, UrovenZamkuDokladu)
        Assert.False(d.IsLocked)
        d.Locks.Add("Doklad", UrovenZamkuDokladu.Doklad)
        d.Locks.Add("DPH", UrovenZamkuDokladu.Zauctovani)
        Assert.True(d.IsLocked)
        ' GetLocks lists the keys in insertion order, each followed by a newline.
        Assert.Equal("Doklad" & Environment.NewLine & "DPH" & Environment.NewLine, d.GetLocks())
    End Sub

    <Theory>
    <InlineData("53", "#009900")>
    <InlineData("-1", "#000000")>
    <InlineData("999", "#FFEAE8")>
    Public Sub DocumentTypeColours(id As String, expected As String)
        ' Id "53" is "#009900" and "-1" is "#000000". An unlisted id such as "999" falls back to
        ' "#FFEAE8".
        Assert.Equal(expected, New DruhDokladuESBlazor With {.Id = id}.Barva)
    End Sub

    <Theory>
    <InlineData(DruhPlatbyEnum.Odvod, "red")>
    <InlineData(DruhPlatbyEnum.Kartou, "blue")>
    <InlineData(DruhPlatbyEnum.Hotove, "green")>
    <InlineData(DruhPlatbyEnum.Prikazem, "black")>
    Public Sub PaymentColours(druh As DruhPlatbyEnum, expected As String)
        Assert.Equal(expected, ZpusobPlatbyBlazor.GetColor(druh))
    End Sub

    <Theory>
    <InlineData("0", "blue")>
    <InlineData("1", "red")>
    <InlineData("2", "black")>
    <InlineData(Nothing, "black")>
    Public Sub CardTransactionColours(typ As String, expected As String)
        ' Typ "0" is blue and "1" is red; any other value, Nothing included, is black.
        Assert.Equal(expected, New KaretniTransakceBlazor With {.Typ = typ}.Barva)
    End Sub

    <Theory>
    <InlineData("Základní", 0.21, "Základní 21%")>
    <InlineData("Snížená", 0.105, "Snížená 10.5%")>
    <InlineData("Mimo", Nothing, "Mimo")>
    Public Sub VatRateLabels(name As String, rate As Double?, expected As String)
        ' A rate is shown after the name as percent, e.g. 0.21 gives "21%". Without a rate only
        ' the name is returned.
        Assert.Equal(expected, SazbyDPHprocBlazor.DejNazevSazby(name, CType(rate, Decimal?)))
    End Sub

    <Fact>
    Public Sub ReportRowsDeriveTheirFlags()
        Dim r As New DokladyLstBlazor With {.CisloDokladu = 5, .Kod = "ZAV", .Druh = "4", .DruhDokladuES = 53}
        ' With Druh "4" the row reports CisloDokladu as DokladZaverky; switching Druh to "1" gives
        ' Nothing.
        Assert.Equal(5, r.DokladZaverky)
        r.Druh = "1"
        Assert.Null(r.DokladZaverky)
        ' DruhDokladuES 53 gives the same colour as DruhDokladuESBlazor id "53", and a row without
        ' a type has no colour.
        Assert.Equal("#009900", r.Barva)
        Assert.Null(New DokladyLstBlazor().Barva)
        Assert.False(r.MaPodani)
        r.Podanis = {}
        ' MaPodani needs at least one entry; Nothing and an empty array both give False.
        Assert.False(r.MaPodani)
        r.Podanis = {7}
        Assert.True(r.MaPodani)
        ' ErrMena alone makes the balance an error.
        Assert.True(New ZustatekKnihyBlazor With {.ErrMena = True}.IsError)
        Assert.False(New ZustatekKnihyBlazor().IsError)
    End Sub

    <Theory>
    <InlineData(12.5, "12%")>
    <InlineData(Nothing, Nothing)>
    Public Sub PriceDeviationInPercent(odchylka As Double?, expected As String)
        ' The deviation is shown as a whole percent: 12.5 gives "12%", and Nothing stays Nothing.
        Assert.Equal(expected, New PorovnaniCenBlazor With {.Odchylka = CType(odchylka, Decimal?)}.OdchylkaProc)
    End Sub
End Class
