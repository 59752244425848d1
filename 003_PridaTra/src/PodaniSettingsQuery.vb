''' <summary>
''' Parameters in the SubmissionSettings namespace that take a PodaniId, a TypPodani, GetDruh and
''' GetCorrection flags, and an optional EnumId and DruhKOprave.
''' </summary>
Public Class PodaniSettingsQuery
    Inherits MyQueryParams
    Public Sub New()
        QueryNamespace = NameOf(SubmissionSettings)
    End Sub

    Public Property PodaniId As Integer?
    Public Property TypPodani As Integer
    Public Property GetDruh As Boolean
    Public Property GetCorrection As Boolean
    Public Property EnumId As Integer?
    Public Property DruhKOprave As Integer?
End Class
