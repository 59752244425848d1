' Stores the settings for one shop: ShopName, UrlAddress and ApiKey, each Required for
' DataAnnotations validation. Summary shows only ShopName, so the URL and key stay out of that
' text. The ILogItem members tie log entries to the record's own Id under the fixed name "Eshop",
' with no message and IsDependent False.
Imports System.ComponentModel.DataAnnotations
Imports PridaTra

Public Class EshopBlazor
    Inherits ApiDataBase
    Implements ILogItem

    Public Overrides Property Id As String

    <Required>
    Public Property ShopName As String

    <Required>
    Public Property UrlAddress As String

    <Required>
    Public Property ApiKey As String

    Public Overrides Property Summary As String
        Get
            ' No concatenation happens here, so a Nothing ShopName gives a Nothing Summary rather
            ' than an empty string.
            Return Me.ShopName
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
            Return "Eshop"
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
