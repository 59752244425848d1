' Holds one imported document line and fills in the amounts the source left out. CalcVatIncl works
' from the VAT-inclusive Total and CalcVatExcl from the VAT-exclusive ExVat; each derives
' whichever of the VAT figures is missing and then calls CheckUnitPrice. CheckUnitPrice decides
' whether the unit price includes VAT, derives a missing unit price or quantity, records an
' ItemWarning for each derived property and finally sets IsValid. The read-only error properties
' flag source values that got no unit or tax group.
Imports System.ComponentModel.DataAnnotations

Namespace DocumentProductImport

    Public Class ItemRow

        Public Property SourceId As String
        Public Property SourceName As String
        Public Property SourceCode As String

        Public Property SourceTaxRate As String

        Public Property SerialNr As Integer
        Public Property ProductName As String
        Public Property ProductCode As String
        Public Property MUPId As Integer?

        Public Property DefaultMU As Boolean
        Public Property MUId As Short?
        Public Property TaxGroup As Integer?
        Public Property TaxGroupName As String

        Public ReadOnly Property MUName As String
            Get
                ' Falls back to "ks" when the row brought no unit name.
                Return If(Not IsNullString(UnitName), UnitName, "ks")
            End Get
        End Property
        Public ReadOnly Property MUIdErr As Object
            Get
                ' True when the row named a unit but no MUId was assigned to it; a row without a
                ' unit name never reports this. The result is a boxed Boolean.
                Return If(Not IsNullString(UnitName) And Not MUId.HasValue, True, False)
            End Get
        End Property
        Public ReadOnly Property TaxgroupErr As Object
            Get
                ' True when the source gave tax rate text but no TaxGroup was assigned for it.
                Return If(Not IsNullString(SourceTaxRate) And Not TaxGroup.HasValue, True, False)
            End Get
        End Property

        Public Property Quantity As Decimal?
        Public Property UnitPrice As Decimal?
        Public Property UnitPriceVatIncl As Boolean? = Nothing ' ak je nastavena napevno, doteraz nevyskytol sa pripad ze sa v csv zisti ze ma UnitPrice v inej mene

        Public Property UnitName As String

        Public Property Vat As Decimal?
        Public Property TaxRate As Decimal?
        Public Property ExVat As Decimal?
        Public Property Total As Decimal?

        ''' <summary>
        ''' Only CheckUnitPrice sets this, and it resets it to False before evaluating again.
        ''' </summary>
        Public Property IsValid As Boolean = False

        Public Property Warnings As IEnumerable(Of ItemWarning)

        ''' <summary>
        ''' Each step fills one missing member from the other two, so at most one gap among Total,
        ''' TaxRate and Vat is closed. With two gaps nothing is derived, and ExVat stays Nothing.
        ''' </summary>
        Public Sub CalcVatIncl()
            'odvodit Total
            If Total Is Nothing AndAlso (Not TaxRate Is Nothing AndAlso Not Vat Is Nothing) Then
                ' A zero rate would divide by zero, so Total stays Nothing. Example: Vat 20 at
                ' TaxRate 20 gives 20 + 20 / 0.2 = 120.
                If TaxRate <> 0 Then
                    Total = Math.Round(Vat.Value + (Vat.Value / (TaxRate.Value / 100)), 2)
                End If
            End If

            'odvodit TaxRate
            If Not Total Is Nothing AndAlso (TaxRate Is Nothing AndAlso Not Vat Is Nothing) Then
                If (Total.Value - Vat.Value) <> 0 Then
                    ' The ratio is rounded to two places before scaling, so the rate comes out as
                    ' a whole percent: Vat 10 on Total 119 gives 10 / 109 ≈ 0.0917, which rounds
                    ' to 0.09 and so 9.
                    TaxRate = Math.Round(Vat.Value / (Total.Value - Vat.Value), 2) * 100
                End If
            End If

            'odvodit Vat
            If Not Total Is Nothing AndAlso (Not TaxRate Is Nothing AndAlso Vat Is Nothing) Then
                ' Keeps the 1 + rate divisor from being zero. Example: Total 120 at TaxRate 20
                ' gives 120 − 120 / 1.2 = 20.
                If TaxRate <> -100 Then
                    Vat = Math.Round(Total.Value - (Total.Value / (1 + (TaxRate.Value / 100))), 2)
                End If
            End If

            'dopocitat bezDPH
            ExVat = Total - Vat

            ' Runs last because it compares and divides by Total and ExVat. The nullable
            ' subtraction above leaves ExVat Nothing if Total or Vat is still missing.
            CheckUnitPrice()
        End Sub
        ''' <summary>
        ''' Total is recomputed as ExVat + Vat at the end, and it stays Nothing if either one is
        ''' missing.
        ''' </summary>
        Public Sub CalcVatExcl()
            'odvodit bezDPH
            If ExVat Is Nothing AndAlso (Not TaxRate Is Nothing AndAlso Not Vat Is Nothing) Then
                If TaxRate.Value <> 0 Then
                    ' Example: Vat 20 at TaxRate 20 gives 20 / 0.2 = 100; a zero rate leaves ExVat
                    ' unset.
                    ExVat = Math.Round(Vat.Value / (TaxRate.Value / 100), 2)
                End If
            End If
            'odvodit tax rate
            If Not ExVat Is Nothing AndAlso (TaxRate Is Nothing AndAlso Not Vat Is Nothing) Then
                If ExVat <> 0 Then
                    ' Uses the same two-place rounding as CalcVatIncl, so Vat 20 on ExVat 100
                    ' gives 0.2, which becomes 20.
                    TaxRate = Math.Round(Vat.Value / ExVat.Value, 2) * 100
                End If
            End If
            'odvodit vat
            If Not ExVat Is Nothing AndAlso (Not TaxRate Is Nothing AndAlso Vat Is Nothing) Then
                ' e.g. ExVat 100 at TaxRate 20 gives 20, and at TaxRate 0 gives 0.
                Vat = Math.Round(ExVat.Value * (TaxRate.Value / 100), 2)
            End If
            'odvodit Total
            Total = ExVat + Vat

            CheckUnitPrice()
        End Sub

        ''' <summary>
        ''' Runs in three phases: classify or derive the unit price when a quantity is known, derive
        ''' a missing quantity from the unit price, then recompute IsValid. The last phase reads any
        ''' quantity set just before it.
        ''' </summary>
        Private Sub CheckUnitPrice()
            If UnitPrice IsNot Nothing And Quantity IsNot Nothing Then ' ak su definovane, dopocitat ich nemam
                If Total IsNot Nothing Then
                    ' If price times quantity matches Total, the price counts as VAT-inclusive.
                    ' The ExVat test below runs second, so if both match, False wins.
                    If IsSimilar(Math.Round(Me.UnitPrice.Value * Me.Quantity.Value, 2), Me.Total.Value, 2) Then
                        UnitPriceVatIncl = True
                    End If
                End If

                If ExVat.HasValue Then
                    If IsSimilar(Math.Round(Me.UnitPrice.Value * Me.Quantity.Value, 2), Me.ExVat.Value, 2) Then
                        UnitPriceVatIncl = False
                    End If
                End If
            End If
            ' ExVat is applied first and Total overrides it, so when both exist the derived price
            ' is VAT-inclusive. Example: Total 120 over Quantity 4 gives 30. A zero quantity
            ' derives nothing and adds no warning.
            If UnitPrice Is Nothing And Quantity IsNot Nothing And (Total IsNot Nothing Or ExVat IsNot Nothing) Then
                If (Quantity <> 0) Then
                    If ExVat IsNot Nothing Then
                        UnitPrice = Math.Round(Me.ExVat.Value / Me.Quantity.Value, 2)
                        UnitPriceVatIncl = False
                    End If
                    If Total IsNot Nothing Then
                        UnitPrice = Math.Round(Me.Total.Value / Me.Quantity.Value, 2)
                        UnitPriceVatIncl = True
                    End If
                    ' The warning carries only the property name, which marks UnitPrice as
                    ' computed rather than read.
                    Dim PriceWarning As New ItemWarning With {
                            .PropertyName = "UnitPrice"
                        }
                    ' If() supplies an empty list when there are no warnings yet, and the list is
                    ' rebuilt on each append.
                    Warnings = If(Warnings, New List(Of ItemWarning)).Append(PriceWarning).ToList()
                End If
            End If
            If Quantity Is Nothing Then
                Dim quan As Decimal? = Nothing
                Dim UnPrVatExcl As Decimal? = Nothing
                Dim q As Decimal? = Nothing
                Dim uv As Decimal? = Nothing
                If UnitPrice IsNot Nothing AndAlso UnitPrice <> 0 Then
                    If Total IsNot Nothing Then
                        ' A quantity is accepted only when the ratio rounds to a whole number.
                        ' Total 120 over UnitPrice 30 gives 4 with q 0, while 100 over 30 gives
                        ' 3.33 and is rejected.
                        quan = Math.Round(Total.Value / UnitPrice.Value, 2)
                        q = Math.Abs(Math.Round(quan.Value) - quan.Value)
                    End If
                    ' Checked second, so when both ratios are whole this one overrides the
                    ' Total-based quantity and marks the price as VAT-exclusive.
                    If ExVat IsNot Nothing Then
                        UnPrVatExcl = Math.Round(Me.ExVat.Value / Me.UnitPrice.Value, 2)
                        uv = Math.Abs(Math.Round(UnPrVatExcl.Value) - UnPrVatExcl.Value)
                    End If
                End If

                ' When UnitPrice is Nothing or zero, q and uv stay Nothing. The comparison then
                ' yields Nothing, which the If treats as false, so no quantity is set.
                If q = 0 Then
                    Quantity = quan
                    UnitPriceVatIncl = True
                End If
                If uv = 0 Then
                    Quantity = UnPrVatExcl
                    UnitPriceVatIncl = False
                End If
                If q = 0 Or uv = 0 Then
                    Dim UPWarning As New ItemWarning With {
                            .PropertyName = "Quantity"
                        }
                    Warnings = If(Warnings, New List(Of ItemWarning)).Append(UPWarning).ToList()
                End If
            End If
            'Validovat
            IsValid = False

            ' A row is valid when all three VAT figures are present. It is also valid with a
            ' nonzero quantity and a nonzero Total or ExVat, provided Vat and TaxRate are both
            ' missing.
            If Not ExVat Is Nothing AndAlso Not Vat Is Nothing AndAlso Not TaxRate Is Nothing Then
                IsValid = True
            End If
            If Quantity IsNot Nothing AndAlso Quantity <> 0 Then
                If Not Total Is Nothing AndAlso Vat Is Nothing AndAlso TaxRate Is Nothing Then
                    If Total <> 0 Then
                        IsValid = True
                    End If
                End If
                If Not ExVat Is Nothing AndAlso Vat Is Nothing AndAlso TaxRate Is Nothing Then
                    If ExVat <> 0 Then
                        IsValid = True
                    End If
                End If
            End If
        End Sub

    End Class

    Public Class ItemWarning

        Public Property PropertyName As String

        Public Property Message As String

    End Class

End Namespace
