' Holds one selection line as plain auto-properties with no logic: an item ID, three Long numbers
' and three String names.
Imports DevExpress.XtraEditors
Imports Newtonsoft.Json
Imports SilaHelperServices
Imports ZaldaTor

Public NotInheritable Class MedicalServiceSelectionLine
    Property ItemID As Long

    Property EiadaTypeNo As Long
    Property EiadaNo As Long
    Property DocNo As Long

    Property EiadaTypeName As String
    Property EiadaName As String
    Property DocName As String


End Class
