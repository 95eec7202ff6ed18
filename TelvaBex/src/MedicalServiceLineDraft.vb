''' <summary>
''' Holds one service line's identifiers and quantity, filled either through the empty constructor
''' and setters or all at once.
''' </summary>
Public Class MedicalServiceLineDraft

    Public Property MedicalServiceID As Guid
    Public Property ItemID As Long
    Public Property EiadaNo As Long
    Public Property DocNo As Long
    Public Property Quantity As Decimal

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Maps clinic to EiadaNo and doctor to DocNo, storing every argument unchecked.
    ''' </summary>
    Public Sub New(ByVal serviceId As Guid,
               ByVal item As Long,
               ByVal clinic As Long,
               ByVal doctor As Long,
               ByVal amount As Decimal)
        MedicalServiceID = serviceId
        ItemID = item
        EiadaNo = clinic
        DocNo = doctor
        Quantity = amount
    End Sub

End Class
