Imports PridaTra


''' <summary>
''' Reading or writing Id, Summary or RowVersion throws NotImplementedException. Nothing may touch
''' these members on an instance.
''' </summary>
Public Class UzaverkaUmisteniBlazor
    Inherits ApiDataBase
    Public Overrides Property Id As String
        Get
            Throw New NotImplementedException()
        End Get
        Set
            Throw New NotImplementedException()
        End Set
    End Property

    Public Overrides Property Summary As String
        Get
            Throw New NotImplementedException()
        End Get
        Set
            Throw New NotImplementedException()
        End Set
    End Property

    Public Overrides Property RowVersion As String
        Get
            Throw New NotImplementedException()
        End Get
        Set
            Throw New NotImplementedException()
        End Set
    End Property
End Class
