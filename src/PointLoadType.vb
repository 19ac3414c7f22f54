''' <summary>
''' Per-node degree-of-freedom and load kinds, from forces and displacements to fluid, thermal and
''' electromagnetic quantities. Invalid is 0, and the kinds run from 1 to 46, so an array indexed 0
''' to MaxTypes covers every one.
''' </summary>
Public Enum PointLoadType
    MaxTypes = 46
    Invalid = 0
    ForceX = 1
    ForceY = 2
    ForceZ = 3
    MomX = 4
    MomY = 5
    MomZ = 6
    NonNewtonianLoad = 7
    DisplX = 8
    DisplY = 9
    DisplZ = 10
    RotX = 11
    RotY = 12
    RotZ = 13
    VelX = 14
    VelY = 15
    VelZ = 16
    AngVelX = 17
    AngVelY = 18
    AngVelZ = 19
    AccX = 20
    AccY = 21
    AccZ = 22
    StartVelX = 23
    StartVelY = 24
    StartPressure = 25
    EffectiveViscosity = 26
    Pressure = 27
    Velocity = 28
    FlowRate = 29
    StreamFunction = 30
    VelocityPotential = 31
    Voltage = 32
    Current = 33
    PointCharge = 34
    Temperature = 35
    HeatFlux = 36
    MagneticFieldStrength = 37
    MagneticPotential = 38
    TransformRX = 39
    TransformRY = 40
    TransformRZ = 41
    PointMass = 42
    RotationalInertiaX = 43
    RotationalInertiaY = 44
    RotationalInertiaZ = 45
    ''' <summary>
    ''' ThermalStrainRefTemperature shares the value 46 with DeformationCouple_z, so converting 46
    ''' to a name can return either.
    ''' </summary>
    ThermalStrainRefTemperature = 46
    ' The last type, which ends the range of every node load and constraint.
    DeformationCouple_z = MaxTypes
End Enum
