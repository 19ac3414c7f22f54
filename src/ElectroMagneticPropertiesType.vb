''' <summary>
''' Electromagnetic property kinds; NoType is 4, after Orthotropic 2 and Extensive 3.
''' </summary>
Public Enum ElectromagneticPropertiesType
    NoType = 4
    Isotropic = 1
    Orthotropic
    Extensive
End Enum
