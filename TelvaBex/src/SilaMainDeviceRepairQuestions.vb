''' <summary>
''' Holds two caller-supplied yes/no callbacks, one taking an integer, one a string.
''' </summary>
Public NotInheritable Class SilaMainDeviceRepairQuestions

    Public Property RestartSql As Func(Of Integer, Boolean)
    Public Property MoveService As Func(Of String, Boolean)

End Class
