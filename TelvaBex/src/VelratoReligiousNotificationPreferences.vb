''' <summary>
''' Holds four on/off switches for religious notifications: prayer, daily content, occasions and
''' sound.
''' </summary>
Public NotInheritable Class VelratoReligiousNotificationPreferences
    Public Property PrayerNotifications As Boolean
    Public Property DailyContentNotifications As Boolean
    Public Property OccasionNotifications As Boolean
    Public Property SoundEnabled As Boolean
End Class
