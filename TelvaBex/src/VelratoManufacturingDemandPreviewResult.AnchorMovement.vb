Partial Public NotInheritable Class VelratoManufacturingDemandPreviewResult
    ''' <summary>The earliest eligible sale movement; Nothing when no sale is eligible.</summary>
    Public Property AnchorMovementID As Long?
End Class
