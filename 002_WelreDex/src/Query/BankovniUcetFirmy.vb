' Query parameters that add nothing beyond those inherited from MyQueryParams.
Imports PridaTra

Namespace Query
Public Class BankovniUcetFirmy
    Inherits MyQueryParams


End Class
End Namespace
