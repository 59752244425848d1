' Extends MySQLParams with Firma and an optional Int64 Ident. CilSlozka and DruhFaktury are marked
' ToExport SQLIgnore. Firma and DruhFaktury are non-nullable and default to 0.
Imports System.ComponentModel.DataAnnotations
Imports PridaTra

Namespace Query
    Public Class NevyuctovanePlatbyQuery
        Inherits MySQLParams

        Property Firma As Integer
        <ToExport(SQLIgnore:=True)>
        Property CilSlozka As Integer?
        <ToExport(SQLIgnore:=True)>
        Property DruhFaktury As Integer
        Property Ident As Int64?
    End Class
End Namespace
