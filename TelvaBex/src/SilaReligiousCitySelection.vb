' Turns a city catalog into the choices for a picker and maps picker positions back to city codes.
' Build uses the catalog only when package health is present, loaded, signature-valid and not
' coverage-expired. Otherwise the state is disabled and carries the Arabic missing-catalog
' message. Enabled items can start with a "use company city" entry that has no code, followed by
' unique cities sorted by Arabic name. SelectedCode and FindIndex both work on that same Items
' list; the company entry yields Nothing from SelectedCode and is never matched by FindIndex.
Imports System.Globalization

Public NotInheritable Class SilaReligiousCitySelectionItem
    Private ReadOnly _displayName As String
    Private ReadOnly _code As String
    Private ReadOnly _useCompanyDefault As Boolean

    ''' <summary>
    ''' A blank or null code is stored as Nothing, so FindIndex can never match such an item. A null
    ''' display name becomes an empty string.
    ''' </summary>
    Public Sub New(displayName As String, code As String, useCompanyDefault As Boolean)
        _displayName = If(displayName, String.Empty).Trim()
        _code = If(String.IsNullOrWhiteSpace(code), Nothing, code.Trim())
        _useCompanyDefault = useCompanyDefault
    End Sub

    Public ReadOnly Property DisplayName() As String
        Get
            Return _displayName
        End Get
    End Property

    Public ReadOnly Property Code() As String
        Get
            Return _code
        End Get
    End Property

    Public ReadOnly Property UseCompanyDefault() As Boolean
        Get
            Return _useCompanyDefault
        End Get
    End Property

    ''' <summary>
    ''' Returning DisplayName lets a list control that shows items by ToString display the Arabic
    ''' name.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return DisplayName
    End Function
End Class

Public NotInheritable Class SilaReligiousCitySelectionState
    Public Property Enabled() As Boolean
    Public Property MessageAr() As String
    ''' <summary>
    ''' Items starts as an empty list rather than Nothing, so callers can iterate a disabled state
    ''' without a null check.
    ''' </summary>
    Public Property Items() As New List(Of SilaReligiousCitySelectionItem)
End Class

Public NotInheritable Class SilaReligiousCitySelection
    Public Const FirstRunDefaultCityCode As String = "mosrata"
    Public Const MissingCatalogMessageAr As String =
        "تعذر تحميل قائمة المدن."

    Private Sub New()
    End Sub

    Public Shared Function Build(cities As IEnumerable(Of SilaReligiousCity),
                                 includeCompanyDefault As Boolean,
                                 health As SilaReligiousPackageHealth) As SilaReligiousCitySelectionState
        ' Null health or any failed check gives an empty source. That leads to the same disabled
        ' state as an empty catalog.
        Dim sourceCities As IEnumerable(Of SilaReligiousCity) =
            If(
                health IsNot Nothing AndAlso
                health.IsLoaded AndAlso
                health.SignatureValid AndAlso
                Not health.IsCoverageExpired,
                If(cities, Enumerable.Empty(Of SilaReligiousCity)()),
                Enumerable.Empty(Of SilaReligiousCity)())
        ' Cities lacking a code or an Arabic name are dropped. Duplicates by code, ignoring case,
        ' keep the first one in input order. Names are then sorted with ar-LY culture rules,
        ' case-sensitively.
        Dim validCities = sourceCities.
            Where(Function(city) city IsNot Nothing AndAlso
                                 Not String.IsNullOrWhiteSpace(city.Code) AndAlso
                                 Not String.IsNullOrWhiteSpace(city.NameAr)).
            GroupBy(Function(city) city.Code, StringComparer.OrdinalIgnoreCase).
            Select(Function(group) group.First()).
            OrderBy(Function(city) city.NameAr, StringComparer.Create(CultureInfo.GetCultureInfo("ar-LY"), False)).
            ToList()

        Dim state As New SilaReligiousCitySelectionState With {
            .Enabled = validCities.Count > 0,
            .MessageAr = If(validCities.Count > 0, String.Empty, MissingCatalogMessageAr)
        }

        ' No company entry is added to an empty list, so a disabled state always has zero items.
        If validCities.Count = 0 Then
            Return state
        End If

        ' The company entry goes at index 0, which shifts every city one place. For example, the
        ' first city sits at index 1 instead of 0.
        If includeCompanyDefault Then
            state.Items.Add(New SilaReligiousCitySelectionItem(
                "استخدام مدينة الشركة",
                Nothing,
                True))
        End If

        For Each city As SilaReligiousCity In validCities
            state.Items.Add(New SilaReligiousCitySelectionItem(
                city.NameAr,
                city.Code,
                False))
        Next

        Return state
    End Function

    ''' <summary>
    ''' A null list, an out-of-range index, a null item and the company entry all return Nothing.
    ''' Callers therefore cannot tell "no selection" from "use company city" by the result alone.
    ''' </summary>
    Public Shared Function SelectedCode(items As IList(Of SilaReligiousCitySelectionItem),
                                        selectedIndex As Integer) As String
        If items Is Nothing OrElse
           selectedIndex < 0 OrElse
           selectedIndex >= items.Count Then
            Return Nothing
        End If

        Dim selectedItem = items(selectedIndex)
        If selectedItem Is Nothing OrElse selectedItem.UseCompanyDefault Then
            Return Nothing
        End If

        Return selectedItem.Code
    End Function

    ''' <summary>
    ''' Codes match ordinally, ignoring case, and the first match wins. For example, "MOSRATA" finds
    ''' an item whose code is "mosrata". The result is -1 for a blank code or no match.
    ''' </summary>
    Public Shared Function FindIndex(items As IList(Of SilaReligiousCitySelectionItem),
                                     cityCode As String) As Integer
        If items Is Nothing OrElse String.IsNullOrWhiteSpace(cityCode) Then
            Return -1
        End If

        For index As Integer = 0 To items.Count - 1
            Dim item = items(index)
            If item IsNot Nothing AndAlso
               String.Equals(item.Code, cityCode, StringComparison.OrdinalIgnoreCase) Then
                Return index
            End If
        Next

        Return -1
    End Function

    ''' <summary>
    ''' This returns -1 when the catalog has no item with that code, for example when Build produced
    ''' a disabled state.
    ''' </summary>
    Public Shared Function FindFirstRunIndex(items As IList(Of SilaReligiousCitySelectionItem)) As Integer
        Return FindIndex(items, FirstRunDefaultCityCode)
    End Function
End Class
