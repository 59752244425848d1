Imports PridaTra

''' <summary>
''' Holds one document-to-product binding row; Barva and Summary are computed on each read from
''' other properties, and their setters discard any assigned value.
''' </summary>
Public Class DocumentBindingBlazor
    Inherits ApiDataBase
    Public Overrides Property Id As String
    Property PrimId As Integer?
    Property BindingType As String
    Property BindingTypeId As Integer?
    Property Document As Long?
    Property DocumentNr As Integer?
    Property DocumentType As Integer?
    Property DocumentDate As Date?
    Property ProductCode As String
    Property ProductName As String
    Property Quantity As Decimal?

    Property MU As String
    Property SourceQuantity As Decimal?
    Property DiffMU As Decimal?
    Property Barva As String
        Get
            ' Barva is Nothing when DocumentType holds no value.
            If Not DocumentType.HasValue Then Return Nothing
            ' Nothing is stored, so a later change to DocumentType shows up in the next read of
            ' Barva.
            Return DruhDokladuESBlazor.GetColorType(DocumentType.Value)
        End Get
        Set(value As String)

        End Set
    End Property

    Public Overrides Property RowVersion As String
    ''' <summary>
    ''' DocumentNr 12 with ProductCode "A1" gives "12 - A1"; assigning Summary has no effect.
    ''' </summary>
    Public Overrides Property Summary As String
        Get
            ' A Nothing part becomes empty text, so DocumentNr Nothing with ProductCode "A1" gives
            ' " - A1".
            Return $"{DocumentNr} - {ProductCode}"
        End Get
        Set(value As String)

        End Set
    End Property
End Class
