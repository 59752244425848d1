' Data class for a document header with print, lock and state fields and an optional number. It
' implements ILogItem with a fixed entity name and log message. Its summary comes from the number,
' or from Id when no number is set.
Imports PridaTra

Public Class DokladBlazor
    Inherits ApiDataBase
    Implements ILogItem

    Public Overrides Property Id As String

    Property Vytisteno As Boolean
    Property Zamek As Boolean
    Property StavD As Short?
    Property PocetPriloh As Short
    Property ZamekFU As Integer
    Property CisloDokladu As Integer?
    ''' <summary>
    ''' Falls back to Id when CisloDokladu has no value: Id "A1" gives "BezDokladuES(A1)", while
    ''' CisloDokladu 1042 gives "1042".
    ''' </summary>
    Overrides Property Summary As String
        Get
            Return If(Not CisloDokladu.HasValue, $"BezDokladuES({Id})", CStr(CisloDokladu.Value))
        End Get
        Set(value As String)

        End Set
    End Property
    Public Overrides Property RowVersion As String

    Public Property EntityId As String Implements ILogItem.EntityId
        Get
            Return Id
        End Get
        Set(value As String)

        End Set
    End Property

    Public Property EntityName As String Implements ILogItem.EntityName
        Get
            Return "DokladES"
        End Get
        Set(value As String)

        End Set
    End Property

    ''' <summary>
    ''' Always reports "header change", whatever is assigned.
    ''' </summary>
    Public Property LogMessage As String Implements ILogItem.LogMessage
        Get
            Return "header change"
        End Get
        Set(value As String)

        End Set
    End Property

    Public Overloads Property IsDependent As Boolean Implements ILogItem.IsDependent
        Get
            Return False
        End Get
        Set(value As Boolean)

        End Set
    End Property

End Class
