' Declares a nested data holder inside the partial SilaWebPrints class. It has only public mutable
' fields, with no methods, constructor or validation, so any code that fills it sets each field
' directly and reads it back the same way.
Imports System.Runtime.ExceptionServices
Imports System.Web.Script.Serialization
Imports DevExpress.Docs.Model
Imports DevExpress.Drawing
Imports DevExpress.Spreadsheet
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraPrinting.Drawing
Imports DevExpress.XtraReports.UI
Imports Newtonsoft.Json
Imports System.Data.SqlClient
Imports Newtonsoft.Json.Linq


Partial Public NotInheritable Class SilaWebPrints

    Friend NotInheritable Class Snap
        ''' <summary>
        ''' Long and Decimal fields left unassigned read as 0, so a zero here cannot be told apart
        ''' from a value that was never set.
        ''' </summary>
        Public FatoraID As Long
        Public TreeID As Long
        Public CurrID As Long
        Public CurrSarf As Decimal
        ''' <summary>
        ''' Each String field starts with a value instead of Nothing, so it can be read or
        ''' concatenated before anything assigns it.
        ''' </summary>
        Public TreeName As String = ""
        Public TreeOnlyName As String = ""
        Public MobileNo As String = ""
        Public FatoraNote As String = ""
        Public FatoraDetailsNote As String = ""
        Public FatoraPCs As String = ""
        Public CurrFatoraAlsafy As Decimal
        Public StoreName As String = ""
        Public FromStoreName As String = ""
        Public ToStoreName As String = ""
        Public FromTreeCostID As Long
        Public FromTreeCostName As String = ""
        Public ToTreeCostName As String = ""
        Public FromStoreAmen As String = ""
        Public ToStoreAmen As String = ""
        Public HajezID As String = ""
        Public RoomName As String = ""
        ''' <summary>
        ''' These values are kept as String rather than Date, so this class does no parsing,
        ''' validation or culture conversion on them.
        ''' </summary>
        Public CheckInDateText As String = ""
        Public CheckOutDateText As String = ""
        Public RealCheckOutDateText As String = ""
        Public EstehqaqInfo As String = ""
        Public GarmetraAmalID As Long
        Public GarmetraAmalName As String = ""
        Public TypeFatora As String = ""
        Public GroupFatora As String = ""
        Public AltasnefFatora As String = ""
        Public TalabyaID As Long
        Public TreeID_Card As Long
        Public CurrFatoraAlmadfoCard As Decimal
        Public FatoraTypeText As String = ""
        Public CurrName As String = ""
    End Class


End Class
