Imports System.Data

''' <summary>
''' نتيجة تنفيذ استعلام داخل ورشة التقارير: عند النجاح تحوي الجدول، وعند الإخفاق
''' تحوي رسالة المستخدم ورمز الخطأ.
''' </summary>
Friend NotInheritable Class SilaReportStudioPackRun
  Public Property Ok As Boolean
  ''' <summary>رمز الخطأ إن وجد.</summary>
  Public Property ErrorCode As String = ""
  ''' <summary>رسالة المستخدم عند الإخفاق.</summary>
  Public Property Message As String = ""
  ''' <summary>
  ''' Per the class summary, this holds the table when Ok is True. A failure carries Message and
  ''' ErrorCode instead.
  ''' </summary>
  Public Property Table As DataTable
  ''' <summary>هل اكتملت النتيجة دون بلوغ حد الصفوف؟</summary>
  Public Property Complete As Boolean
  Public Property Verdict As SilaReportStudioSqlGuard.Verdict
  ''' <summary>الفترة المستعملة فعليًا، إن وُجدت.</summary>
  Public Property FromDate As Date?
  ''' <summary>
  ''' Both dates are nullable because a run may use no period.
  ''' </summary>
  Public Property ToDate As Date?
  Public Property ElapsedMs As Long
End Class
