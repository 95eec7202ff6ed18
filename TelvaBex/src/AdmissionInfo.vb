''' <summary>معلومات عميل داخل تنويم</summary>
Public NotInheritable Class AdmissionInfo
    Public Property EnterNo As Long
    Public Property SickNo As Long
    Public Property SickName As String = ""
    Public Property SickBarcode As String = ""
    Public Property TreeID As Long
    Public Property EiadaTypeNo As Long
    Public Property EiadaTypeName As String = ""
    Public Property EiadaNo As Long
    Public Property EiadaName As String = ""
    Public Property DocNo As Long
    Public Property DocName As String = ""
    Public Property RoomItemID As Long
    Public Property RoomName As String = ""
    Public Property RoomNo As String = ""
    Public Property BedNo As String = ""
    Public Property RoomPrice As Decimal
    ''' <summary>
    ''' EnterAt and ExitAt are nullable, so either time may be absent.
    ''' </summary>
    Public Property EnterAt As Date?
    Public Property ExitAt As Date?
    Public Property IsClosed As Boolean
    Public Property RoomInvoiceID As Long
    Public Property RoomInvoiceDocumentType As Long
    Public Property RoomInvoiceDays As Integer
    Public Property RoomCareType As Integer
    Public Property RoomChargeUnit As Integer
    ''' <summary>
    ''' A positive RoomChargeUnit overrides RoomCareType, and zero or negative falls back to it. For
    ''' example, RoomChargeUnit 0 with RoomCareType 2 gives 2, while RoomChargeUnit 3 gives 3
    ''' whatever RoomCareType holds.
    ''' </summary>
    Public ReadOnly Property EffectiveCareType As Integer
        Get
            Return If(RoomChargeUnit > 0, RoomChargeUnit, RoomCareType)
        End Get
    End Property

End Class
