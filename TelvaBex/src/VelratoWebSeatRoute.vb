''' <summary>
''' Which licence route the web seats follow. Grouped, Cloud and Perpetual are seat (points)
''' routes; Legacy and NotVelrato are not; None means no route, and the seats line stays empty.
''' </summary>
Public Enum VelratoWebSeatRoute
    None
    Legacy
    NotVelrato
    Grouped
    Cloud
    Perpetual
End Enum
