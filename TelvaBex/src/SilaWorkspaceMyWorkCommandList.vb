' Builds a table of caption, key and icon rows from a module's command groups, and keeps the
' listed commands in a parallel list so that Find can map a row's CommandKey back to its command.
' The key is the command's index in that list, written as an invariant-culture string. Each Build
' clears the list, so keys from an older table stop matching. Groups are sorted by display order,
' then caption. Commands are sorted by item order, then caption. A command that appears in several
' groups is listed once.
Imports DevExpress.Utils.Svg
Imports DevExpress.XtraBars

Public NotInheritable Class SilaWorkspaceMyWorkCommandList
    ''' <summary>
    ''' Icon edge in pixels at 96 DPI; Build scales it for the device but never below this size.
    ''' </summary>
    Public Const DesignIconSize As Integer = 18

    Private ReadOnly _commands As New List(Of VelratoWorkspaceCommandDefinition)()

    Public ReadOnly Property Count As Integer
        Get
            Return _commands.Count
        End Get
    End Property

    Public Function Build(ByVal moduleDefinition As VelratoWorkspaceModuleDefinition, ByVal deviceDpi As Integer) As DataTable
        _commands.Clear()

        Dim actions As New DataTable()
        actions.Columns.Add("Caption", GetType(String))
        actions.Columns.Add("CommandKey", GetType(String))
        actions.Columns.Add("Icon", GetType(Image))

        ' A null module or null groups yields the empty three-column table, with the command list
        ' left cleared.
        If moduleDefinition Is Nothing OrElse moduleDefinition.Groups Is Nothing Then Return actions

        ' Non-positive DPI falls back to 96. For example, 144 DPI gives a scale of 1.5 and an edge
        ' of 27, while 72 DPI gives CInt(13.5) = 14, which Math.Max raises to 18.
        Dim dpiScale As Double = If(deviceDpi > 0, deviceDpi, 96) / 96.0R
        Dim iconEdge As Integer = Math.Max(DesignIconSize, CInt(DesignIconSize * dpiScale))
        Dim iconSize As New Size(iconEdge, iconEdge)
        Dim added As New HashSet(Of VelratoWorkspaceCommandDefinition)()

        For Each groupDefinition In moduleDefinition.Groups.
            Where(Function(candidate) candidate IsNot Nothing AndAlso candidate.Commands IsNot Nothing).
            OrderBy(Function(candidate) candidate.DisplayOrder).
            ThenBy(Function(candidate) candidate.Caption, StringComparer.CurrentCultureIgnoreCase)

            For Each commandDefinition In groupDefinition.Commands.
                Where(AddressOf IsListed).
                OrderBy(Function(candidate) candidate.ItemOrder).
                ThenBy(Function(candidate) candidate.Caption, StringComparer.CurrentCultureIgnoreCase)

                ' Skips a command already added from an earlier group, so the first group in sort
                ' order keeps it.
                If Not added.Add(commandDefinition) Then Continue For

                ' A blank Caption falls back to DisplayCaption; if the trimmed text is still
                ' empty, the command is dropped and gets no key.
                Dim caption As String = If(Not String.IsNullOrWhiteSpace(commandDefinition.Caption),
                    commandDefinition.Caption,
                    If(commandDefinition.DisplayCaption, String.Empty)).Trim()
                If caption.Length = 0 Then Continue For

                ' The key is taken after the add, so the first listed command gets "0", the next
                ' "1", and so on.
                _commands.Add(commandDefinition)
                actions.Rows.Add(caption,
                    (_commands.Count - 1).ToString(Globalization.CultureInfo.InvariantCulture),
                    ResolveIcon(commandDefinition, moduleDefinition, iconSize))
            Next
        Next

        Return actions
    End Function

    ''' <summary>
    ''' Parses the trimmed key as an invariant integer; null, non-numeric or out-of-range keys
    ''' return Nothing.
    ''' </summary>
    Public Function Find(ByVal commandKey As String) As VelratoWorkspaceCommandDefinition
        Dim rowIndex As Integer
        If Not Integer.TryParse(If(commandKey, String.Empty).Trim(),
            Globalization.NumberStyles.Integer,
            Globalization.CultureInfo.InvariantCulture,
            rowIndex) Then
            Return Nothing
        End If

        If rowIndex < 0 OrElse rowIndex >= _commands.Count Then Return Nothing
        Return _commands(rowIndex)
    End Function

    ''' <summary>
    ''' Only allowed, enabled commands whose source item is not a BarCheckItem are listed.
    ''' </summary>
    Private Shared Function IsListed(ByVal command As VelratoWorkspaceCommandDefinition) As Boolean
        Return command IsNot Nothing AndAlso
               command.Allowed AndAlso
               command.Enabled AndAlso
               Not TypeOf command.SourceItem Is BarCheckItem
    End Function

    ''' <summary>
    ''' Tries the command's SVG, else the module's, rendered at iconSize. If there is no SVG, or
    ''' rendering throws or returns Nothing, it uses the command's raster image, then the module's.
    ''' DBNull marks a row without an icon.
    ''' </summary>
    Private Shared Function ResolveIcon(ByVal command As VelratoWorkspaceCommandDefinition,
                                        ByVal moduleDefinition As VelratoWorkspaceModuleDefinition,
                                        ByVal iconSize As Size) As Object
        Dim svgImage As SvgImage = If(command.SvgImage, moduleDefinition.SvgImage)
        Dim rasterImage As Image = If(command.RasterImage, moduleDefinition.RasterImage)
        Dim actionImage As Image = Nothing

        Try
            If svgImage IsNot Nothing Then
                actionImage = VelratoWorkspaceThemeHelper.RenderSvgIcon(svgImage, iconSize)
            End If
        Catch ex As Exception
            actionImage = Nothing
        End Try

        If actionImage Is Nothing Then actionImage = rasterImage
        If actionImage Is Nothing Then Return DBNull.Value

        Return actionImage
    End Function
End Class
