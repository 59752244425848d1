' Describes a transfer rule header identified by Id and named by HeaderName, which also serves as
' its Summary. Its ILogItem members are fixed or derived on read, and assignments to them are
' ignored.
Imports PridaTra

Public Class TransferRuleHeaderBlazor
    Inherits ApiDataBase
    Implements ILogItem

    Public Overrides Property Id As String
    Public Property HeaderName As String

    Public Overrides Property Summary As String
        Get
            Return HeaderName
        End Get
        Set(value As String)

        End Set
    End Property
    Public Overrides Property RowVersion As String

#Region "ILogItem"
    Public Property EntityId As String Implements ILogItem.EntityId
        Get
            Return Me.Id
        End Get
        Set(value As String)

        End Set
    End Property
    Public Property EntityName As String Implements ILogItem.EntityName
        Get
            ' Uses the same entity name as TransferRuleBlazor, so log entries for both carry
            ' "TransferRule".
            Return "TransferRule"
        End Get
        Set(value As String)

        End Set
    End Property
    Public Property LogMessage As String Implements ILogItem.LogMessage
        Get
            ' No log message is produced for a header.
            Return Nothing
        End Get
        Set(value As String)

        End Set
    End Property

    Public Property IsDependent As Boolean Implements ILogItem.IsDependent
        Get
            Return False
        End Get
        Set(value As Boolean)

        End Set
    End Property
#End Region

End Class
