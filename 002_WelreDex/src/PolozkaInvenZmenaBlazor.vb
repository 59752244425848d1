' Describes a change to an inventory item: each instance gets a new GUID string as its Id, and its
' Blazor entity name is fixed.
Imports PridaTra

Public Class PolozkaInvenZmenaBlazor
    Inherits EntityChange

    Public Overrides Property Id As String

    Public Property Produkt As String
    Public Property MernaJednotkaProduktu As String
    Public Property Umisteni As String
    Public Property Sarze As String

    Public Sub New()
        Id = Guid.NewGuid.ToString
    End Sub

    ''' <summary>
    ''' Assignments are discarded, so the reported name cannot be changed.
    ''' </summary>
    Public Overrides Property BlazorEntityName As String
        Get
            Return "PolozkaInventuryBlazor"
        End Get
        Set(ByVal value As String)
            'ignore
        End Set
    End Property

End Class
