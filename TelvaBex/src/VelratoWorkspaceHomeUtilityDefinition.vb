' Immutable holder for one home-surface utility tile. The constructor stores the kind, caption,
' permission flag and optional images. The computed properties derive the key, a two-line caption,
' a lock label and a tooltip from those stored values alone.
Imports DevExpress.Utils.Svg

''' <summary>
''' One primary system utility shown on the Workspace home surface.
''' </summary>
Public NotInheritable Class VelratoWorkspaceHomeUtilityDefinition

    Public Sub New(ByVal kind As VelratoWorkspaceHomeUtilityKind,
                   ByVal caption As String,
                   ByVal allowed As Boolean,
                   Optional ByVal svgImage As SvgImage = Nothing,
                   Optional ByVal rasterImage As Image = Nothing)
        _Kind = kind
        _Caption = caption
        _Allowed = allowed
        _SvgImage = svgImage
        _RasterImage = rasterImage
    End Sub

    Public ReadOnly Property Kind As VelratoWorkspaceHomeUtilityKind

    Public ReadOnly Property Caption As String

    Public ReadOnly Property Allowed As Boolean

    Public ReadOnly Property SvgImage As SvgImage

    Public ReadOnly Property RasterImage As Image

    Public ReadOnly Property Key As String
        Get
            ' The key is the enum member name, so renaming an enum member changes the key built
            ' from it.
            Return Kind.ToString()
        End Get
    End Property

    Public ReadOnly Property CaptionLine1 As String
        Get
            ' Logout and Backup get fixed text on each line. Every other kind puts its whole
            ' caption on line one and leaves line two empty.
            Return If(Kind = VelratoWorkspaceHomeUtilityKind.Logout,
                      "تسجيل",
                      If(Kind = VelratoWorkspaceHomeUtilityKind.Backup,
                         "النسخ",
                         Caption))
        End Get
    End Property

    Public ReadOnly Property CaptionLine2 As String
        Get
            Return If(Kind = VelratoWorkspaceHomeUtilityKind.Logout,
                      "الخروج",
                      If(Kind = VelratoWorkspaceHomeUtilityKind.Backup,
                         "الاحتياطي",
                         String.Empty))
        End Get
    End Property

    Public ReadOnly Property Description As String
        Get
            ' An allowed tile has no description; a denied one shows a fixed lock label.
            Return If(Allowed, String.Empty, "مقفل")
        End Get
    End Property

    Public ReadOnly Property ToolTip As String
        Get
            ' When the tile is denied, the caption is embedded in a fixed denial sentence instead
            ' of being shown alone.
            Return If(Allowed, Caption, "لا تتوفر لديك صلاحية " & Caption & ".")
        End Get
    End Property

End Class
