''' <summary>
''' Tests record types through their shared members. Summary names a record, and ILogItem supplies
''' the change-log key, entity name, dependency flag and message. AdresaBlazor is created from and
''' updated by AresBlazor, and SetComboDetail adds its detail lines. The theory data pair each
''' record with the text it must produce, so a new record type or format change means a new row
''' here.
''' </summary>
Public Class RecordTests
    ''' <summary>
    ''' Dates in the expected text are printed as day.month.year without leading zeros, e.g.
    ''' "5.3.2024".
    ''' </summary>
    Private Shared ReadOnly Day As New Date(2024, 3, 5)

    ''' <summary>
    ''' Notable formats: the customs code 8471300000 is split 3-3-4 with a leading space. A
    ''' DokladBlazor without a number falls back to "BezDokladuES(Id)". KartaUmisteni drops the
    ''' batch part when SarzeOznaceni is missing. Kontakt prefers Email and uses AdresaNazev when
    ''' Nazev is blank. Trailing spaces in Oznaceni are trimmed, and ZamekBlazor puts a space before
    ''' the year ("5.3. 2024") and shows only the name when Datum is missing.
    ''' </summary>
    Public Shared ReadOnly Property Summaries As New TheoryData(Of ApiDataBase, String) From {
        {New AdresaBlazor With {.Nazev = "Alfa", .Dic = "CZ1"}, "Alfa CZ1"},
        {New AdresaProduktuBlazor With {.Kod = "K1", .AdresaNazev = "Alfa", .ProduktKod = "P1"}, "K1 - Alfa (P1)"},
        {New AtributHodnotaProduktBlazor With {.ProduktKod = "P1", .AtributNazev = "Barva", .AtributHodnotaNazev = "modrá"}, "P1 - Barva (modrá)"},
        {New CelniSazebnikBlazor With {.Kod = 8471300000D, .Nazev = "Notebooky"}, " 847 130 0000 - Notebooky"},
        {New CenaProduktuBlazor With {.ProduktKod = "P1", .CenikNazev = "PC"}, "P1 - PC"},
        {New DokladBlazor With {.CisloDokladu = 17}, "17"},
        {New DokladBlazor With {.Id = "x"}, "BezDokladuES(x)"},
        {New DokladESBlazor With {.CisloDokladu = 125, .DruhDokladuESNazev = "FV"}, "125 (FV)"},
        {New DruhDokladuESBlazor With {.Nazev = "Pokladna", .Kod = "P"}, "Pokladna (P)"},
        {New EANBlazor With {.EAN1 = "859", .MernaJednotkaNazev = "ks", .ProduktKod = "P1"}, "859 - ks (P1)"},
        {New KartaUmisteniBlazor With {.SarzeOznaceni = "B1", .UmisteniOznaceni = "A3"}, "batch: B1, loc.: A3"},
        {New KartaUmisteniBlazor With {.UmisteniOznaceni = "A3"}, "loc.: A3"},
        {New KontaktBlazor With {.Email = "a@b.cz", .Pozice = "CEO"}, "a@b.cz"},
        {New KontaktBlazor With {.Nazev = " ", .AdresaNazev = "Alfa"}, "Alfa"},
        {New PohybSkladuBlazor With {.SarzeNazev = "B1", .UmisteniNazev = "A3"}, "B1 A3"},
        {New PolozkaDokladuODBlazor With {.ProduktKod = "P1", .CisloDokladu = 9}, "P1 (9)"},
        {New PredmetPlneniBlazor With {.Oznaceni = "A  ", .Nazev = "Zboží"}, "A - Zboží"},
        {New SarzeBlazor With {.Oznaceni = "S1 ", .Expirace = Day}, "S1 (5.3.2024)"},
        {New SazbyDPHprocBlazor With {.VyseSazbyDPHNazev = "Snížená", .Sazba = 0.12D}, "Snížená 12%"},
        {New StrediskoBlazor With {.Oznaceni = 12, .Nazev = "Výroba"}, "12 - Výroba"},
        {New TransferRuleBlazor With {.TransferRuleHeaderNazev = "H", .RuleNr = 2}, "H - 2"},
        {New UmisteniBlazor With {.Oznaceni = "A1  ", .SkladNazev = "Hlavní"}, "A1 (Hlavní)"},
        {New UzaverkaPokladnyBlazor With {.SlozkaNazev = "Pokladna", .Datum = Day}, "Pokladna - 5.3.2024"},
        {New ZamekBlazor With {.Nazev = "Zámek", .Datum = Day}, "Zámek - 5.3. 2024"},
        {New ZamekBlazor With {.Nazev = "Zámek"}, "Zámek"}
    }

    <Theory>
    <MemberData(NameOf(Summaries))>
    Public Sub SummaryNamesTheRecord(record As ApiDataBase, expected As String)
        ' Summary is read through the ApiDataBase type, so each record must give its text from
        ' that member.
        Assert.Equal(expected, record.Summary)
    End Sub

    ' Dependent records log under their parent's key; the others under their own Id.
    <Theory>
    <InlineData(GetType(AdresaBlazor), "Id", "Adresa", False)>
    <InlineData(GetType(AdresaProduktuBlazor), "Produkt", "Produkt", True)>
    <InlineData(GetType(AtributBlazor), "Id", "Atribut", False)>
    <InlineData(GetType(AtributHodnotaBlazor), "Atribut", "Atribut", True)>
    <InlineData(GetType(AtributHodnotaProduktBlazor), "Produkt", "Produkt", True)>
    <InlineData(GetType(BankovniUcetBlazor), "Adresa", "Adresa", True)>
    <InlineData(GetType(CenaProduktuBlazor), "Produkt", "Produkt", True)>
    <InlineData(GetType(CenikBlazor), "Id", "Cenik", False)>
    <InlineData(GetType(CinnostBlazor), "Id", "Cinnost", False)>
    <InlineData(GetType(DPHdokladuBlazor), "Doklad", "DokladES", True)>
    <InlineData(GetType(DodatecneNakladyBlazor), "Id", "DodatecneNaklady", False)>
    <InlineData(GetType(DokladBlazor), "Id", "DokladES", False)>
    <InlineData(GetType(DokladESBlazor), "Id", "DokladES", False)>
    <InlineData(GetType(DruhPohybuBlazor), "Id", "DruhPohybu", False)>
    <InlineData(GetType(EANBlazor), "Produkt", "Produkt", True)>
    <InlineData(GetType(ElektroOdpadBlazor), "Id", "EletroOdpad", False)>
    <InlineData(GetType(EshopBlazor), "Id", "Eshop", False)>
    <InlineData(GetType(KaretniTerminalBlazor), "Id", "KaretniTerminal", False)>
    <InlineData(GetType(KaretniTransakceBlazor), "Doklad", "DokladES", True)>
    <InlineData(GetType(KatalogBlazor), "Id", "Katalog", False)>
    <InlineData(GetType(KontaktBlazor), "Adresa", "Adresa", True)>
    <InlineData(GetType(KursMenyBlazor), "Mena", "Mena", True)>
    <InlineData(GetType(MenaBlazor), "Id", "Mena", False)>
    <InlineData(GetType(MenaSlozkyBlazor), "Slozka", "Slozka", True)>
    <InlineData(GetType(MernaJednotkaBlazor), "Id", "MernaJednotka", True)>
    <InlineData(GetType(MernaJednotkaProduktuBlazor), "Produkt", "Produkt", True)>
    <InlineData(GetType(PevnyTextBlazor), "Id", "PevnyText", False)>
    <InlineData(GetType(PolozkaDokladuODBlazor), "Doklad", "DokladES", True)>
    <InlineData(GetType(PolozkaInventuryBlazor), "Doklad", "DokladES", True)>
    <InlineData(GetType(ProduktBlazor), "Id", "Produkt", False)>
    <InlineData(GetType(SarzeBlazor), "Id", "Sarze", False)>
    <InlineData(GetType(SazbaSpotrebniDaneBlazor), "Id", "SazbaSpotrebniDane", False)>
    <InlineData(GetType(SkladBlazor), "Id", "Sklad", False)>
    <InlineData(GetType(SkupinaBlazor), "Id", "Skupina", False)>
    <InlineData(GetType(SkupinaSkladuBlazor), "Id", "SkupinaSkladu", False)>
    <InlineData(GetType(Slozka2Blazor), "Id", "Slozka", False)>
    <InlineData(GetType(SlozkaBlazor), "Id", "Slozka", False)>
    <InlineData(GetType(StrediskoBlazor), "Id", "Stredisko", False)>
    <InlineData(GetType(TransferRuleBlazor), "Id", "TransferRule", True)>
    <InlineData(GetType(TransferRuleHeaderBlazor), "Id", "TransferRule", False)>
    <InlineData(GetType(UcetniObdobiBlazor), "Id", "UcetniObdobi", False)>
    <InlineData(GetType(UmisteniBlazor), "Sklad", "Sklad", True)>
    <InlineData(GetType(UzaverkaBlazor), "Id", "Uzaverka", False)>
    <InlineData(GetType(UzaverkaPokladnyBlazor), "Slozka", "Slozka", True)>
    <InlineData(GetType(ZakazkaBlazor), "Id", "Zakazka", False)>
    Public Sub ChangeLogIdentity(type As Type, keyProperty As String, entityName As String, dependent As Boolean)
        ' Each type must implement ILogItem, or the cast fails.
        Dim item = CType(Activator.CreateInstance(type), ILogItem)
        Dim key = type.GetProperty(keyProperty)
        Dim keyType = If(Nullable.GetUnderlyingType(key.PropertyType), key.PropertyType)
        ' "42" is converted to the key property's own type after unwrapping Nullable, so numeric
        ' and string keys both read back as the EntityId "42".
        key.SetValue(item, Convert.ChangeType("42", keyType))
        Assert.Equal("42", item.EntityId)
        ' Names need not match the class: DokladBlazor logs as "DokladES", Slozka2Blazor as
        ' "Slozka", and TransferRuleHeaderBlazor shares "TransferRule".
        Assert.Equal(entityName, item.EntityName)
        Assert.Equal(dependent, item.IsDependent)
    End Sub

    ''' <summary>
    ''' CenaProduktu without PlatiDo shows "?" as the end date, and UzaverkaPokladny includes the
    ''' time ("14:30:00" from 14.5 hours). DokladBlazor always logs "header change", and
    ''' AdresaBlazor has no message (Nothing).
    ''' </summary>
    Public Shared ReadOnly Property LogMessages As New TheoryData(Of ILogItem, String) From {
        {New AtributHodnotaBlazor With {.Nazev = "modrá"}, "value: modrá"},
        {New AtributHodnotaProduktBlazor With {.AtributNazev = "Barva", .AtributHodnotaNazev = "modrá"}, "atributte: Barva (modrá)"},
        {New BankovniUcetBlazor With {.Oznaceni = "Hlavní"}, "Hlavní"},
        {New CenaProduktuBlazor With {.CenikNazev = "PC", .DatumPlatnosti = Day, .PlatiDo = New Date(2024, 12, 31)}, "PC (5.3.2024 - 31.12.2024)"},
        {New CenaProduktuBlazor With {.CenikNazev = "PC", .DatumPlatnosti = Day}, "PC (5.3.2024 - ?)"},
        {New DPHdokladuBlazor With {.VyseSazbyDPHoznaceni = "21"}, "rate: 21"},
        {New DokladBlazor, "header change"},
        {New EANBlazor With {.MernaJednotkaNazev = "ks"}, "ean: ks"},
        {New KaretniTransakceBlazor With {.AppLabel = "VISA", .PAN = "****1234"}, "card VISA ****1234"},
        {New KontaktBlazor With {.Nazev = "Jan"}, "contact: Jan"},
        {New KursMenyBlazor With {.Datum = Day}, "exchange rate: 5.3.2024"},
        {New MenaSlozkyBlazor With {.MenaNazev = "EUR"}, "currency: EUR"},
        {New MernaJednotkaProduktuBlazor With {.MernaJednotkaNazev = "ks"}, "measure unit: ks"},
        {New PolozkaDokladuODBlazor With {.ProduktKod = "P1"}, "product: P1"},
        {New PolozkaInventuryBlazor With {.ProduktKod = "P1"}, "product: P1"},
        {New TransferRuleBlazor With {.SourceDruhDokladuESNazev = "FV", .SourceSlozkaNazev = "A", .TargetDruhDokladuESNazev = "DL", .TargetSlozkaNazev = "B"}, "FV(A) -> DL(B)"},
        {New UmisteniBlazor With {.Oznaceni = "A1"}, "location: A1"},
        {New UzaverkaPokladnyBlazor With {.Datum = Day.AddHours(14.5)}, "Folder closure: 5.3.2024 14:30:00"},
        {New AdresaBlazor, Nothing}
    }

    <Theory>
    <MemberData(NameOf(LogMessages))>
    Public Sub LogMessageDescribesTheChange(item As ILogItem, expected As String)
        Assert.Equal(expected, item.LogMessage)
    End Sub

    ''' <summary>
    ''' A fresh, fully filled record on every call, so UpdateOverwritesOnlyTheRegistryFields can
    ''' clear DIC without affecting the other tests.
    ''' </summary>
    Private Shared Function Ares() As AresBlazor
        Return New AresBlazor With {.ICO = 12345678, .DIC = "CZ12345678", .Nazev = "Alfa s.r.o.", .Ulice = "Dlouhá",
            .CisloPopisne = 12, .CisloOrientacni = "3a", .Mesto = "Praha", .Oblast = "Praha", .PSC = "11000", .JePlatceDPH = True}
    End Function

    <Fact>
    Public Sub AddressIsCreatedFromAres()
        ' Create copies each registry field: the numeric ICO becomes the string Ico, CisloPopisne
        ' stays numeric in CisloPop, JePlatceDPH becomes PlatceDPH, and DatumAres is stamped.
        Dim a = AdresaBlazor.Create(Ares())
        Assert.Equal({"12345678", "CZ12345678", "Alfa s.r.o.", "Dlouhá", "3a", "Praha", "Praha", "11000"},
                     {a.Ico, a.Dic, a.Nazev, a.JmenoUlice, a.CisloOri, a.Mesto, a.Oblast, a.PSC})
        Assert.Equal(12, a.CisloPop)
        Assert.True(a.PlatceDPH)
        Assert.True(a.DatumAres.HasValue)
    End Sub

    <Fact>
    Public Sub UpdateOverwritesOnlyTheRegistryFields()
        Dim a As New AdresaBlazor With {.Email = "a@b.cz", .Slozka = "S1", .Dic = "CZ999"}
        Dim r = Ares()
        r.DIC = Nothing
        ' Update copies the registry fields even when they are Nothing, so Dic "CZ999" is cleared,
        ' while Email and Slozka stay.
        a.Update(r)
        Assert.Null(a.Dic)
        Assert.Equal("Alfa s.r.o.", a.Nazev)
        Assert.Equal({"a@b.cz", "S1"}, {a.Email, a.Slozka})
    End Sub

    <Fact>
    Public Sub AddressFromNoAresIsRefused()
        ' Both Create and Update reject Nothing with ArgumentNullException.
        Assert.Throws(Of ArgumentNullException)(Function() AdresaBlazor.Create(Nothing))
        Assert.Throws(Of ArgumentNullException)(Sub() Call New AdresaBlazor().Update(Nothing))
    End Sub

    ' DIČ wins over IČ; street, city and PSC always follow.
    <Theory>
    <InlineData("CZ1", "1", "DIČ:CZ1")>
    <InlineData(Nothing, "1", "IČ:1")>
    <InlineData(" ", Nothing, Nothing)>
    Public Sub ComboDetailLines(dic As String, ico As String, taxLine As String)
        Dim lst As New List(Of String)
        ' SetComboDetail adds to the list it is given. A whitespace-only DIČ counts as missing,
        ' and with no IČ either no tax line is written.
        Call New AdresaBlazor With {.Dic = dic, .Ico = ico, .Ulice = "U", .Mesto = "M", .PSC = "P"}.SetComboDetail(lst)
        Assert.Equal(If(taxLine Is Nothing, {"U", "M", "P"}, {taxLine, "U", "M", "P"}), lst)
    End Sub
End Class
