''' <summary>Whether a Hijri day in the calendar package is expected, confirmed, or waits for moon sighting.</summary>
Public Enum SilaReligiousHijriStatus
    Expected
    Confirmed
    Moonspotting
End Enum
