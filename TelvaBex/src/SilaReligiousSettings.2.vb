' Stores company-wide religious panel settings in extra columns of dbo.TblProgSetting using
' SqlClient. EnsureSchema adds each column only when the table exists and the column is missing.
' Column defaults match the property defaults of SilaReligiousCompanySettings. Load reads one row
' and Save writes the values to every row of the table. Both name the columns directly, so on a
' database without them, EnsureSchema must run first. SilaReligiousEffectiveSettings holds merged
' values and turns them into notification preferences.
Imports System.Data.SqlClient

Public NotInheritable Class SilaReligiousCompanySettings
    ''' <summary>
    ''' These defaults (panel and the three notification kinds on, sound off) match the column
    ''' DEFAULTs and the ReadBoolean fallbacks in Load. A missing row, a NULL value and a newly
    ''' added column therefore all read the same way.
    ''' </summary>
    Public Property PanelEnabled() As Boolean = True
    ''' <summary>
    ''' Nothing means no company city is set. Save writes it as NULL.
    ''' </summary>
    Public Property CityCode() As String
    Public Property PrayerNotifications() As Boolean = True
    Public Property DailyContentNotifications() As Boolean = True
    Public Property OccasionNotifications() As Boolean = True
    Public Property NotificationSound() As Boolean = False
End Class

Public NotInheritable Class SilaReligiousEffectiveSettings
    Public Property PanelEnabled() As Boolean
    Public Property CityCode() As String
    Public Property PrayerNotifications() As Boolean
    Public Property DailyContentNotifications() As Boolean
    Public Property OccasionNotifications() As Boolean
    Public Property NotificationSound() As Boolean

    ''' <summary>
    ''' Only the four notification flags are copied. PanelEnabled and CityCode are not part of the
    ''' preferences object.
    ''' </summary>
    Public Function ToNotificationPreferences() As VelratoReligiousNotificationPreferences
        Return New VelratoReligiousNotificationPreferences With {
            .PrayerNotifications = PrayerNotifications,
            .DailyContentNotifications = DailyContentNotifications,
            .OccasionNotifications = OccasionNotifications,
            .SoundEnabled = NotificationSound
        }
    End Function
End Class

