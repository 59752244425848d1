' Describes a period with a required number, a required start date, a required end date and a lock
' flag. It takes part in logging as entity "UcetniObdobi", keyed by its own Id.
Imports PridaTra

Public Class UcetniObdobiBlazor
    Inherits ApiDataBase
    Implements ILogItem

    Public Overrides Property Id As String
    <ComponentModel.DataAnnotations.Required>
    Public Property Oznaceni As Short
    Public Property Nazev As String
    <ComponentModel.DataAnnotations.Required>
    Public Property ObdobiOd As Date
    <ComponentModel.DataAnnotations.Required>
    Public Property ObdobiDo As Date
    Public Property Zamek As Boolean
    ''' <summary>
    ''' Oznaceni is a Short and is converted to String implicitly on return, so 7 becomes "7".
    ''' Values assigned to Summary are discarded.
    ''' </summary>
    Public Overrides Property Summary As String
        Get
            Return Me.Oznaceni
        End Get
        Set(value As String)
        End Set
    End Property
    Public Overrides Property RowVersion As String
    Property EntityId As String Implements ILogItem.EntityId
        Get
            Return Me.Id
        End Get
        Set(value As String)
        End Set
    End Property
    Property EntityName As String Implements ILogItem.EntityName
        Get
            Return "UcetniObdobi"
        End Get
        Set(value As String)
        End Set
    End Property
    ''' <summary>
    ''' LogMessage returns Nothing, and IsDependent below returns False. Log entries for this type
    ''' therefore carry no extra text and are not flagged as dependent.
    ''' </summary>
    Public Overloads Property LogMessage As String Implements ILogItem.LogMessage
        Get
            Return Nothing
        End Get
        Set(value As String)
        End Set
    End Property

    Property IsDependent As Boolean Implements ILogItem.IsDependent
        Get
            Return False
        End Get
        Set(value As Boolean)
        End Set
    End Property
End Class
