' Declares an empty public class, with the DevExpress XtraReports UI namespace imported.
Imports DevExpress.XtraReports.UI
Public Class Rpt_visit_report_2_A5

End Class
