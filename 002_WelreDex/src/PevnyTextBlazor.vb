' Data object for a text record with required Text and Druh, built on ApiDataBase and also serving
' as an ILogItem. Summary and every ILogItem member are computed from other fields or constants,
' and their setters discard whatever is assigned.
Imports System.ComponentModel.DataAnnotations
Imports PridaTra

Public Class PevnyTextBlazor
    Inherits PridaTra.ApiDataBase
    Implements PridaTra.ILogItem
    Public Overrides Property Id As String

    <Required>
    Public Property Text As String

    <Required>
    Public Property Druh As String

    Public Property DruhNazev As String

    Public Overrides Property Summary As String
        Get
            If Text Is Nothing Then
                Return Nothing

            ElseIf Text.Length < 100 Then
                Return Text
            Else
                ' Texts of 100 characters or more are cut to their first 99, so a 150-character
                ' text yields 99 characters while a 99-character text is returned whole.
                Return Text.Substring(0, 99)
            End If
        End Get
        Set(value As String)
        End Set
    End Property

    Public Overrides Property RowVersion As String

    ''' <summary>
    ''' Mirrors Id, and writes are ignored, so the logged identity changes only through Id.
    ''' </summary>
    Public Property EntityId As String Implements ILogItem.EntityId
        Get
            Return Id
        End Get
        Set(value As String)
        End Set
    End Property

    Public Property EntityName As String Implements ILogItem.EntityName
        Get
            Return "PevnyText"
        End Get
        Set(value As String)
        End Set
    End Property

    Public Property LogMessage As String Implements ILogItem.LogMessage
        Get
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
End Class
