' Holds one KaretniTerminal configuration: Nazev and Typ are Required, while TID, IPAdresa,
' CisloPortu, SecureString and TypNazev are optional. Summary labels the record by Nazev and TID.
' The ILogItem members log the record under its own Id with the fixed name "KaretniTerminal", no
' message and IsDependent False, and they discard assigned values.
Imports System.ComponentModel.DataAnnotations
Imports PridaTra

Public Class KaretniTerminalBlazor
    Inherits ApiDataBase
    Implements ILogItem

    Public Overrides Property Id As String

    <Required>
    Public Property Nazev As String

    Public Property TID As String

    <Required>
    Public Property Typ As String
    Public Property IPAdresa As String
    ''' <summary>
    ''' CisloPortu is Integer?, so a record can exist without a port. Readers need to check HasValue
    ''' before using it.
    ''' </summary>
    Public Property CisloPortu As Integer?
    Public Property SecureString As String
    Public Property TypNazev As String

    Public Overrides Property Summary As String
        Get
            ' With Nazev "T1" and no TID, the result is "T1 ()", because & treats Nothing as
            ' empty.
            Return Me.Nazev & " (" & Me.TID & ")"
        End Get
        Set(value As String)
        End Set
    End Property
    Public Overrides Property RowVersion As String

#Region "ILogItem"

    Public Property EntityId As String Implements PridaTra.ILogItem.EntityId
        Get
            Return Me.Id
        End Get
        Set(value As String)
        End Set
    End Property

    Public Property EntityName As String Implements PridaTra.ILogItem.EntityName
        Get
            Return "KaretniTerminal"
        End Get
        Set(value As String)
        End Set
    End Property

    Public Property LogMessage As String Implements PridaTra.ILogItem.LogMessage
        Get
            Return Nothing
        End Get
        Set(value As String)
        End Set
    End Property

    Public Property IsDependent As Boolean Implements PridaTra.ILogItem.IsDependent
        Get
            Return False
        End Get
        Set(value As Boolean)
        End Set
    End Property

#End Region

End Class
