''' <summary>
''' Unit a marble service is sold or paid by; saved as a number in TblMarbleService.SalesUnit and
''' TblMarbleTechnicianRate.WageUnit and read back with CType. None is an operation with no unit.
''' </summary>
Public Enum SilaMarbleUnit
    None = 0
    LinearMeter = 1
    SquareMeter = 2
    Piece = 3
    Operation = 4
End Enum
