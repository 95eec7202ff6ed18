''' <summary>بصمة الجهاز الرئيسي (سيلاً على سيلا) — نفس آلية الاشتراكات.</summary>
'''
''' <remarks>
''' العزل (عقد السيادة، 2026-07): لا يملك هذا الملف إلا <see cref="Fingerprint"/> و <see cref="FingerprintV1"/>
''' — أي كويري Execute SQL جديد واستدعاء Windows API في هذا البند ممنوع. الجهاز ليس له هوية
''' مستقلة عن الترخيص؛ المفتاح المعتمد الواحد هو بصمة الاشتراك (SilaDeviceCrypto.FingerprintV2)
''' التي تُمرَّر من المنسّق. التفاصيل: التوثيق/عقد_السيادة/03_شجرة_استدعاءات_الاشتراك.md
''' </remarks>
Friend NotInheritable Class SilaMainDeviceIdentity
    ''' <summary>
    ''' Only shared members are used, so the class is never instantiated.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>بصمة الجهاز — المفتاح المعتمد الموحّد (FingerprintV2 == بصمة الاشتراك).</summary>
    Public Shared ReadOnly Property Fingerprint As String
        Get
            ' Returns the subscription fingerprint, which is the single key for this device.
            Return TelvaBex.SilaDeviceCrypto.FingerprintV2()
        End Get
    End Property

    ''' <summary>بصمة الجهاز V1 — للتطابق في جدول السيرفرات فقط (دمج القيود القديمة).</summary>
    Public Shared ReadOnly Property FingerprintV1 As String
        Get
            ' Use only for matching older rows in the servers table, never as the device key.
            Return TelvaBex.SilaDeviceCrypto.FingerprintV1()
        End Get
    End Property
End Class
