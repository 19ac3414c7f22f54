''' <summary>
''' Fluid property kinds; NoType is 5, one past HerschelBulkley at 4.
''' </summary>
Public Enum FluidPropertiesType
    NoType = 5
    Isotropic = 1
    Orthotropic
    Newtonian
    HerschelBulkley
End Enum
