''' <summary>
''' Query parameters extending MyQueryParams with nullable numeric values and two Boolean flags.
''' </summary>
Public Class PolozkaPodaniQuery
	Inherits MyQueryParams

	Public Property TypPodani As Integer?

	Public Property Podani As Integer?

	Public Property PodaniReq As Boolean

	Public Property PPZ As Integer?

	Public Property Zamestananec As Long?

	Public Property ZamestananecReq As Boolean

End Class
