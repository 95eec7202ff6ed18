' Plain data holders: a combo-box entry that carries Value and shows DisplayText, and the item and
' unit chosen in a fixed-asset item picker.
#Region "Fixed asset models and service"

Public Class FendaTraedAssetComboItem
    Public Property Value As String
    Public Property DisplayText As String

    Public Sub New(ByVal value As String, ByVal displayText As String)
        Me.Value = value : Me.DisplayText = displayText
    End Sub
    Public Overrides Function ToString() As String
        Return DisplayText
    End Function
End Class


Friend NotInheritable Class FixedAssetItemPickerSelection
    Public Property ItemID As Long
    Public Property ItemName As String
    Public Property UnitID As Long
    Public Property UnitName As String
End Class

#End Region
