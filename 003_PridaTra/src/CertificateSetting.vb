''' <summary>
''' Ties a blob certificate type to a named parameter. Summary returns ParameterName and ignores
''' assignments, while Id and RowVersion override the base properties.
''' </summary>
Public Class CertificateSetting
    Inherits ApiDataBase
    Public Overrides Property Id As String
    Public Property CertificateType As BlobFile.BlobType
    Public Property ParameterName As String
    Public Property ParameterId As String
    Public Overrides Property Summary As String
        Get
            Return Me.ParameterName
        End Get
        Set(value As String)
        End Set
    End Property
    Public Overrides Property RowVersion As String

End Class
