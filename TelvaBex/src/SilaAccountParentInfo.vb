' Holds one account-tree row loaded as a possible parent: its ids, number, name, type, level,
' parent name and flattened path, whether it has postings or children, and a mutable placement
' score.
Option Strict On

Public Class SilaAccountParentInfo
    Public Property TreeId As Integer
    Public Property ParentTreeId As Integer
    Public Property TreeNum As String = ""
    Public Property TreeName As String = ""
    Public Property TreeType As String = ""
    Public Property TreeLevel As Integer
    Public Property ParentName As String = ""
    Public Property HierarchyPath As String = ""
    Public Property HasMovement As Boolean
    Public Property HasChildren As Boolean
    Public Property Score As Decimal = 0D
End Class
