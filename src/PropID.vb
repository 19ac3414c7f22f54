''' <summary>
''' Analysis parameter keys; EigenMatrixSolver is 24, placed after MAX in the source but numbered
''' between DRSolver 23 and EigenShiftPoint 25.
''' </summary>
Public Enum PropID
    LoadCases = 1
    NumberOfTimeSteps = 2
    NumberOfModes = 3
    Out_outfile = 5
    Out_stiffnessfile = 6
    Out_massfile = 7
    Out_loadvectorfile = 8
    Out_DOFreorderfile = 9
    Out_SquareMatrixOutput = 10
    CyclicSymmetry = 11
    PermitivityOfFreeSpace = 12
    PermeabilityOfFreeSpace = 13
    StefanBoltzmann = 14

    GPS_gravX = 15 ' gravitational constants
    GPS_gravY = 16
    GPS_gravZ = 17
    GPS_Angular_Velocity = 18
    StressStiffening = 19

    GPF_RELAX = 20 ' general parameters for FSI
    GPF_TOL = 21
    TimeStep = 22
    DRSolver = 23
    ''' <summary>
    ''' MAX equals EigenShiftPoint at 25, so a loop up to MAX includes it.
    ''' </summary>
    MAX = 25

    EigenMatrixSolver = 24
    EigenShiftPoint = 25
End Enum
