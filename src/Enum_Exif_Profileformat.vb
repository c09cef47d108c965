''' <summary>
''' Members carry explicit numbers, so inserting or reordering members leaves each stored or
''' compared value unchanged.
''' </summary>
Public Enum WhiteBalanceMode
    Daylight = 0
    Fluorescent = 1
    Tungsten = 2
    Flash = 3
    StandardLightA = 4
    StandardLightB = 5
    StandardLightC = 6
    D55 = 7
    D65 = 8
    D75 = 9
    Other = 10
    Unknown = 11
End Enum

Public Enum FlashMode
    FlashFired = 0
    NoFlash = 1
End Enum

Public Enum ExposureMode
    Manual = 0
    NormalProgram = 1
    AperturePriority = 2
    ShutterPriority = 3
    LowSpeedMode = 4
    HighSpeedMode = 5
    PortraitMode = 6
    LandscapeMode = 7
    Unknown = 8
End Enum

Public Enum ColorRepresentation
    sRGB = 0
    Uncalibrated = 1
End Enum
