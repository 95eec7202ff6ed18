Imports System.Data.SqlClient

Public NotInheritable Class SilaManufacturingReviewSource
  Public Property OccurrenceID As Int64
  Public Property ReminderID As Int64
  Public Property FatoraID As Int64
  Public Property SheetID As Int64
  Public Property RecipientDone As Boolean
  Friend Property SourceRevision As String
  Friend Property ReasonCodes As String
  Friend Property ExpectedTarget As Int64
  Friend Property ReadRecorded As Boolean
  Friend Property DeliveryState As Integer
  Friend Property ExpectedRequester As Int64
End Class

Public NotInheritable Class SilaManufacturingReviewIssue
  Public Property Reason As SilaManufacturingReviewReason
  Public Property MovementID As Int64
  Public Property ItemID As Int64
  Public Property JardSessionLineID As Int64
End Class

Public NotInheritable Class SilaManufacturingAutoCorrection
  Public Const ColumnName As String = "ManufacturingEffectiveCorrection"
  Private Sub New()
  End Sub

  ''' <summary>
  ''' Reads the flag through the shared OBJ connection and returns False whenever it cannot tell, so
  ''' any exception, a missing connection or a missing column all leave the correction off.
  ''' </summary>
  Public Shared Function Enabled() As Boolean
    Try
      If OBJ Is Nothing OrElse OBJ.SQLconn Is Nothing Then Return False
      If Convert.ToDecimal(OBJ.ToDec(OBJ.GetValue("SELECT CASE WHEN COL_LENGTH(N'dbo.TblProgSetting',N'ManufacturingEffectiveCorrection') IS NULL THEN 0 ELSE 1 END AS HasColumn", "HasColumn"), Nothing), Globalization.CultureInfo.InvariantCulture) <> 1D Then Return False
      Dim raw As String = OBJ.GetValue("SELECT TOP(1) ManufacturingEffectiveCorrection FROM TblProgSetting WHERE ISNULL(ProgGroupNo,0)=0 ORDER BY IDNumber", ColumnName)
      ' A blank or NULL setting counts as enabled, so the correction is on by default once the
      ' column exists.
      If String.IsNullOrWhiteSpace(raw) Then Return True
      Return Convert.ToDecimal(OBJ.ToDec(raw, Nothing), Globalization.CultureInfo.InvariantCulture) <> 0D
    Catch
      Return False
    End Try
  End Function

  ''' <summary>
  ''' Uses the caller's connection and transaction, so it sees that transaction's uncommitted
  ''' setting changes; unlike Enabled, it lets exceptions reach the caller.
  ''' </summary>
  Friend Shared Function EnabledWithin(con As SqlConnection, tx As SqlTransaction) As Boolean
    Using cmd As New SqlCommand("SELECT CASE WHEN OBJECT_ID(N'dbo.TblProgSetting',N'U') IS NOT NULL AND COL_LENGTH(N'dbo.TblProgSetting',N'ManufacturingEffectiveCorrection') IS NOT NULL THEN 1 ELSE 0 END", con, tx)
      If Convert.ToInt32(cmd.ExecuteScalar(), Globalization.CultureInfo.InvariantCulture) <> 1 Then Return False
    End Using
    Using cmd As New SqlCommand("SELECT TOP(1) CONVERT(int,ISNULL(ManufacturingEffectiveCorrection,1)) FROM dbo.TblProgSetting WHERE ISNULL(ProgGroupNo,0)=0 ORDER BY IDNumber", con, tx)
      Dim value = cmd.ExecuteScalar()
      If value Is Nothing OrElse value Is DBNull.Value Then Return True
      Return Convert.ToInt32(value, Globalization.CultureInfo.InvariantCulture) <> 0
    End Using
  End Function
End Class

''' <summary>
''' Derives from InvalidOperationException, so handlers written for that type also catch it; the
''' inner exception is kept for diagnosis.
''' </summary>
Public NotInheritable Class SilaManufacturingReviewCommitUnknownException
	Inherits InvalidOperationException

	Public Sub New(inner As Exception)
		MyBase.New("المسودة محفوظة ولم تُعتمد. تعذر تأكيد تسجيل طلب المراجعة؛ أعد قراءة الطلب المحفوظ قبل إعادة التكليف.", inner)
	End Sub
End Class
