''' <summary>
''' Two clinical record kinds; DoctorEncounter is zero and so the default.
''' </summary>
Public Enum ClinicalRecordKind
    DoctorEncounter
    PatientClinicalForm
End Enum
