''' <summary>
''' Thermal property kinds; NoType is 4, one past OrthotropicLocal at 3.
''' </summary>
Public Enum ThermalPropertiesType
    NoType = 4
    Isotropic = 1
    TempDependent
    OrthotropicLocal
End Enum
