Public Enum MaterialProp
    ''' <summary>
    ''' Each First/Last pair bounds one group inclusively: geometric 2 to 34, mechanical 39 to 84,
    ''' thermal 104 to 108, fluid 111 to 120, electromagnetic 121 to 133. Values 35 to 38, 85 to 103
    ''' and 109 to 110 belong to no group.
    ''' </summary>
    FirstGeometric = 2
    LastGeometric = 34
    FirstMechanical = 39
    LastMechanical = 84
    FirstThermal = 104
    LastThermal = 108
    FirstFluid = 111
    LastFluid = 120
    FirstEM = 121
    LastEM = 133
    ''' <summary>
    ''' max is the largest value, 133, so an array indexed by value needs 134 slots. The bound names
    ''' share values with real properties, e.g. Thickness and FirstGeometric are both 2, so ToString
    ''' may return either name.
    ''' </summary>
    max = 133

    Thickness = 2
    Ca = 3
    Cb = 4
    Cc = 5
    Cd = 6
    Ta = 7
    Tb = 8
    Tc = 9
    Td = 10
    La = 11
    Lb = 12
    Lc = 13
    Ia = 14
    Ib = 15
    Ic = 16
    Id = 17
    Recta = 18
    Rectb = 19
    RectThickness = 20
    RoundOD = 21
    RoundID = 22
    Iyy = 23 ' membrane
    Izz = 24 ' plate
    TorsionConstant = 25
    Perimeter = 26
    Area = 27                  ' only available in half-tapered general section
    Area1 = 28                 ' only available in full-tapered general section
    Area2 = 29                 ' tapered general section only
    Perimeter1 = 30            ' tapered general section only
    Perimeter2 = 31            ' tapered general section only
    StressRecoveryY = 32
    StressRecoveryZ = 33
    PlaneStrain = 34

    YoungsModulus = 39
    YoungsModulusU = 40        'not really anisotropic, could be used for orthotropic or isotropic
    YoungsModulusV = 41        'not really anisotropic, could be used for orthotropic or isotropic
    YoungsModulusW = 42        'not really anisotropic, could be used for orthotropic or isotropic
    PoissonRatio = 43
    PoissonRatioUV = 44
    PoissonRatioVW = 45
    PoissonRatioWU = 46
    ShearModulusUV = 47
    ShearModulusVW = 48
    ShearModulusWU = 49
    Density = 50
    ThermalExpansionCoeff = 51
    ThermalExpansionCoeffU = 52
    ThermalExpansionCoeffV = 53
    ThermalExpansionCoeffW = 54
    sQ11 = 55
    sQ12 = 56
    sQ13 = 57
    sQ14 = 58
    sQ15 = 59
    sQ16 = 60
    sQ22 = 61
    sQ23 = 62
    sQ24 = 63
    sQ25 = 64
    sQ26 = 65
    sQ33 = 66
    sQ34 = 67
    sQ35 = 68
    sQ36 = 69
    sQ44 = 70
    sQ45 = 71
    sQ46 = 72
    sQ55 = 73
    sQ56 = 74
    sQ66 = 75
    pQ11 = 76
    pQ12 = 77
    pQ13 = 78
    pQ22 = 79
    pQ23 = 80
    pQ33 = 81
    SpeedOfSound = 82

    SpringConstant = 83
    FreeLength = 84

    ThermalConductivity = 104
    SpecificHeat = 105
    ThermalConductivityU = 106
    ThermalConductivityV = 107
    ThermalConductivityW = 108


    DarcyConstant = 111
    DarcyConstantX = 112
    DarcyConstantY = 113
    DarcyConstantZ = 114
    SpecificStorage = 115
    CriticalStress = 116
    ConsistenceFactor = 117
    Exponentn = 118
    Viscosity = 119
    DynamicViscosity = 120
    Permittivity = 121
    PermittivityU = 122
    PermittivityV = 123
    PermittivityW = 124
    Resistance = 125
    Conductivity = 126
    ConductivityU = 127
    ConductivityV = 128
    ConductivityW = 129
    Permeability = 130
    PermeabilityU = 131
    PermeabilityV = 132
    PermeabilityW = 133

End Enum
