' Works out which user-guide topic fits the form or control the user is in, and shows it in a
' single guide window. CurrentAudience builds the filter the guide uses: an admin flag, the system
' type, the product, and a lazy permission check for bars. ResolveControl first asks the native
' tour catalog, then searches the guide catalog up the control's type chain. OpenFor picks the
' most specific control to resolve from, then hands off to OpenContext, which reuses an open guide
' window before creating one. The last two classes are plain data holders for tours and their
' steps.
Option Strict On
Option Explicit On
Imports System.Windows.Forms
Imports ZaldaTor.Core

Public NotInheritable Class SilaGuideRuntime
    ''' <summary>
    ''' When set, CurrentAudience returns this delegate's result for showAll and skips every other
    ''' check below.
    ''' </summary>
    Friend Shared AudienceOverride As Func(Of Boolean, VelratoGuideAudience)

    Private Sub New()
    End Sub

    ''' <summary>
    ''' ShowAll is granted only when the caller asks for it and the user is an administrator, so a
    ''' non-admin passing True still gets ShowAll False.
    ''' </summary>
    Public Shared Function CurrentAudience(Optional showAll As Boolean = False) As VelratoGuideAudience
        If AudienceOverride IsNot Nothing Then Return AudienceOverride(showAll)
        Dim audience As New VelratoGuideAudience With {
            .ShowAll = showAll AndAlso IsAdministrator()}
        ' If the SystemType column is absent, SystemType keeps its default; a failed read or
        ' conversion sets -1.
        Try
            If ProgDr IsNot Nothing AndAlso ProgDr.Table IsNot Nothing AndAlso
                    ProgDr.Table.Columns.Contains("SystemType") Then
                audience.SystemType = CInt(OBJ.ToDec(ProgDr("SystemType"), Nothing))
            End If
        Catch
            audience.SystemType = -1
        End Try
        ' Both comparisons ignore case; when the system name matches neither product name, Product
        ' keeps its default.
        Dim system As String = Convert.ToString(SystemTypeName)
        If String.Equals(system, Convert.ToString(VelratoName), StringComparison.OrdinalIgnoreCase) Then
            audience.Product = "Sila"
        ElseIf String.Equals(system, Convert.ToString(PelvatixName), StringComparison.OrdinalIgnoreCase) Then
            audience.Product = "Pelvatix"
        End If
        ' The predicate runs each time a bar is checked, not when the audience is built, so
        ' permissions reflect the moment of the check.
        audience.BarAllowed = Function(barName As String)
                                  If IsDerivedEntry(barName) Then Return CanUseDerivedEntry(barName)
                                  Return SilaPermissionEvaluator.EvaluateLegacyField(barName, True)
                              End Function
        Return audience
    End Function

    Friend Shared Function IsDerivedEntry(name As String) As Boolean
        ' Exact, case-sensitive match; "barreportstudio" is not treated as derived.
        Return String.Equals(name, "BarReportStudio", StringComparison.Ordinal)
    End Function

    Friend Shared Function CanUseDerivedEntry(name As String) As Boolean
        If Not IsDerivedEntry(name) Then Return False
        ' Demand signals denial by throwing, so any exception here means the entry is not allowed.
        Try
            SilaReportStudioService.Demand(VelratoReportStudioContext.CaptureNative())
            Return True
        Catch
            Return False
        End Try
    End Function

    Public Shared Function IsAdministrator() As Boolean
        Try
            ' User number 0 counts as administrator; if the number cannot be read, the user counts
            ' as non-admin.
            Return VelratoWorkspaceAuthorizationService.CurrentUserNumber() = 0
        Catch
            Return False
        End Try
    End Function

    Public Shared Function Resolve(source As Form) As VelratoGuideTopic
        Return ResolveControl(source)
    End Function

    Friend Shared Function ResolveControl(source As Control) As VelratoGuideTopic
        If source Is Nothing Then Return Nothing
        Dim nativeTopic As VelratoGuideTopic = Nothing
        ' A native tour topic takes precedence over the guide catalog.
        If VelratoGuideTourCatalog.TryResolveNativeTopic(source, nativeTopic) Then
            Return nativeTopic
        End If
        Dim catalog = VelratoGuideCatalog.Load(Nothing)
        Dim nativeType = source.GetType()
        ' The search climbs base types only while they belong to this assembly. A form FrmX
        ' inheriting FrmBase tries FrmX, then FrmBase, then stops at the framework Form, so
        ' subclasses inherit their base's topic.
        Do While nativeType IsNot Nothing AndAlso Object.ReferenceEquals(
                nativeType.Assembly, GetType(SilaGuideRuntime).Assembly)
            Dim found = VelratoGuideCatalog.FindForForm(catalog, nativeType.Name,
                source.Name, source.Text)
            If found IsNot Nothing Then Return found
            nativeType = nativeType.BaseType
        Loop
        Return Nothing
    End Function

    Friend Shared Function IdentityFor(source As Control) As String
        If source Is Nothing OrElse source.IsDisposed Then Return String.Empty
        Dim fallback = String.Empty
        ' Catalog identities are "Type" or "Type@caption". The first type-matching entry whose
        ' normalized caption appears in this name-and-text signature wins; otherwise the first
        ' type-only entry is used; otherwise the result is empty.
        Dim signature = VelratoGuideCatalog.NormalizeArabic(source.Name & " " & source.Text)
        For Each topic In VelratoGuideCatalog.Load(Nothing)
            For Each identity In topic.Forms
                Dim pieces = identity.Split("@"c)
                If Not SilaGuideTourTargets.TypeMatches(source.GetType(), pieces(0)) Then Continue For
                If pieces.Length > 1 AndAlso signature.Contains(VelratoGuideCatalog.NormalizeArabic(pieces(1))) Then
                    Return identity
                End If
                ' Only the first bare identity becomes the fallback; a captioned entry whose
                ' caption does not match is never used.
                If pieces.Length = 1 AndAlso fallback = String.Empty Then fallback = identity
            Next
        Next
        Return fallback
    End Function

    Friend Shared Function NativeFormTypeFor(source As Control) As Integer?
        Dim current = source
        ' Checks the control itself, then each parent in turn, returning the nearest native form
        ' type, or Nothing once the top is passed.
        Do While current IsNot Nothing
            Dim formType = SilaGuideTourTargets.NativeFormType(current)
            If formType.HasValue Then Return formType
            current = current.Parent
        Loop
        Return Nothing
    End Function

    Private Shared Function BestSource(source As Form) As Control
        If source Is Nothing Then Return Nothing
        ' Focused descendants come first. Reverse makes the last one in enumeration order that
        ' resolves to a topic the winner.
        Dim focused = SilaGuideTourTargets.Descendants(source).Where(Function(c) c.ContainsFocus).Reverse().FirstOrDefault(Function(c) ResolveControl(c) IsNot Nothing)
        If focused IsNot Nothing Then Return focused
        If ResolveControl(source) IsNot Nothing Then Return source
        ' Take(2) is enough to tell whether there is exactly one visible guided child; with none
        ' or several, the form itself is used rather than an arbitrary child.
        Dim visibleGuided = SilaGuideTourTargets.Descendants(source).
            Where(Function(c) c.Visible AndAlso ResolveControl(c) IsNot Nothing).Take(2).ToList()
        Return If(visibleGuided.Count = 1, visibleGuided(0), source)
    End Function

    Public Shared Function ActiveWorkForm() As Form
        Dim active = Form.ActiveForm
        If active Is Nothing Then Return Nothing
        ' For an MDI container, the active child is where the user works, so it is used instead.
        If active.IsMdiContainer AndAlso active.ActiveMdiChild IsNot Nothing Then Return active.ActiveMdiChild
        Return active
    End Function

    Public Shared Sub OpenFor(source As Form)
        Try
            Dim context = BestSource(source)
            Dim topic = ResolveControl(context)
            ' When nothing resolves, the guide still opens, with notFound set so it shows its
            ' not-found state.
            OpenContext(context, topic, topic Is Nothing)
        Catch ex As Exception
            ' Errors are reported in the error-details dialog with a localized message and the
            ' exception text, and are not rethrown.
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذّر فتح دليل المستخدم.",
                ex, "SilaGuideRuntime.OpenFor", Nothing,
                "تعذّر فتح دليل المستخدم: " & ex.Message,
                MessageBoxIcon.Asterisk, "")
        End Try
    End Sub

    Public Shared Sub Open(source As Form, topic As VelratoGuideTopic,
                                  Optional notFound As Boolean = False)
        OpenContext(source, topic, notFound)
    End Sub

    Private Shared Sub OpenContext(source As Control, topic As VelratoGuideTopic, notFound As Boolean)
        ' At most one guide window is kept: the first live FrmUserGuide is retargeted and brought
        ' forward instead of opening another.
        Dim existing = Application.OpenForms.OfType(Of FrmUserGuide)() _
            .FirstOrDefault(Function(f) Not f.IsDisposed)
        If existing IsNot Nothing Then
            existing.SetSourceContext(source)
            existing.ShowTopic(topic, notFound)
            existing.Activate()
            Return
        End If
        Dim owner = OwnerFor(If(source Is Nothing, Nothing, source.FindForm()))
        Dim dlg As New FrmUserGuide()
        dlg.SetSourceContext(source)
        dlg.ShowTopic(topic, notFound)
        VelratoFormPlacement.CenterOnOwner(dlg, owner, False)
        ' The guide is modeless either way; it is owned by the source's window when one qualifies.
        If owner Is Nothing Then dlg.Show() Else dlg.Show(owner)
    End Sub

    Private Shared Function OwnerFor(source As Form) As Form
        If source Is Nothing OrElse source.IsDisposed Then Return Nothing
        ' An MDI child's parent becomes the owner; a non-top-level form cannot own a window, so
        ' none is used.
        If source.IsMdiChild AndAlso source.MdiParent IsNot Nothing Then Return source.MdiParent
        If Not source.TopLevel Then Return Nothing
        Return source
    End Function

