' Holds one clinical encounter: its linked visit, patient, doctor and clinic numbers, date, type,
' status, version and parent encounter, and the summary texts. It has no behaviour of its own. The
' follow-up date is held as text, unlike EncounterDate.
Option Explicit On

Imports System.Data.SqlClient

Public Class MedicalEncounterSnapshot
    Public Property EncounterID As Long
    Public Property FatoraID As Long
    Public Property SickNo As Long
    Public Property DocNo As Long
    Public Property EiadaNo As Long
    Public Property EiadaTypeNo As Long
    Public Property EncounterDate As Date
    Public Property EncounterType As String
    Public Property Status As String
    Public Property VersionNo As Long
    Public Property ParentEncounterID As Long
    Public Property ChiefComplaint As String
    Public Property SubjectiveSummary As String
    Public Property ObjectiveSummary As String
    Public Property AssessmentSummary As String
    Public Property PlanSummary As String
    Public Property PatientInstructions As String
    Public Property FollowUpDateText As String
End Class
