' Records the closing of a cash register for one folder, where the date, amount and folder key are
' required. Its ILogItem members file the log entry under the folder rather than under the closing
' itself. Unlike the other data classes here, it inherits EntityChange and overrides
' BlazorEntityName.
Imports PridaTra
Public Class UzaverkaPokladnyBlazor
    Inherits EntityChange
    Implements ILogItem

    Public Overrides Property Id As String
    <ComponentModel.DataAnnotations.Required>
    Public Property Datum As Date?
    <ComponentModel.DataAnnotations.Required>
    Public Property Castka As Decimal?
    <ComponentModel.DataAnnotations.Required>
    Public Property Slozka As String
    Public Property SlozkaNazev As String
    Public Property MenaNazev As String
    ''' <summary>
    ''' Summary joins the folder name and the date, formatted as d.M.yyyy without a time, using " -
    ''' " as the separator.
    ''' </summary>
    Public Overrides Property Summary As String
        Get
            Return Me.SlozkaNazev & " - " & String.Format("{0:d.M.yyyy}", Me.Datum)
        End Get
        Set(value As String)
        End Set
    End Property

    Public Overrides Property RowVersion As String
    ''' <summary>
    ''' EntityId returns the folder key Slozka, not Id, and EntityName returns "Slozka", the same
    ''' name SlozkaBlazor reports. Together they log the closing against its folder.
    ''' </summary>
    Property EntityId As String Implements ILogItem.EntityId
        Get
            Return Me.Slozka
        End Get
        Set(value As String)
        End Set
    End Property
    Property EntityName As String Implements ILogItem.EntityName
        Get
            Return "Slozka"
        End Get
        Set(value As String)
        End Set
    End Property
    Public Overloads Property LogMessage As String Implements ILogItem.LogMessage
        Get
            ' LogMessage includes seconds, unlike Summary, so two closings on the same day can be
            ' told apart in the log.
            Return "Folder closure: " & String.Format("{0:d.M.yyyy HH:mm:ss}", Me.Datum)
        End Get
        Set(value As String)
        End Set
    End Property


    ''' <summary>
    ''' IsDependent returns True, which marks this entry as dependent, the reverse of SlozkaBlazor
    ''' and UcetniObdobiBlazor.
    ''' </summary>
    Property IsDependent As Boolean Implements ILogItem.IsDependent
        Get
            Return True
        End Get
        Set(value As Boolean)
        End Set
    End Property
    Public Property VytistenyDokument As String
    ''' <summary>
    ''' GetType returns the runtime type even when called through MyBase. The result is therefore
    ''' "UzaverkaPokladnyBlazor", or the name of a derived class.
    ''' </summary>
    Public Overrides Property BlazorEntityName As String
        Get
            Return MyBase.GetType.Name
        End Get
        Set(value As String)
        End Set
    End Property

End Class
