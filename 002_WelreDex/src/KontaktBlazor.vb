' Data class for one Kontakt row, holding address and contact fields. The *Nazev properties sit
' beside the Adresa, Zeme and Druh values, which are hidden for export. Its ILogItem side files
' log entries under the Adresa value with the entity name "Adresa", marks them dependent and
' builds the message from Nazev. The setters of the computed properties discard assigned values.
Imports System.ComponentModel.DataAnnotations
Imports PridaTra


Public Class KontaktBlazor
    Inherits ApiDataBase
    Implements ILogItem

    Public Overrides Property Id As String
    <Required>
    Public Property Nazev As String
    Public Property Pozice As String
    ''' <summary>
    ''' EmailAddress checks format only when DataAnnotations validation runs; a Nothing value
    ''' passes, and Required is not set here.
    ''' </summary>
    <EmailAddress>
    Public Property Email As String
    Public Property Ulice As String
    Public Property CisloPopisne As String
    Public Property Mesto As String
    Public Property Oblast As String
    Public Property PSC As String
    Public Property Telefon As String
    Public Property WWW As String
    Public Property Kategorie As String
    Public Property Vychozi As Boolean
    Public Property Poznamka As String
    Public Property Titul As String
    Public Property DruhNazev As String
    Public Property AdresaNazev As String
    Public Property ZemeNazev As String

    <ToExport(Hide:=True)>
    Public Property Adresa As String
    <ToExport(Hide:=True)>
    Public Property Zeme As String
    <ToExport(Hide:=True)>
    Public Property Druh As String
    Public Overrides Property RowVersion As String

    ''' <summary>
    ''' Returns the first of Nazev, Email and Pozice that IsNullString does not flag, and otherwise
    ''' returns AdresaNazev without any check, so the result can still be empty. For example, a
    ''' flagged Nazev with Email set yields the Email.
    ''' </summary>
    Public Overrides Property Summary As String
        Get
            If Not IsNullString(Me.Nazev) Then
                Return Me.Nazev
            ElseIf Not IsNullString(Me.Email) Then
                Return Me.Email
            ElseIf Not IsNullString(Me.Pozice) Then
                Return Me.Pozice
            Else
                Return Me.AdresaNazev
            End If
        End Get
        Set(value As String)

        End Set
    End Property

    Public Property EntityId As String Implements ILogItem.EntityId
        Get
            Return Me.Adresa
        End Get
        Set(value As String)

        End Set
    End Property

    Public Property EntityName As String Implements ILogItem.EntityName
        Get
            Return "Adresa"
        End Get
        Set(value As String)

        End Set
    End Property

    ''' <summary>
    ''' VB's &amp; treats Nothing as an empty string, so a missing Nazev gives just "contact: ".
    ''' </summary>
    Public Property LogMessage As String Implements ILogItem.LogMessage
        Get
            Return "contact: " & Me.Nazev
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
