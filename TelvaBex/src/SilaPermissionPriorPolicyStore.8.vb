Imports System.Collections.ObjectModel
Imports System.Data.SqlClient
Imports System.Globalization

Partial Friend NotInheritable Class SilaPermissionPriorPolicyStore

    Partial Friend NotInheritable Class dwa
        Public amof As Long
        Public amog As String

        Friend Function amoi(item As DataRow) As Boolean
            ' Convert.ToInt64 throws on a DBNull GroupNo, so every row checked here needs a value.
            Return Convert.ToInt64(item("GroupNo"), CultureInfo.InvariantCulture) = amof
        End Function

        Friend Function amoj(item As SilaPermissionPriorMetadata) As Boolean
            ' Uses VB = on strings, so case follows Option Compare, not the OrdinalIgnoreCase rule
            ' of the row checks.
            Return item.Kind = "RK" AndAlso item.PrincipalID = amof AndAlso item.Fields("r") = amog
        End Function
    End Class

    ''' <summary>
    ''' The copy takes only amok. amol stays Nothing on the new instance and must be set separately.
    ''' </summary>
    Friend NotInheritable Class dwb
        Public amok As Long
        Public amol As Func(Of SilaPermissionPriorMetadata, Boolean)

        Public Sub New(other As dwb)
            If other IsNot Nothing Then
                Me.amok = other.amok
            End If
        End Sub

        Friend Function amom(item As SilaPermissionPriorMetadata) As Boolean
            ' Only "FK" items pass. An amok of zero or less matches every principal; a positive
            ' amok matches only that principal.
            Return item.Kind = "FK" AndAlso (amok <= 0L OrElse item.PrincipalID = amok)
        End Function
    End Class

    Friend NotInheritable Class dwc
        Public amon As SilaPermissionPriorMetadata

        ''' <summary>
        ''' Copies the reference held in amon, so both instances point to the same metadata object.
        ''' </summary>
        Public Sub New(other As dwc)
            If other IsNot Nothing Then
                Me.amon = other.amon
            End If
        End Sub
    End Class

    Friend NotInheritable Class dwd
        Public amoo As VelratoPermissionDefinition
        Public amop As dwc

        ''' <summary>
        ''' Copies amoo only. amop must be assigned before amoq runs, or amoq fails on Nothing.
        ''' </summary>
        Public Sub New(other As dwd)
            If other IsNot Nothing Then
                Me.amoo = other.amoo
            End If
        End Sub

        Friend Function amoq(row As DataRow) As Boolean
            ' Needs all three: PrincipalType 1, the metadata's PrincipalID, and a ResourceKey
            ' equal to the definition's, ignoring case.
            Return Convert.ToInt32(row("PrincipalType"), CultureInfo.InvariantCulture) = 1 AndAlso Convert.ToInt64(row("PrincipalID"), CultureInfo.InvariantCulture) = amop.amon.PrincipalID AndAlso String.Equals(Convert.ToString(row("ResourceKey"), CultureInfo.InvariantCulture), amoo.ResourceKey, StringComparison.OrdinalIgnoreCase)
        End Function
    End Class

    Friend NotInheritable Class dwe
        Public amor As Long

        Public Sub New(other As dwe)
            If other IsNot Nothing Then
                Me.amor = other.amor
            End If
        End Sub

        Friend Function amos(item As DataRow) As Boolean
            Return Convert.ToInt64(item("GroupNo"), CultureInfo.InvariantCulture) = amor
        End Function
    End Class

    Friend NotInheritable Class dwf
        Public amot As Long
        Public amou As DataRow

        Friend Function amov(item As DataRow) As Boolean
            Return Convert.ToInt64(item("GroupNo"), CultureInfo.InvariantCulture) = amot
        End Function

        Friend Function amow(definition As VelratoPermissionDefinition) As Boolean
            ' The answer comes from the single row held in amou. amou must be set before use.
            Return SilaPermissionV2SchemaService.LegacyAllowed(amou, definition, False)
        End Function
    End Class

    Friend NotInheritable Class dwg
        Public amox As SilaPermissionUserEditStamp
        Public amoy As Func(Of DataRow, Boolean)

        ''' <summary>
        ''' Copies amox only. amoy stays Nothing on the new instance.
        ''' </summary>
        Public Sub New(other As dwg)
            If other IsNot Nothing Then
                Me.amox = other.amox
            End If
        End Sub

        Friend Function amoz(item As DataRow) As Boolean
            Return Convert.ToInt64(item("UserNo"), CultureInfo.InvariantCulture) = amox.UserNo
        End Function
    End Class

    Friend NotInheritable Class dwh
        Public ampa As String
        Public ampb As dwg

        Public Sub New(other As dwh)
            If other IsNot Nothing Then
                Me.ampa = other.ampa
            End If
        End Sub

        Friend Function ampc(row As DataRow) As Boolean
            ' Reads the user number through ampb, which this class's copy constructor does not
            ' copy.
            Return Convert.ToInt64(row("UserNo"), CultureInfo.InvariantCulture) = ampb.amox.UserNo AndAlso String.Equals(Convert.ToString(row("PermissionKey"), CultureInfo.InvariantCulture), ampa, StringComparison.OrdinalIgnoreCase)
        End Function
    End Class

    Friend NotInheritable Class dwi
        Public ampd As Long

        Public Sub New(other As dwi)
            If other IsNot Nothing Then
                Me.ampd = other.ampd
            End If
        End Sub

        Friend Function ampe(row As DataRow) As Boolean
            Return Convert.ToInt64(row("GroupNo"), CultureInfo.InvariantCulture) = ampd
        End Function
    End Class

    Friend NotInheritable Class dwj
        Public ampf As Integer
        Public ampg As dwk

        Public Sub New(other As dwj)
            If other IsNot Nothing Then
                Me.ampf = other.ampf
            End If
        End Sub

        Friend Function amph(item As VelratoPermissionDefinition) As Boolean
            ' The action code ampf is passed unchanged to the contract check.
            Return VelratoPermissionActionContract.SupportsDefinition(item, ampf)
        End Function
    End Class

    Friend NotInheritable Class dwk
        Public ampi As String
        Public ampj As dwi

        Public Sub New(other As dwk)
            If other IsNot Nothing Then
                Me.ampi = other.ampi
            End If
        End Sub

        Friend Function ampk(row As DataRow) As Boolean
            ' Reads the group through ampj, which the copy constructor leaves unset.
            Return Convert.ToInt32(row("PrincipalType"), CultureInfo.InvariantCulture) = 1 AndAlso Convert.ToInt64(row("PrincipalID"), CultureInfo.InvariantCulture) = ampj.ampd AndAlso String.Equals(Convert.ToString(row("ResourceKey"), CultureInfo.InvariantCulture), ampi, StringComparison.OrdinalIgnoreCase)
        End Function
    End Class

    Friend NotInheritable Class dwl
        Public ampl As String
        Public ampm As dwj

        Public Sub New(other As dwl)
            If other IsNot Nothing Then
                Me.ampl = other.ampl
            End If
        End Sub

        Friend Function ampn(row As DataRow) As Boolean
            ' Needs the whole chain ampm.ampg.ampj to be set. None of these links is carried by
            ' the copy constructors. Only rows with IsAllowed True pass.
            Return Convert.ToInt64(row("GroupNo"), CultureInfo.InvariantCulture) = ampm.ampg.ampj.ampd AndAlso String.Equals(Convert.ToString(row("PermissionKey"), CultureInfo.InvariantCulture), ampl, StringComparison.OrdinalIgnoreCase) AndAlso Convert.ToBoolean(row("IsAllowed"), CultureInfo.InvariantCulture)
        End Function
    End Class

    Friend NotInheritable Class dwm
        Public ampo As Long
        Public ampp As String

        Friend Function ampq(row As DataRow) As Boolean
            Return Convert.ToInt64(row("GroupNo"), CultureInfo.InvariantCulture) = ampo AndAlso String.Equals(Convert.ToString(row("PermissionKey"), CultureInfo.InvariantCulture), ampp, StringComparison.OrdinalIgnoreCase)
        End Function
    End Class

    Friend NotInheritable Class dwn
        Public ampr As SqlDataReader

        Friend Function amps(index As Integer) As Boolean
            ' The reader must be positioned on a row, and index must be within its field count.
            Return ampr.IsDBNull(index)
        End Function
    End Class

    Friend NotInheritable Class dwo
        Public ampt As SilaPermissionSnapshot
        Public ampu As Func(Of DataRow, Boolean)

        Public Sub New(other As dwo)
            If other IsNot Nothing Then
                Me.ampt = other.ampt
            End If
        End Sub

        Friend Function ampv(item As DataRow) As Boolean
            Return Convert.ToInt64(item("UserNo"), CultureInfo.InvariantCulture) = ampt.UserNo
        End Function
    End Class

    Friend NotInheritable Class dwp
        Public ampw As ReadOnlyDictionary(Of String, Tuple(Of Boolean, Boolean))

        Public Sub New(other As dwp)
            If other IsNot Nothing Then
                Me.ampw = other.ampw
            End If
        End Sub

        ''' <summary>
        ''' Returns Nothing when definition is Nothing or its key is absent. Otherwise useDefault
        ''' picks Item2 and False picks Item1.
        ''' </summary>
        Friend Function ampx(definition As VelratoPermissionDefinition, useDefault As Boolean) As Boolean?
            Dim result As Boolean?
            Dim entry As Tuple(Of Boolean, Boolean) = Nothing
            ' How key case is handled depends on the comparer the dictionary was built with.
            If definition Is Nothing OrElse Not ampw.TryGetValue(definition.PermissionKey, entry) Then
                result = Nothing
            Else
                result = If(useDefault, entry.Item2, entry.Item1)
            End If
            Return result
        End Function
    End Class

    Friend NotInheritable Class dwq
        Public ampy As Long

        Public Sub New(other As dwq)
            If other IsNot Nothing Then
                Me.ampy = other.ampy
            End If
        End Sub
    End Class

    Friend NotInheritable Class dwr
        Public ampz As String
        Public amqa As HashSet(Of String)
        Public amqb As dwq
        Public amqc As Func(Of DataRow, Boolean)
        Public amqd As Func(Of DataRow, Boolean)

        Public Sub New(other As dwr)
            If other IsNot Nothing Then
                Me.ampz = other.ampz
                Me.amqa = other.amqa
            End If
        End Sub

        Friend Function amqe(item As DataRow) As Boolean
            ' Reads the group through amqb, which is not copied by the constructor above.
            Return Convert.ToInt64(item("GroupNo"), CultureInfo.InvariantCulture) = amqb.ampy AndAlso String.Equals(Convert.ToString(item("PermissionKey"), CultureInfo.InvariantCulture), ampz, StringComparison.OrdinalIgnoreCase)
        End Function

        Friend Function amqf(item As DataRow) As Boolean
            ' Key matching here follows amqa's own comparer, not the OrdinalIgnoreCase rule of the
            ' single-key checks.
            Return Convert.ToInt32(item("PrincipalType"), CultureInfo.InvariantCulture) = 1 AndAlso Convert.ToInt64(item("PrincipalID"), CultureInfo.InvariantCulture) = amqb.ampy AndAlso amqa.Contains(Convert.ToString(item("ResourceKey"), CultureInfo.InvariantCulture))
        End Function
    End Class

    Friend NotInheritable Class dws
        Public amqg As Long
        Public amqh As Long
        Public amqi As ISet(Of String)

        ''' <summary>
        ''' All three fields are copied. amqi is shared between both instances, not duplicated.
        ''' </summary>
        Public Sub New(other As dws)
            If other IsNot Nothing Then
                Me.amqg = other.amqg
                Me.amqh = other.amqh
                Me.amqi = other.amqi
            End If
        End Sub

        Friend Function amqj(row As DataRow) As Boolean
            ' An amqg of zero or less never matches, so no audit row is selected without a
            ' positive id.
            Return amqg > 0L AndAlso Convert.ToInt64(row("AuditID"), CultureInfo.InvariantCulture) = amqg
        End Function

        Friend Function amqk(row As DataRow) As Boolean
            Return Convert.ToInt32(row("PrincipalType"), CultureInfo.InvariantCulture) = 1 AndAlso Convert.ToInt64(row("PrincipalID"), CultureInfo.InvariantCulture) = amqh AndAlso amqi.Contains(Convert.ToString(row("ResourceKey"), CultureInfo.InvariantCulture))
        End Function
    End Class

    Friend NotInheritable Class dwt
        Public amql As String
        Public amqm As Long
        Public amqn As IDictionary(Of String, Boolean)
        Public amqo As HashSet(Of String)

        Public Sub New(other As dwt)
            If other IsNot Nothing Then
                Me.amql = other.amql
                Me.amqm = other.amqm
                Me.amqn = other.amqn
                Me.amqo = other.amqo
            End If
        End Sub

        Friend Function amqp(key As String) As String
            ' Builds an "RK" storage key with amql as the third part.
            Return SilaPermissionPriorPolicy.StorageKey("RK", key, amql)
        End Function

        Friend Function amqq(row As DataRow) As Boolean
            ' Which keys match depends on amqn's comparer.
            Return Convert.ToInt64(row("GroupNo"), CultureInfo.InvariantCulture) = amqm AndAlso amqn.ContainsKey(Convert.ToString(row("PermissionKey"), CultureInfo.InvariantCulture))
        End Function

        Friend Function amqr(row As DataRow) As Boolean
            Return Convert.ToInt64(row("GroupNo"), CultureInfo.InvariantCulture) = amqm AndAlso amqn.ContainsKey(Convert.ToString(row("PermissionKey"), CultureInfo.InvariantCulture))
        End Function

        Friend Function amqs(row As DataRow) As Boolean
            ' Only PrincipalType 1 rows for group amqm with a resource key in amqo pass.
            Return Convert.ToInt32(row("PrincipalType"), CultureInfo.InvariantCulture) = 1 AndAlso Convert.ToInt64(row("PrincipalID"), CultureInfo.InvariantCulture) = amqm AndAlso amqo.Contains(Convert.ToString(row("ResourceKey"), CultureInfo.InvariantCulture))
        End Function

        Friend Function amqt(row As DataRow) As Boolean
            Return Convert.ToInt32(row("PrincipalType"), CultureInfo.InvariantCulture) = 1 AndAlso Convert.ToInt64(row("PrincipalID"), CultureInfo.InvariantCulture) = amqm AndAlso amqo.Contains(Convert.ToString(row("ResourceKey"), CultureInfo.InvariantCulture))
        End Function
    End Class

    Friend NotInheritable Class dwu
        Public amqu As HashSet(Of String)

        Friend Function amqv(row As DataRow) As Boolean
            ' The DBNull test comes first, so a null key never matches whatever the set holds.
            Return Not IsDBNull(row("PermissionKey")) AndAlso amqu.Contains(Convert.ToString(row("PermissionKey"), CultureInfo.InvariantCulture))
        End Function
    End Class

    Friend NotInheritable Class dwv
        Public amqw As Long

        Public Sub New(other As dwv)
            If other IsNot Nothing Then
                Me.amqw = other.amqw
            End If
        End Sub

        Friend Function amqx(row As DataRow) As Boolean
            Return Convert.ToInt32(row("PrincipalType"), CultureInfo.InvariantCulture) = 1 AndAlso Convert.ToInt64(row("PrincipalID"), CultureInfo.InvariantCulture) = amqw
        End Function
    End Class

    Friend NotInheritable Class dww
        Public amqy As Long
        Public amqz As ISet(Of String)
        Public amra As ISet(Of String)

        Friend Function amrb(row As DataRow) As Boolean
            Return Convert.ToInt64(row("GroupNo"), CultureInfo.InvariantCulture) = amqy AndAlso amqz.Contains(Convert.ToString(row("PermissionKey"), CultureInfo.InvariantCulture))
        End Function

        Friend Function amrc(row As DataRow) As Boolean
            ' A row passes either as this group's own resource key, or as the row with PrincipalID
            ' 0 whose key equals the "CG" storage key. That second key is compared
            ' case-sensitively, unlike the other resource-key checks.
            Return Convert.ToInt32(row("PrincipalType"), CultureInfo.InvariantCulture) = 1 AndAlso ((Convert.ToInt64(row("PrincipalID"), CultureInfo.InvariantCulture) = amqy AndAlso amra.Contains(Convert.ToString(row("ResourceKey"), CultureInfo.InvariantCulture))) OrElse (Convert.ToInt64(row("PrincipalID"), CultureInfo.InvariantCulture) = 0L AndAlso String.Equals(Convert.ToString(row("ResourceKey"), CultureInfo.InvariantCulture), SilaPermissionPriorPolicy.StorageKey("CG", "", ""), StringComparison.Ordinal)))
        End Function
    End Class

    Friend NotInheritable Class dwx
        Public amrd As SilaPermissionRoleEditStamp
        Public amre As Long
        Public amrf As IDictionary(Of String, Boolean)
        Public amrg As HashSet(Of String)

        Friend Function amrh(key As String) As String
            ' The "N" format gives 32 hex digits with no hyphens, so the key part never contains
            ' "-".
            Return SilaPermissionPriorPolicy.StorageKey("RK", key, amrd.RoleInstance.ToString("N"))
        End Function

        ''' <summary>
        ''' This is inverted: it is True for rows outside group amre, or whose key is not in amrf.
        ''' Rows of this group with a listed key return False.
        ''' </summary>
        Friend Function amri(row As DataRow) As Boolean
            Return Convert.ToInt64(row("GroupNo"), CultureInfo.InvariantCulture) <> amre OrElse Not amrf.ContainsKey(Convert.ToString(row("PermissionKey"), CultureInfo.InvariantCulture))
        End Function

        Friend Function amrj(row As DataRow) As Boolean
            ' This is also inverted: it is True unless the row is PrincipalType 1, belongs to amre
            ' and has a resource key in amrg.
            Return Convert.ToInt32(row("PrincipalType"), CultureInfo.InvariantCulture) <> 1 OrElse Convert.ToInt64(row("PrincipalID"), CultureInfo.InvariantCulture) <> amre OrElse Not amrg.Contains(Convert.ToString(row("ResourceKey"), CultureInfo.InvariantCulture))
        End Function
    End Class

    Friend NotInheritable Class dwy
        Public amrk As Long

        Friend Function amrl(row As DataRow) As Boolean
            ' True for every row of another group, so filtering with it keeps only other groups'
            ' rows.
            Return Convert.ToInt64(row("GroupNo"), CultureInfo.InvariantCulture) <> amrk
        End Function

        Friend Function amrm(row As DataRow) As Boolean
            Return Convert.ToInt64(row("GroupNo"), CultureInfo.InvariantCulture) <> amrk
        End Function

        Friend Function amrn(row As DataRow) As Boolean
            ' True unless the row is PrincipalType 1 for group amrk.
            Return Convert.ToInt32(row("PrincipalType"), CultureInfo.InvariantCulture) <> 1 OrElse Convert.ToInt64(row("PrincipalID"), CultureInfo.InvariantCulture) <> amrk
        End Function
    End Class

    Friend NotInheritable Class dwz
        Public amro As Long

        Public Sub New(other As dwz)
            If other IsNot Nothing Then
                Me.amro = other.amro
            End If
        End Sub
    End Class

    Friend NotInheritable Class dxa
        Public amrp As KeyValuePair(Of String, Boolean)
        Public amrq As dwz

        Public Sub New(other As dxa)
            ' Copies amrp only. amrq must be set before amrr runs.
            If other IsNot Nothing Then
                Me.amrp = other.amrp
            End If
        End Sub

        Friend Function amrr(row As DataRow) As Boolean
            ' The pair's Key is matched ignoring case. Its Boolean value plays no part in the
            ' test.
            Return Convert.ToInt64(row("GroupNo"), CultureInfo.InvariantCulture) = amrq.amro AndAlso String.Equals(Convert.ToString(row("PermissionKey"), CultureInfo.InvariantCulture), amrp.Key, StringComparison.OrdinalIgnoreCase)
        End Function
    End Class

End Class
