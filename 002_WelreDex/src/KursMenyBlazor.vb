' Data class for one KursMeny row, holding a Kurs for each Datum. As an ILogItem it files log
' entries under its Mena value with the entity name "Mena", the same entity name MenaBlazor uses,
' and marks them dependent.
Imports PridaTra

Public Class KursMenyBlazor
    Inherits ApiDataBase
    Implements ILogItem

    Public Property Mena As String
    Public Property Datum As Date
    Public Property Kurs As Decimal
    Public Property KursZa As Short?
    Public Property MenaISO As String

    Public Overrides Property Id As String
    Public Overrides Property Summary As String
        Get
            ' Joining a Date with & uses current-culture conversion, so the text varies by culture
            ' and leaves out the time only when it is midnight.
            Return Me.MenaISO & " " & Me.Datum
        End Get
        Set(value As String)

        End Set
    End Property
    Public Overrides Property RowVersion As String

    Public Property EntityId As String Implements ILogItem.EntityId
        Get
            Return Me.Mena
        End Get
        Set(value As String)

        End Set
    End Property

    Public Property EntityName As String Implements ILogItem.EntityName
        Get
            Return "Mena"
        End Get
        Set(value As String)

        End Set
    End Property

    Public Property LogMessage As String Implements ILogItem.LogMessage
        Get
            ' The fixed format d.M.yyyy does not pad the day or month and does not depend on
            ' culture, unlike Summary.
            Return "exchange rate: " & Me.Datum.ToString("d.M.yyyy")
        End Get
        Set(value As String)

        End Set
    End Property

    Public Shadows Property IsDependent As Boolean Implements ILogItem.IsDependent
        Get
            Return True
        End Get
        Set(value As Boolean)

        End Set
    End Property
End Class
