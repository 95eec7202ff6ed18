' Turns grid cell values into Decimal without throwing. Null, DBNull, blank or unreadable values
' become 0, and Booleans become 1 or 0. Text is tried as an invariant number, then as a
' current-culture number, then as a Boolean. Number reads one cell from a view and passes it
' through ToNumber.
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Grid

''' <summary>
''' قراءة موحدة لقيم خلايا شبكات DevExpress.
''' </summary>
Friend NotInheritable Class SilaGridCellValue

    ''' <summary>
    ''' The constructor is private because the class only has shared members.
    ''' </summary>
    Private Sub New()
    End Sub

    Friend Shared Function ToNumber(value As Object) As Decimal
        If value Is Nothing OrElse value Is DBNull.Value Then
            Return 0D
        End If

        If TypeOf value Is Boolean Then
            Return If(CBool(value), 1D, 0D)
        End If

        ' Strings are left out here so they take the trimmed text path below. A failed conversion,
        ' such as an overflowing Double, returns 0.
        If TypeOf value Is IConvertible AndAlso Not TypeOf value Is String Then
            Try
                Return Convert.ToDecimal(value, Globalization.CultureInfo.InvariantCulture)
            Catch
                Return 0D
            End Try
        End If

        Dim text As String = Convert.ToString(value, Globalization.CultureInfo.InvariantCulture).Trim()
        If text = String.Empty Then
            Return 0D
        End If

        Dim parsed As Decimal
        ' With NumberStyles.Any, "1,234.5" gives 1234.5 under the invariant culture. The current
        ' culture is tried only if that fails.
        If Decimal.TryParse(text, Globalization.NumberStyles.Any, Globalization.CultureInfo.InvariantCulture, parsed) Then
            Return parsed
        End If
        If Decimal.TryParse(text, Globalization.NumberStyles.Any, Globalization.CultureInfo.CurrentCulture, parsed) Then
            Return parsed
        End If

        Dim logical As Boolean
        ' For example, "True" gives 1 and "false" gives 0.
        If Boolean.TryParse(text, logical) Then
            Return If(logical, 1D, 0D)
        End If

        Return 0D
    End Function

    Friend Shared Function Number(view As GridView, rowHandle As Integer,
                                  column As GridColumn) As Decimal
        ' A missing view or column gives 0 instead of an exception.
        If view Is Nothing OrElse column Is Nothing Then
            Return 0D
        End If
        Return ToNumber(view.GetRowCellValue(rowHandle, column))
    End Function

End Class
