Imports PridaTra

Namespace Query
    ''' <summary>
    ''' Pairs a group identifier with a group kind. GroupType is a plain Integer, and the nested
    ''' TypeOfGroup enum lists named values for it.
    ''' </summary>
    Public Class ProductToGroupQuery
        Inherits MyQueryParams

        ''' <summary>
        ''' A String, so it may be Nothing or empty, and it is neither converted nor checked.
        ''' </summary>
        Private _GroupId As String
        ''' <summary>
        ''' Defaults to 0, which equals TypeOfGroup.Skupina, so an unassigned instance reads as that
        ''' kind.
        ''' </summary>
        Private _GroupType As Integer

        Public Property GroupId() As String
            Get
                Return _GroupId
            End Get
            Set(value As String)
                _GroupId = value
            End Set
        End Property

        ''' <summary>
        ''' Typed as Integer rather than TypeOfGroup, so any Integer is accepted. For example,
        ''' assigning CInt(TypeOfGroup.ElektroOdpad) stores 1.
        ''' </summary>
        Public Property GroupType() As Integer
            Get
                Return _GroupType
            End Get
            Set(value As Integer)
                _GroupType = value
            End Set
        End Property

        Public Enum TypeOfGroup
            Skupina = 0
            ElektroOdpad = 1
        End Enum
    End Class
End Namespace
