Imports System.Data.SqlClient

''' <summary>
''' نتيجة قراءة سجل الجهاز الرئيسي قبل تشغيل خادم سيلا ويب: رسالة رفض
''' إن وُجدت، وسطرا وصف للعرض.
''' </summary>
Friend NotInheritable Class SilaWebMainDeviceView

    ''' <summary>رسالة الرفض عند التشغيل، أو فارغة إذا كان التشغيل متاحاً.</summary>
    Public Property Refusal As String = ""

    ''' <summary>السطر الأول: وصف حالة الجهاز الرئيسي.</summary>
    Public Property Caption As String = "—"

    ''' <summary>السطر الثاني: اسم جهاز المالك إن وُجد.</summary>
    Public Property MachineName As String = ""

End Class

''' <summary>
''' بوابة قراءة سجل الجهاز الرئيسي لخادم سيلا ويب. تقرأ السجل عند الطلب
''' وتمرره إلى قاعدة القرار في SilaMainDeviceClaimPolicy.
''' </summary>
Friend NotInheritable Class SilaWebMainDeviceGate

    ''' <summary>بيان جاهز يُعاد بدل القراءة من القاعدة (للاختبار).</summary>
    Friend Shared TestView As SilaWebMainDeviceView

    ''' <summary>
    ''' The private constructor allows no instances; all members are shared.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>يحفظ لقطة سجل الجهاز الرئيسي المقروءة عند بدء التشغيل لتُستهلك مرة واحدة.</summary>
    Friend Shared Sub RememberStartupSnapshot(companyConnectionString As String,
                                              claim As SilaMainDeviceClaimSnapshot)
        ' A blank connection string or a Nothing claim is ignored, and any earlier snapshot stays
        ' in place.
        If Not String.IsNullOrWhiteSpace(companyConnectionString) AndAlso claim IsNot Nothing Then
            SyncLock StartupSnapshotLock
                _startupSnapshotConnection = companyConnectionString
                _startupSnapshot = claim
            End SyncLock
        End If
    End Sub

    ''' <summary>
    ''' Performs the full read, including consuming any startup snapshot, just to get the refusal
    ''' text.
    ''' </summary>
    Public Shared Function Refusal(companyConnectionString As String) As String
        Return Read(companyConnectionString).Refusal
    End Function

    ''' <summary>يقرأ سجل الجهاز الرئيسي ويعيد رسالة الرفض ووصف الحالة.</summary>
    Public Shared Function Read(companyConnectionString As String) As SilaWebMainDeviceView
        ' When TestView is set, the startup snapshot and the database are both bypassed.
        If TestView IsNot Nothing Then Return TestView
        If String.IsNullOrWhiteSpace(companyConnectionString) Then
            Return New SilaWebMainDeviceView With {.Refusal = "تعذر معرفة قاعدة بيانات الشركة."}
        End If
        Try
            ' لقطة بدء التشغيل تُستهلك مرة واحدة، وإلا يُقرأ السجل من القاعدة.
            Dim claim = TakeStartupSnapshot(companyConnectionString)
            If claim Is Nothing Then claim = SilaMainDeviceClaimRepository.Read(companyConnectionString)
            ' The policy calls below take the database clock from the claim rather than the local
            ' clock.
            Dim fingerprint = SilaMainDeviceIdentity.Fingerprint
            Return New SilaWebMainDeviceView With {
                .Refusal = SilaMainDeviceClaimPolicy.LocalWebServerRefusal(claim, claim.DatabaseUtcNow, fingerprint),
                .Caption = SilaMainDeviceClaimPolicy.MainDeviceCaption(claim, claim.DatabaseUtcNow, fingerprint),
                .MachineName = If(SilaMainDeviceClaimPolicy.HasOwner(claim), claim.MachineName, "")
            }
        Catch ex As Exception When TypeOf ex Is SqlException OrElse
                                   TypeOf ex Is InvalidOperationException OrElse
                                   TypeOf ex Is ArgumentException
            ' Only SQL, invalid-operation and argument errors become a refusal view. Any other
            ' exception propagates to the caller.
            Return New SilaWebMainDeviceView With {
                .Refusal = "تعذر قراءة سجل الجهاز الرئيسي لهذه الشركة. تحقق من الاتصال بقاعدة البيانات ثم اضغط «تحديث».",
                .Caption = "تعذر القراءة"
            }
        End Try
    End Function

#Region "سجل بدء التشغيل"

    Private Shared _startupSnapshotConnection As String
    Private Shared _startupSnapshot As SilaMainDeviceClaimSnapshot
    Private Shared ReadOnly StartupSnapshotLock As New Object

    Private Shared Function TakeStartupSnapshot(companyConnectionString As String) _
        As SilaMainDeviceClaimSnapshot
        SyncLock StartupSnapshotLock
            ' The snapshot is returned only for the exact connection string it was saved with,
            ' compared by ordinal. It is then cleared, so later reads go to the database.
            If _startupSnapshot IsNot Nothing AndAlso
               String.Equals(_startupSnapshotConnection, companyConnectionString,
                             StringComparison.Ordinal) Then
                Dim snapshot = _startupSnapshot
                _startupSnapshot = Nothing
                _startupSnapshotConnection = Nothing
                Return snapshot
            End If
        End SyncLock
        Return Nothing
    End Function

#End Region

End Class
