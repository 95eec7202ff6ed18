' Describes one entry in the reference report catalog. An entry holds a key, its captions, the
' ribbon placement, the form type to open, an optional Prepare action on the form, and two string
' arrays, both empty by default. IconKey is derived from Key.
Imports System.Windows.Forms

''' <summary>
''' إدخال سطح كتالوج التقارير المرجعية.
''' </summary>
Public NotInheritable Class VelratoReferenceReportEntry
    Public Property Key As String = String.Empty
    Public Property Caption As String = String.Empty
    Public Property Group As String = String.Empty
    Public Property FormType As Type
    Public Property RibbonPage As String = String.Empty
    Public Property RibbonGroup As String = String.Empty
    Public Property ReuseOpen As Boolean
    Public Property Prepare As Action(Of Form)
    Public Property WriteMembers As String() = New String() {}
    Public Property MenuCommandTags As String() = New String() {}
    Public ReadOnly Property IconKey As String
        Get
            ' Removes every underscore from Key and appends "Svg". For example, Key "stock_card"
            ' gives "stockcardSvg".
            Return Key.Replace("_", "") & "Svg"
        End Get
    End Property
End Class
