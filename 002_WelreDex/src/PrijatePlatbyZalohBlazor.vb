''' <summary>
''' Holds one record of nullable amounts, dates and identifiers on top of ApiDataBase, with Id and
''' RowVersion as plain auto-properties. PlatbaProDPH and VyuctovaniPlatby are the only non-nullable
''' numbers, so they read as zero until set. Summary returns Id, and assignments to Summary are
''' discarded.
''' </summary>
Public Class PrijatePlatbyZalohBlazor
    Inherits PridaTra.ApiDataBase


    Public Overrides Property Id As String

    Public Property PlatbaProDPH As Integer

    Public Property VyuctovaniPlatby As Long

    Public Property Vyuctovano As Decimal?

    Public Property BezDPH As Decimal?

    Public Property DPH As Decimal?

    Public Property VyseSazbyDPH As Byte?

    Public Property BezDPHm As Decimal?

    Public Property DPHm As Decimal?

    Public Property Firma As Int16?

    Public Property CisloZF As Integer?

    Public Property Castka As Decimal?

    Public Property Zaplaceno As Decimal?

    Public Property DatumPlatby As Date?

    Public Property DDPId As Long?

    Public Property MenaISO As String

    Public Overrides Property Summary As String
        Get
            Return Id
        End Get
        Set(value As String)

        End Set
    End Property


    Public Overrides Property RowVersion As String
End Class
