' Decides whether item expiry dates are in use. IsEnabled prefers the global program-setting row
' and reads it through IsOn. Only when that lookup yields empty text does it fall back to the
' ProgDr row and the GlobalVariables.FormAccess flag, through Resolve.
Imports System.Data

Public NotInheritable Class SilaExpiryDateSettings

    Public Const GlobalSettingQuery As String =
        "SELECT TOP(1) UseItemExpiryDates FROM TblProgSetting WHERE ISNULL(ProgGroupNo,0)=0 ORDER BY IDNumber"

    Private Sub New()
    End Sub

    Public Shared Function IsEnabled() As Boolean
        Dim raw As String = OBJ.GetValue(GlobalSettingQuery, "UseItemExpiryDates")
        If raw <> "" Then Return IsOn(raw)

        If ProgDr Is Nothing OrElse ProgDr.Table.Columns.Contains("UseItemExpiryDates") Then Return False
        Return Resolve(ProgDr, GlobalVariables.FormAccess("تواريخ الصلاحية", False))
    End Function

    ''' <summary>
    ''' "True" and "False" match regardless of case. Any other text goes through OBJ.ToDec and
    ''' counts as on when non-zero.
    ''' </summary>
    Public Shared Function IsOn(ByVal storedValue As String) As Boolean
        If String.Equals(storedValue, "True", StringComparison.OrdinalIgnoreCase) Then Return True
        If String.Equals(storedValue, "False", StringComparison.OrdinalIgnoreCase) Then Return False
        Return Convert.ToDecimal(OBJ.ToDec(storedValue, Nothing)) <> 0D
    End Function

    ''' <summary>
    ''' Unlicensed means always off. When licensed, the result is on if the row or column is absent,
    ''' off if the value is NULL, and otherwise on for any non-zero number.
    ''' </summary>
    Public Shared Function Resolve(ByVal settings As DataRow, ByVal licensed As Boolean) As Boolean
        If Not licensed Then Return False
        If settings Is Nothing OrElse Not settings.Table.Columns.Contains("UseItemExpiryDates") Then Return True
        If settings.IsNull("UseItemExpiryDates") Then Return False
        Return Convert.ToDecimal(settings("UseItemExpiryDates")) <> 0D
    End Function

End Class
