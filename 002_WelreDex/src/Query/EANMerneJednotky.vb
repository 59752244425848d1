' Query parameters holding Produkt and MernaJednotkaProduktu, both Integers that default to 0 when
' unset.
Namespace Query
Public Class EANMerneJednotky
    Inherits PridaTra.MyQueryParams


    Public Property Produkt As Integer

    Public Property MernaJednotkaProduktu As Integer

End Class

End Namespace
