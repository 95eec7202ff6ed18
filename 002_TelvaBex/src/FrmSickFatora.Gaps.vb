Partial Public Class FrmSickFatora

    Public Property Frm_load As Int64
        Get
            Return _Frm_load
        End Get
        Set(value As Int64)
            _Frm_load = value
        End Set
    End Property

    Public Property SelectedSickNo As Int64
        Get
            Return _SelectedSickNo
        End Get
        Set(value As Int64)
            _SelectedSickNo = value
        End Set
    End Property

    Public Property FatNo As Int64
        Get
            Return _FatNo
        End Get
        Set(value As Int64)
            _FatNo = value
        End Set
    End Property

    Public Property DocumentType_Sheet As Object
        Get
            Return _DocumentType_Sheet
        End Get
        Set(value As Object)
            _DocumentType_Sheet = value
        End Set
    End Property

    Public Property SelectedEnterNo As Int64
        Get
            Return _SelectedEnterNo
        End Get
        Set(value As Int64)
            _SelectedEnterNo = value
        End Set
    End Property

    Public Property SelectedSourceEncounterID As Int64
        Get
            Return _SelectedSourceEncounterID
        End Get
        Set(value As Int64)
            _SelectedSourceEncounterID = value
        End Set
    End Property

    Public Property FatType As String
        Get
            Return _FatType
        End Get
        Set(value As String)
            _FatType = value
        End Set
    End Property

    Public Property SelectedEiadaTypeNo As Int64
        Get
            Return _SelectedEiadaTypeNo
        End Get
        Set(value As Int64)
            _SelectedEiadaTypeNo = value
        End Set
    End Property

    Public Property SelectedEiadaNo As Int64
        Get
            Return _SelectedEiadaNo
        End Get
        Set(value As Int64)
            _SelectedEiadaNo = value
        End Set
    End Property

    Public Property SelectedDocNo As Int64
        Get
            Return _SelectedDocNo
        End Get
        Set(value As Int64)
            _SelectedDocNo = value
        End Set
    End Property

    Public Property SelectedEiadaTypeName As String
        Get
            Return _SelectedEiadaTypeName
        End Get
        Set(value As String)
            _SelectedEiadaTypeName = value
        End Set
    End Property

    Public Property SelectedEiadaName As String
        Get
            Return _SelectedEiadaName
        End Get
        Set(value As String)
            _SelectedEiadaName = value
        End Set
    End Property

    Public Property SelectedDocName As String
        Get
            Return _SelectedDocName
        End Get
        Set(value As String)
            _SelectedDocName = value
        End Set
    End Property

    Public Property RoomId As Long
        Get
            Return _RoomId
        End Get
        Set(value As Long)
            _RoomId = value
        End Set
    End Property

    Public Property RoomKmia As Long
        Get
            Return _RoomKmia
        End Get
        Set(value As Long)
            _RoomKmia = value
        End Set
    End Property

    Public Property RoomPriceOverride As Decimal
        Get
            Return _RoomPriceOverride
        End Get
        Set(value As Decimal)
            _RoomPriceOverride = value
        End Set
    End Property

    ' Lookups repeated while the grid prices its lines are read once per query until the cache is cleared.
    Private Function GetHospitalValue(query As String, field As String) As String
        Dim key As String = field & ChrW(0) & query
        Dim value As String = Nothing
        If HospitalScalarCache.TryGetValue(key, value) Then Return value
        value = OBJ.GetValue(query, field)
        HospitalScalarCache(key) = value
        Return value
    End Function

    Private Function GetHospitalDataTable(query As String) As DataTable
        Dim table As DataTable = Nothing
        If HospitalTableCache.TryGetValue(query, table) Then Return table
        table = OBJ.GetDataTable(query)
        HospitalTableCache(query) = table
        Return table
    End Function

    Private Sub ClearHospitalLookupCache()
        HospitalScalarCache.Clear()
        HospitalTableCache.Clear()
        HospitalMasterScalarCache.Clear()
        HospitalMasterTableCache.Clear()
    End Sub
End Class