End Class

''' <summary>
''' One step of a tour. Text fields default to empty strings and array fields to empty arrays rather
''' than Nothing, and TargetKind, BarProvider, RowKeyField and Expect have the non-empty defaults
''' shown.
''' </summary>
Public NotInheritable Class SilaGuideTourStep
    Public Property Conditions As New List(Of VelratoGuideTourCondition)
    Public Property Id As String = String.Empty
    Public Property CoverageKey As String = String.Empty
    Public Property TargetKind As String = "control"
    Public Property BarProvider As String = "devexpress"
    Public Property MenuPath As String() = Array.Empty(Of String)()
    Public Property TargetName As String = String.Empty
    Public Property OwnerControl As String = String.Empty
    Public Property ViewName As String = String.Empty
    Public Property FieldName As String = String.Empty
    Public Property RowKeyField As String = "Key"
    Public Property RowKey As String = String.Empty
    Public Property SystemTypes As Integer() = Array.Empty(Of Integer)()
    Public Property Products As String() = Array.Empty(Of String)()
    Public Property Scope As String = String.Empty
    Public Property Permissions As String() = Array.Empty(Of String)()
    Public Property SheetContextMember As String = String.Empty
    Public Property FormName As String = String.Empty
    Public Property FormText As String = String.Empty
    Public Property ControlName As String = String.Empty
    Public Property Text As String = String.Empty
    Public Property Expect As String = "none"
    Public Property OpenBar As String = String.Empty
End Class

''' <summary>
''' A tour definition with entry conditions and selection settings; AutoSelect starts True, and
''' Steps is read-only, so its list can be filled but not replaced.
''' </summary>
Public NotInheritable Class SilaGuideTourDef
    Public Property EntryWhen As New List(Of VelratoGuideTourCondition)
    Public Property AutoSelect As Boolean = True
    Public Property SelectionPriority As Integer
    Public Property EntryRequiresCurrent As Boolean
    Public Property Identity As String = String.Empty
    Public Property EntryOpenBar As String = String.Empty
    Public Property NativeFormTypes As Integer() = Array.Empty(Of Integer)()
    Public Property NativeFormCaption As String = String.Empty
    Public Property Id As String = String.Empty
    Public Property Title As String = String.Empty
    Public Property Topic As String = String.Empty
    Public ReadOnly Property Steps As New List(Of SilaGuideTourStep)
End Class
