''' <summary>
''' Mechanical property kinds; NoType is 7, one past Laminate at 6.
''' </summary>
Public Enum MechanicalPropertiesType
    NoType = 7
    Isotropic = 1
    Orthotropic
    AnisotropicSolid
    AnisotropicPlate
    Spring
    Laminate
End Enum
