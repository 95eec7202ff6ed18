Imports System.IO
Imports System.Text
Imports DevExpress.XtraBars
Imports DevExpress.Utils.Svg

''' <summary>
''' SVG icons for the account forms' context-menu entries, read from the
''' class's embedded string resources.
''' </summary>
Friend NotInheritable Class SilaAccountMenuIcons
    Private Shared _icons As Dictionary(Of String, SvgImage)
    Private Shared ReadOnly IconLock As New Object

    Private Sub New()
    End Sub

    Friend Shared ReadOnly Property IconKeys As IEnumerable(Of String)
        Get
            Return New String() {"ExpandSvg", "CollapseSvg", "ChartColumnsSvg", "CardColumnsSvg"}
        End Get
    End Property

    ''' <summary>
    ''' Returns the icon registered under key, or Nothing.
    ''' </summary>
    Friend Shared Function IconOf(key As String) As SvgImage
        If String.IsNullOrWhiteSpace(key) Then Return Nothing
        ' Loading happens once under the lock, so concurrent first calls share one dictionary.
        SyncLock IconLock
            If _icons Is Nothing Then
                _icons = LoadIcons()
            End If

            Dim icon As SvgImage = Nothing
            ' An unknown key, or an icon that failed to load, returns Nothing.
            _icons.TryGetValue(key, icon)
            Return icon
        End SyncLock
    End Function

    ''' <summary>
    ''' Applies the icon registered under key on the item. Silent no-op when the
    ''' item is missing or the icon could not be resolved.
    ''' </summary>
    Friend Shared Sub Apply(item As BarItem, key As String)
        If item Is Nothing Then Return
        Dim icon As SvgImage = IconOf(key)
        If icon Is Nothing Then Return
        item.ImageOptions.SvgImage = icon
    End Sub

    Private Shared Function LoadIcons() As Dictionary(Of String, SvgImage)
        ' Keys are case-sensitive.
        Dim result As New Dictionary(Of String, SvgImage)(StringComparer.Ordinal)

        ' If the resource manager itself fails, an empty dictionary is cached and loading is never
        ' retried.
        Try
            Dim resources = New ComponentModel.ComponentResourceManager(GetType(SilaAccountMenuIcons))
            For Each key In IconKeys
                Try
                    Dim svg As String = resources.GetString(key)
                    ' An empty resource leaves its key out of the dictionary.
                    If String.IsNullOrWhiteSpace(svg) Then Continue For
                    ' FromStream needs a stream, so the SVG text is turned into UTF-8 bytes.
                    Using stream As New MemoryStream(Encoding.UTF8.GetBytes(svg))
                        result(key) = SvgImage.FromStream(stream)
                    End Using
                Catch
                    ' A missing or malformed icon must not break the form.
                End Try
            Next
        Catch
        End Try

        Return result
    End Function
End Class
