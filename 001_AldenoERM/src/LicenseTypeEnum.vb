''' <summary>
''' Distinguishes a runtime license (0) from a design-time license (1).
''' </summary>
Public Enum LicenseTypeEnum
    Runtime = 0
    Designtime = 1
End Enum
