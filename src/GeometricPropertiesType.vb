Public Enum GeometricPropertiesType
    ''' <summary>
    ''' NoType is 12, one past TaperedGeneralSection; a new section type needs a value that collides
    ''' with neither, and a default 0 names no member.
    ''' </summary>
    NoType = 12 'unspecified

    Plate = 1 'thickness only
    CSection = 2 '6 parameters
    TSection = 3
    LSection = 4
    ISection = 5
    RectangularBar = 6
    RectangularTube = 7
    CircularBar = 8 'round bar, but not a circular tube (use general instead)

    UniformCircularTube = 9 '3 [radius, thickness, possible offset]
    UniformGeneralSection = 10 '8 [Area, Inertia a, Inertia b, Inertia c, torsion constant, stress recovery y, stress recovery z, possible offset]
    TaperedGeneralSection = 11 '13 [Area1, Area2, Inertia a (first end), Inertia b (at first end), Inertia c (at first end), Inertia a2, Inertia b2, Inertia c2, torsion constant1, torsion constant2, stress recovery y, stress recovery z, possible offset]
End Enum
