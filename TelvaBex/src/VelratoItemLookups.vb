''' <summary>
''' Lookup rows for item categories, item code series, filter groups and filter classifications.
''' Most members are plain settable values filled by a caller. The read-only properties build
''' display text from those values and are recomputed on every read, so nothing is cached. The
''' category row falls back from hierarchy code to category code and from full path to name. It also
''' derives its parent path by removing the last " / " segment, and it shows separators as " \ ".
''' Filter group and classification names get a suspended marker when inactive.
''' </summary>
Public Class VelratoItemCategoryLookup
    Public Property CategoryID As Long
    Public Property CategoryCode As String
    Public Property HierarchyCode As String

    Public ReadOnly Property DisplayHierarchyCode As String
        Get
            ' A blank or whitespace hierarchy code counts as missing, so CategoryCode is shown
            ' instead.
            If Not String.IsNullOrWhiteSpace(HierarchyCode) Then Return HierarchyCode
            Return CategoryCode
        End Get
    End Property

    Public Property CategoryName As String
    Public Property ParentCategoryID As Long?
    Public Property FullPath As String
    Public Property SortOrder As Integer
    Public Property IsActive As Boolean
    Public Property IsSystem As Boolean
    Public Property TalabyaPrinter As String
    Public Property BarPrinter As String
    Public Property ItemCodeSeriesID As Long

    ''' <summary>
    ''' Only printers that are not blank are included, each trimmed and given its label, then joined
    ''' with " | ". With TalabyaPrinter " P1 " and BarPrinter Nothing, the result is the kitchen
    ''' label plus "P1" with no separator. With both blank, the result is "".
    ''' </summary>
    Public ReadOnly Property PrinterSummary As String
        Get
            Dim printers As New List(Of String)

            If Not String.IsNullOrWhiteSpace(TalabyaPrinter) Then
                printers.Add("مطبخ: " & TalabyaPrinter.Trim())
            End If

            If Not String.IsNullOrWhiteSpace(BarPrinter) Then
                printers.Add("بار: " & BarPrinter.Trim())
            End If

            Return String.Join(" | ", printers)
        End Get
    End Property

    Public ReadOnly Property DisplayName As String
        Get
            ' Falls back to the bare name when FullPath is blank, and never returns Nothing, which
            ' lets DisplayPath and callers use the result directly.
            If Not String.IsNullOrWhiteSpace(FullPath) Then Return FullPath
            Return If(CategoryName, "")
        End Get
    End Property


    Public ReadOnly Property DisplayPath As String
        Get
            ' Only the exact spaced separator " / " is converted, so "A/B" stays as it is.
            Return DisplayName.Replace(" / ", " \ ")
        End Get
    End Property

    Public ReadOnly Property ParentDisplayPath As String
        Get
            ' A category with no parent ID has no parent path, even when FullPath holds segments.
            If Not ParentCategoryID.HasValue Then Return ""

            Dim path = If(FullPath, "").Trim()
            Dim name = If(CategoryName, "").Trim()
            Dim suffix = " / " & name

            ' FullPath "Food / Drinks / Tea" with name "Tea" matches the suffix " / Tea" and
            ' becomes "Food / Drinks", which is returned as "Food \ Drinks". The comparison is
            ' ordinal, so case must match.
            If name <> "" AndAlso path.EndsWith(suffix, StringComparison.Ordinal) Then
                path = path.Substring(0, path.Length - suffix.Length)
            Else
                ' Used when the name is blank or FullPath does not end with it: cut at the last
                ' separator instead. A single-segment path such as "Tea" yields "".
                Dim separatorIndex = path.LastIndexOf(" / ", StringComparison.Ordinal)
                If separatorIndex < 0 Then Return ""
                path = path.Substring(0, separatorIndex)
            End If

            Return path.Replace(" / ", " \ ")
        End Get
    End Property

    Public ReadOnly Property DisplayStatus As String
        Get
            ' Picks the active or the suspended label from IsActive.
            Return If(IsActive, "نشط", "موقوف")
        End Get
    End Property
End Class

Public Class VelratoItemCodeSeriesLookup
    Public Property SeriesID As Long
    Public Property SeriesCode As String
    Public Property SeriesName As String
    Public Property Prefix As String
    Public Property Suffix As String
    Public Property DigitCount As Integer
    Public Property NextNumber As Long
    Public Property IsDefault As Boolean
    Public Property AllowManual As Boolean
    Public Property IsActive As Boolean
    Public Property IsSystem As Boolean
End Class

Public Class VelratoItemFilterGroupLookup
    Public Property FilterGroupID As Long
    Public Property GroupName As String
    Public Property IsActive As Boolean

    Public ReadOnly Property DisplayName As String
        Get
            ' VB's & treats a Nothing GroupName as empty, so an inactive group with no name still
            ' shows the marker.
            Return GroupName & If(IsActive, "", " (موقوف)")
        End Get
    End Property
End Class

Public Class VelratoItemFilterClassificationLookup
    Public Property FilterClassificationID As Long
    Public Property FilterGroupID As Long?
    Public Property ClassificationName As String
    Public Property IsActive As Boolean

    Public ReadOnly Property DisplayName As String
        Get
            Return ClassificationName & If(IsActive, "", " (موقوف)")
        End Get
    End Property
End Class