Public NotInheritable Class SilaReligiousSettingsRepository
    Private ReadOnly _connectionString As String

    Public Sub New(connectionString As String)
        ' The constructor only checks that the string is non-blank. No connection is opened until
        ' a method runs.
        If String.IsNullOrWhiteSpace(connectionString) Then
            Throw New ArgumentException("Connection string is required.", NameOf(connectionString))
        End If

        _connectionString = connectionString
    End Sub

    ''' <summary>
    ''' Each ALTER is guarded by OBJECT_ID and COL_LENGTH, so the script can be rerun. Existing
    ''' columns are skipped, and a missing table makes every statement do nothing. WITH VALUES fills
    ''' the default into existing rows. ReligiousCityCode is the only nullable column, and its
    ''' nvarchar(32) size matches the parameter size used in Save.
    ''' </summary>
    Public Shared Function BuildEnsureSchemaSql() As String
        Return String.Join(Environment.NewLine, New String() {
            "IF OBJECT_ID(N'dbo.TblProgSetting', N'U') IS NOT NULL AND COL_LENGTH(N'dbo.TblProgSetting', N'ReligiousPanelEnabled') IS NULL",
            "    ALTER TABLE dbo.TblProgSetting ADD ReligiousPanelEnabled bit NOT NULL CONSTRAINT DF_TblProgSetting_ReligiousPanelEnabled DEFAULT(1) WITH VALUES;",
            "IF OBJECT_ID(N'dbo.TblProgSetting', N'U') IS NOT NULL AND COL_LENGTH(N'dbo.TblProgSetting', N'ReligiousCityCode') IS NULL",
            "    ALTER TABLE dbo.TblProgSetting ADD ReligiousCityCode nvarchar(32) NULL;",
            "IF OBJECT_ID(N'dbo.TblProgSetting', N'U') IS NOT NULL AND COL_LENGTH(N'dbo.TblProgSetting', N'ReligiousPrayerNotifications') IS NULL",
            "    ALTER TABLE dbo.TblProgSetting ADD ReligiousPrayerNotifications bit NOT NULL CONSTRAINT DF_TblProgSetting_ReligiousPrayerNotifications DEFAULT(1) WITH VALUES;",
            "IF OBJECT_ID(N'dbo.TblProgSetting', N'U') IS NOT NULL AND COL_LENGTH(N'dbo.TblProgSetting', N'ReligiousDailyContentNotifications') IS NULL",
            "    ALTER TABLE dbo.TblProgSetting ADD ReligiousDailyContentNotifications bit NOT NULL CONSTRAINT DF_TblProgSetting_ReligiousDailyContentNotifications DEFAULT(1) WITH VALUES;",
            "IF OBJECT_ID(N'dbo.TblProgSetting', N'U') IS NOT NULL AND COL_LENGTH(N'dbo.TblProgSetting', N'ReligiousOccasionNotifications') IS NULL",
            "    ALTER TABLE dbo.TblProgSetting ADD ReligiousOccasionNotifications bit NOT NULL CONSTRAINT DF_TblProgSetting_ReligiousOccasionNotifications DEFAULT(1) WITH VALUES;",
            "IF OBJECT_ID(N'dbo.TblProgSetting', N'U') IS NOT NULL AND COL_LENGTH(N'dbo.TblProgSetting', N'ReligiousNotificationSound') IS NULL",
            "    ALTER TABLE dbo.TblProgSetting ADD ReligiousNotificationSound bit NOT NULL CONSTRAINT DF_TblProgSetting_ReligiousNotificationSound DEFAULT(0) WITH VALUES;"
        })
    End Function

    Public Sub EnsureSchema()
        ' The DDL runs inside an action handed to VelratoStartupSchemaGate.EnsureOnce. The gate is
        ' keyed by this class's name plus the connection string and decides whether the action
        ' runs.
        VelratoStartupSchemaGate.EnsureOnce(
            NameOf(SilaReligiousSettingsRepository) & ".EnsureSchema",
            _connectionString,
            Sub()
                Using connection As New SqlConnection(_connectionString)
                    Using command As New SqlCommand(BuildEnsureSchemaSql(), connection)
                        ' The command timeout is 30 seconds for the whole batch of ALTER
                        ' statements.
                        command.CommandTimeout = 30
                        connection.Open()
                        command.ExecuteNonQuery()
                    End Using
                End Using
            End Sub)
    End Sub

    Public Function Load() As SilaReligiousCompanySettings
        Using connection As New SqlConnection(_connectionString)
            Using command As New SqlCommand(
                "SELECT TOP (1) " &
                "ReligiousPanelEnabled, " &
                "ReligiousCityCode, " &
                "ReligiousPrayerNotifications, " &
                "ReligiousDailyContentNotifications, " &
                "ReligiousOccasionNotifications, " &
                "ReligiousNotificationSound " &
                "FROM dbo.TblProgSetting",
                connection)
                connection.Open()

                ' SingleRow tells the reader only the first row is wanted. The column order in the
                ' SELECT fixes ordinals 0 to 5 used below.
                Using reader As SqlDataReader = command.ExecuteReader(CommandBehavior.SingleRow)
                    If Not reader.Read() Then
                        ' An empty table gives the same defaults as a fresh settings object.
                        Return New SilaReligiousCompanySettings()
                    End If

                    Return New SilaReligiousCompanySettings With {
                        .PanelEnabled = ReadBoolean(reader, 0, True),
                        .CityCode = If(reader.IsDBNull(1), Nothing, reader.GetString(1).Trim()),
                        .PrayerNotifications = ReadBoolean(reader, 2, True),
                        .DailyContentNotifications = ReadBoolean(reader, 3, True),
                        .OccasionNotifications = ReadBoolean(reader, 4, True),
                        .NotificationSound = ReadBoolean(reader, 5, False)
                    }
                End Using
            End Using
        End Using
    End Function

    Public Sub Save(settings As SilaReligiousCompanySettings)
        If settings Is Nothing Then
            Throw New ArgumentNullException(NameOf(settings))
        End If

        Using connection As New SqlConnection(_connectionString)
            ' The UPDATE has no WHERE clause, so it sets every row. When the table is empty,
            ' nothing is written and no error is raised.
            Using command As New SqlCommand(
                "UPDATE dbo.TblProgSetting SET " &
                "ReligiousPanelEnabled=@PanelEnabled, " &
                "ReligiousCityCode=@CityCode, " &
                "ReligiousPrayerNotifications=@PrayerNotifications, " &
                "ReligiousDailyContentNotifications=@DailyContentNotifications, " &
                "ReligiousOccasionNotifications=@OccasionNotifications, " &
                "ReligiousNotificationSound=@NotificationSound",
                connection)
                command.Parameters.Add("@PanelEnabled", SqlDbType.Bit).Value = settings.PanelEnabled
                ' A blank city code is written as NULL, and any other code is trimmed. CObj lets
                ' both branches of If share the Object type.
                command.Parameters.Add("@CityCode", SqlDbType.NVarChar, 32).Value =
                    If(String.IsNullOrWhiteSpace(settings.CityCode), CObj(DBNull.Value), settings.CityCode.Trim())
                command.Parameters.Add("@PrayerNotifications", SqlDbType.Bit).Value = settings.PrayerNotifications
                command.Parameters.Add("@DailyContentNotifications", SqlDbType.Bit).Value = settings.DailyContentNotifications
                command.Parameters.Add("@OccasionNotifications", SqlDbType.Bit).Value = settings.OccasionNotifications
                command.Parameters.Add("@NotificationSound", SqlDbType.Bit).Value = settings.NotificationSound

                connection.Open()
                command.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' A NULL value returns the caller's default. Otherwise Convert.ToBoolean takes a bit value and
    ''' also accepts numeric values, where nonzero means True.
    ''' </summary>
    Private Shared Function ReadBoolean(reader As SqlDataReader, ordinal As Integer, defaultValue As Boolean) As Boolean
        If reader.IsDBNull(ordinal) Then
            Return defaultValue
        End If

        Return Convert.ToBoolean(reader.GetValue(ordinal))
    End Function
End Class
