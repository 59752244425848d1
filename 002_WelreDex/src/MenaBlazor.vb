' Data class for one Mena row. KodISO is required, flagged as the key column for import and used
' as the summary. Its ILogItem side keys log entries by Id under the entity name "Mena", with no
' message and not dependent.
Imports System.ComponentModel.DataAnnotations
Imports PridaTra

Public Class MenaBlazor : Inherits ApiDataBase
    Implements ILogItem

    <ToImport(IsKeyColumn:=True)> <Required>
    Public Property KodISO As String
    Public Property Oznaceni As String
    ''' <summary>
    ''' These values are nullable, so a missing value stays Nothing rather than becoming zero. Kurs
    ''' is a Double, while Euro is a Decimal.
    ''' </summary>
    Public Property Euro As Decimal?
    Public Property KursZa As Short?
    Public Property MinMince As Integer?
    Public Property Kurs As Double?

    Public Overrides Property Id As String
    Public Overrides Property Summary As String
        Get
            Return Me.KodISO
        End Get
        Set(value As String)

        End Set
    End Property
    Public Overrides Property RowVersion As String

    Public Property EntityId As String Implements ILogItem.EntityId
        Get
            Return Me.Id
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
            Return Nothing
        End Get
        Set(value As String)

        End Set
    End Property

    Public Shadows Property IsDependent As Boolean Implements ILogItem.IsDependent
        Get
            Return False
        End Get
        Set(value As Boolean)

        End Set
    End Property

End Class
