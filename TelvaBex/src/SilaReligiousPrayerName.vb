''' <summary>
''' The day's prayer times in the order of the day; the religious library reads row i as
''' CType(i, SilaReligiousPrayerName), so the values follow its caption order.
''' </summary>
Public Enum SilaReligiousPrayerName
    Fajr = 0
    Sunrise = 1
    Dhuhr = 2
    Asr = 3
    Maghrib = 4
    Isha = 5
End Enum
