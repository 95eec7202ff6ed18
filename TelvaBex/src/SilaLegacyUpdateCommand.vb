Imports System.Data.SqlClient

''' <summary>
''' An UPDATE that SilaDataAccess.CreateLegacyUpdateCommand built for one table; the command holds
''' its own closed connection, which the runner replaces with its transaction's.
''' </summary>
Friend NotInheritable Class SilaLegacyUpdateCommand
    Public ReadOnly Command As SqlCommand

    Friend Sub New(command As SqlCommand)
        Me.Command = command
    End Sub
End Class
