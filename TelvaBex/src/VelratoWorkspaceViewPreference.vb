''' <summary>A user's saved view of one workspace dashboard mode.</summary>
Public NotInheritable Class VelratoWorkspaceViewPreference
    Public Property GridPresentation As VelratoWorkspaceGridPresentation
End Class
