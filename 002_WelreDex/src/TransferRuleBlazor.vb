' Represents one transfer rule that links a source DruhDokladuES and Slozka to a target
' DruhDokladuES and Slozka, with the ids and their display names all held as strings. The two
' Barva properties and the ILogItem members are computed on each read from these fields, and their
' setters discard any assigned value. As an ILogItem it reports itself as dependent, whereas
' TransferRuleHeaderBlazor reports false.
Imports System.ComponentModel.DataAnnotations
Imports PridaTra

Public Class TransferRuleBlazor
    Inherits ApiDataBase
    Implements ILogItem
    Public Overrides Property Id As String
    Public Property RuleNr As Integer?
    <Required>
    <ToExport(Hide:=True)>
    Public Property TransferRuleHeader As String
    <Required>
    <ToExport(Hide:=True)>
    Public Property SourceDruhDokladuES As String
    <ToExport(Hide:=True)>
    Public Property SourceSlozka As String
    <Required>
    <ToExport(Hide:=True)>
    Public Property TargetDruhDokladuES As String
    <ToExport(Hide:=True)>
    Public Property TargetSlozka As String
    Public Property TransferRuleHeaderNazev As String
    Public Property SourceDruhDokladuESNazev As String
    Public Property SourceSlozkaNazev As String
    Public Property TargetDruhDokladuESNazev As String
    Public Property TargetSlozkaNazev As String
    <ToExport(Hide:=True)>
    Public Property SourceBarva As String
        Get
            ' CInt parses the stored id string: Nothing converts to 0 and non-numeric text throws
            ' InvalidCastException, so SourceDruhDokladuES must hold a number before this is read.
            Return DruhDokladuESBlazor.GetColorType(CInt(SourceDruhDokladuES))
        End Get
        Set(value As String)

        End Set
    End Property
    <ToExport(Hide:=True)>
    Public Property TargetBarva As String
        Get
            Return DruhDokladuESBlazor.GetColorType(CInt(TargetDruhDokladuES))
        End Get
        Set(value As String)

        End Set
    End Property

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
            Return "TransferRule"
        End Get
        Set(value As String)

        End Set
    End Property
    Public Property LogMessage As String Implements ILogItem.LogMessage
        Get
            ' Source names X and A with target names Y and B give "X(A) -> Y(B)"; a part that is
            ' Nothing concatenates as empty.
            Return Me.SourceDruhDokladuESNazev + "(" + Me.SourceSlozkaNazev + ") -> " + Me.TargetDruhDokladuESNazev + "(" + Me.TargetSlozkaNazev + ")"
        End Get
        Set(value As String)

        End Set
    End Property

    Public Property IsDependent As Boolean Implements ILogItem.IsDependent
        Get
            Return True
        End Get
        Set(value As Boolean)

        End Set
    End Property
#End Region

    Public Overrides Property Summary As String
        Get
            ' RuleNr 3 with header name H gives "H - 3"; a null RuleNr leaves "H - ".
            Return TransferRuleHeaderNazev & " - " & RuleNr
        End Get
        Set(value As String)

        End Set
    End Property

    Public Overrides Property RowVersion As String
End Class
