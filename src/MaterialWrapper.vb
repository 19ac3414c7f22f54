' Wraps one MaterialProperties object and turns its stored values into quantities an analysis
' needs: section area, perimeter, principal second moments and torsion constant from the geometric
' type; a 3D elasticity matrix and layered plate/shell stiffness from the mechanical type; and
' per-axis electromagnetic values from the EM type. Each calculation first reads the relevant type
' property and then chooses which stored values to fetch through the default Prop indexer, so
' results only mean something when the type and the stored values agree. Thermal and
' temperature-dependent members pass straight through to the wrapped object. A missing material is
' replaced at construction by a fresh MaterialProperties, and IsNothing and ToString report that
' case, so callers need no null checks.
Imports Lisa8.MaterialProp

Friend Class MaterialWrapper

    ''' <summary>
    ''' Public and settable, so outside code can swap the wrapped object; every member reads through
    ''' it at call time, so a swap changes all later results, while IsNothing keeps reporting what
    ''' the constructor saw.
    ''' </summary>
    Public ActualMaterial As MaterialProperties
    ''' <summary>
    ''' Set only by the constructor, and only when it received Nothing; exposed through IsNothing.
    ''' </summary>
    Private NotARealMaterial As Boolean

    Public Sub New(ByVal materialObject As MaterialProperties)
        ' A null argument is replaced by a freshly constructed MaterialProperties so every member
        ' below can dereference ActualMaterial without checking, and the flag remembers that no
        ' real material was supplied.
        If materialObject Is Nothing Then
            ActualMaterial = New MaterialProperties
            NotARealMaterial = True
        Else
            ActualMaterial = materialObject
        End If
    End Sub

#Region "Material type"

    ''' <summary>
    ''' Each type property reads the wrapped object's current value on every call; the Calc methods
    ''' below branch on these, so the type decides which stored values are consulted.
    ''' </summary>
    Public ReadOnly Property GeometricType() As GeometricPropertiesType
        Get
            Return ActualMaterial.GeometricType
        End Get
    End Property

    Public ReadOnly Property MechanicalType() As MechanicalPropertiesType
        Get
            Return ActualMaterial.MechanicalType
        End Get
    End Property

    Public ReadOnly Property ThermalType() As ThermalPropertiesType
        Get
            Return ActualMaterial.ThermalType
        End Get
    End Property

    Public ReadOnly Property FluidType() As FluidPropertiesType
        Get
            Return ActualMaterial.FluidType
        End Get
    End Property

    Public ReadOnly Property EMType() As ElectromagneticPropertiesType
        Get
            Return ActualMaterial.EMType
        End Get
    End Property

#End Region

#Region "Get every prop"

    ''' <summary>
    ''' Default indexer, so wrapper(MaterialProp.X) reads the wrapped value; every Calc method
    ''' fetches its inputs this way. What comes back for a value that was never stored is decided by
    ''' MaterialProperties, and HasProp lets callers check first.
    ''' </summary>
    Default Public ReadOnly Property Prop(ByVal PropertyID As MaterialProp) As Double
        Get
            Return ActualMaterial(PropertyID)
        End Get
    End Property

    Public ReadOnly Property HasProp(ByVal PropertyID As MaterialProp) As Boolean
        Get
            Return ActualMaterial.HasProp(PropertyID)
        End Get
    End Property

    Public ReadOnly Property Name() As String
        Get
            Return ActualMaterial.Name
        End Get
    End Property

#End Region

#Region "Geometry"

    ''' <summary>
    ''' General sections return the stored area directly (tapered ones Area1, paired with Area2 in
    ''' CalcArea2); standard shapes pass their dimensions to BeamShapes.Shape_Area with a negative
    ''' shape code, the same code each shape uses in CalcPrincIyy, CalcPrincIzz and
    ''' CalcTorsionConstant. Unlisted geometric types, such as a plate, give 0.
    ''' </summary>
    Public Function CalcArea1() As Double
        Select Case GeometricType
            Case GeometricPropertiesType.UniformGeneralSection
                Return Prop(MaterialProp.Area)
            Case GeometricPropertiesType.TaperedGeneralSection
                Return Prop(MaterialProp.Area1)
            Case GeometricPropertiesType.UniformCircularTube
                ' Circular shapes store diameters but pass them halved: RoundOD 50 and RoundID 40
                ' reach Shape_Area as 25 and 20.
                Return BeamShapes.Shape_Area(-7, Prop(MaterialProp.RoundOD) / 2, Prop(MaterialProp.RoundID) / 2, 0, 0)
            Case GeometricPropertiesType.CircularBar
                Return BeamShapes.Shape_Area(-8, Prop(MaterialProp.RoundOD) / 2, 0, 0, 0)
            Case GeometricPropertiesType.CSection
                Return BeamShapes.Shape_Area(-1, Prop(MaterialProp.Ca), Prop(MaterialProp.Cb), Prop(MaterialProp.Cc), Prop(MaterialProp.Cd))
            Case GeometricPropertiesType.ISection
                Return BeamShapes.Shape_Area(-4, Prop(MaterialProp.Ia), Prop(MaterialProp.Ib), Prop(MaterialProp.Ic), Prop(MaterialProp.Id))
            Case GeometricPropertiesType.LSection
                ' Shapes with fewer than four dimensions pad the unused trailing arguments with 0,
                ' as the L section, bars and rectangular tube do here.
                Return BeamShapes.Shape_Area(-3, Prop(MaterialProp.La), Prop(MaterialProp.Lb), Prop(MaterialProp.Lc), 0)
            Case GeometricPropertiesType.TSection
                Return BeamShapes.Shape_Area(-2, Prop(MaterialProp.Ta), Prop(MaterialProp.Tb), Prop(MaterialProp.Tc), Prop(MaterialProp.Td))
            Case GeometricPropertiesType.RectangularBar
                Return BeamShapes.Shape_Area(-6, Prop(MaterialProp.Recta), Prop(MaterialProp.Rectb), _
                    0, 0)
            Case GeometricPropertiesType.RectangularTube
                Return BeamShapes.Shape_Area(-5, Prop(MaterialProp.Recta), Prop(MaterialProp.Rectb), Prop(MaterialProp.RectThickness), 0)
            Case Else
                Return 0
        End Select
    End Function

    ''' <summary>
    ''' Only tapered general sections store a separate second value; every other type has one
    ''' constant section, so this falls back to CalcArea1.
    ''' </summary>
    Public Function CalcArea2() As Double
        Select Case GeometricType
            Case GeometricPropertiesType.TaperedGeneralSection
                Return Prop(MaterialProp.Area2)
            Case Else
                Return CalcArea1()
        End Select
    End Function

    ''' <summary>
    ''' Tapered sections read Perimeter1 and uniform general sections Perimeter; standard shapes
    ''' compute it from their dimensions, and unlisted types give 0.
    ''' </summary>
    Public Function CalcPerimeter1() As Double
        Select Case GeometricType
            Case GeometricPropertiesType.TaperedGeneralSection
                Return Prop(MaterialProp.Perimeter1)
            Case GeometricPropertiesType.UniformGeneralSection
                Return Prop(MaterialProp.Perimeter)
            Case GeometricPropertiesType.UniformCircularTube
                ' A tube counts both outer and inner circumference from the diameters: OD 50 and
                ' ID 40 give pi * 90, about 282.7.
                Return Math.PI * Prop(MaterialProp.RoundOD) + Math.PI * Prop(MaterialProp.RoundID)
            Case GeometricPropertiesType.CircularBar
                Return Math.PI * Prop(MaterialProp.RoundOD)
            Case GeometricPropertiesType.CSection
                ' Algebraically the Cc terms cancel and this equals 4 * Ca + 2 * Cb - 2 * Cd; for
                ' example Ca 10, Cb 5, Cd 1 gives 48.
                Return 2 * Prop(MaterialProp.Ca) + Prop(MaterialProp.Cb) + 2 * Prop(MaterialProp.Cc) + Prop(MaterialProp.Cb) - 2 * Prop(MaterialProp.Cc) + 2 * (Prop(MaterialProp.Ca) - Prop(MaterialProp.Cd))
            Case GeometricPropertiesType.ISection
                ' Equals 4 * Ib + 2 * Ia - 2 * Id; Ia 10, Ib 8, Id 1 gives 32 + 20 - 2 = 50.
                Return 2 * Prop(MaterialProp.Ib) + 2 * Prop(MaterialProp.Ia) + 2 * (Prop(MaterialProp.Ib) - Prop(MaterialProp.Id))
            Case GeometricPropertiesType.LSection
                Return 2 * Prop(MaterialProp.La) + 2 * Prop(MaterialProp.Lb)
            Case GeometricPropertiesType.TSection
                Return 2 * Prop(MaterialProp.Ta) + 2 * Prop(MaterialProp.Tc) + 2 * Prop(MaterialProp.Td)
            Case GeometricPropertiesType.RectangularBar
                Return 2 * Prop(MaterialProp.Recta) + 2 * Prop(MaterialProp.Rectb)
            Case GeometricPropertiesType.RectangularTube
                ' Outer rectangle plus an inner one shrunk by the wall thickness on each side:
                ' Recta 10, Rectb 6, RectThickness 1 gives 32 + 16 + 8 = 56.
                Return 2 * Prop(MaterialProp.Recta) + 2 * Prop(MaterialProp.Rectb) + 2 * (Prop(MaterialProp.Recta) - 2 * _
                    Prop(MaterialProp.RectThickness)) + 2 * (Prop(MaterialProp.Rectb) - 2 * Prop(MaterialProp.RectThickness))
            Case Else
                Return 0
        End Select
    End Function

    ''' <summary>
    ''' As with CalcArea2, only tapered general sections read a separate second value; all others
    ''' repeat CalcPerimeter1.
    ''' </summary>
    Public Function CalcPerimeter2() As Double
        Select Case GeometricType
            Case GeometricPropertiesType.TaperedGeneralSection
                Return Prop(MaterialProp.Perimeter2)
            Case Else
                Return CalcPerimeter1()
        End Select
    End Function

    ''' <summary>
    ''' Uniform general sections return the stored Iyy; standard shapes call BeamShapes.Princ_Iyy
    ''' with the same shape codes and argument order as CalcArea1. Tapered and unlisted types reach
    ''' the empty Case Else, and a VB Function that ends without Return yields the Double default,
    ''' 0.
    ''' </summary>
    Public Function CalcPrincIyy() As Double
        Select Case GeometricType
            Case GeometricPropertiesType.UniformGeneralSection
                Return Prop(MaterialProp.Iyy)
            Case GeometricPropertiesType.CSection
                Return BeamShapes.Princ_Iyy(-1, Prop(MaterialProp.Ca), Prop(MaterialProp.Cb), Prop(MaterialProp.Cc), Prop(MaterialProp.Cd))
            Case GeometricPropertiesType.TSection
                Return BeamShapes.Princ_Iyy(-2, Prop(MaterialProp.Ta), Prop(MaterialProp.Tb), Prop(MaterialProp.Tc), Prop(MaterialProp.Td))
            Case GeometricPropertiesType.LSection
                Return BeamShapes.Princ_Iyy(-3, Prop(MaterialProp.La), Prop(MaterialProp.Lb), Prop(MaterialProp.Lc), 0)
            Case GeometricPropertiesType.ISection
                Return BeamShapes.Princ_Iyy(-4, Prop(MaterialProp.Ia), Prop(MaterialProp.Ib), Prop(MaterialProp.Ic), Prop(MaterialProp.Id))
            Case GeometricPropertiesType.CircularBar
                Return BeamShapes.Princ_Iyy(-8, Prop(MaterialProp.RoundOD) / 2, 0, 0, 0)
            Case GeometricPropertiesType.UniformCircularTube
                Return BeamShapes.Princ_Iyy(-7, Prop(MaterialProp.RoundOD) / 2, Prop(MaterialProp.RoundID) / 2, 0, 0)
            Case GeometricPropertiesType.RectangularBar
                Return BeamShapes.Princ_Iyy(-6, Prop(MaterialProp.Recta), Prop(MaterialProp.Rectb), 0, 0)
            Case GeometricPropertiesType.RectangularTube
                Return BeamShapes.Princ_Iyy(-5, Prop(MaterialProp.Recta), Prop(MaterialProp.Rectb), Prop(MaterialProp.RectThickness), 0)
            Case Else
        End Select
    End Function

    ''' <summary>
    ''' Same dispatch as CalcPrincIyy, reading Izz or calling BeamShapes.Princ_Izz; tapered and
    ''' unlisted types likewise return 0.
    ''' </summary>
    Public Function CalcPrincIzz() As Double
        Select Case GeometricType
            Case GeometricPropertiesType.UniformGeneralSection
                Return Prop(MaterialProp.Izz)
            Case GeometricPropertiesType.CSection
                Return BeamShapes.Princ_Izz(-1, Prop(MaterialProp.Ca), Prop(MaterialProp.Cb), Prop(MaterialProp.Cc), Prop(MaterialProp.Cd))
            Case GeometricPropertiesType.TSection
                Return BeamShapes.Princ_Izz(-2, Prop(MaterialProp.Ta), Prop(MaterialProp.Tb), Prop(MaterialProp.Tc), Prop(MaterialProp.Td))
            Case GeometricPropertiesType.LSection
                Return BeamShapes.Princ_Izz(-3, Prop(MaterialProp.La), Prop(MaterialProp.Lb), Prop(MaterialProp.Lc), 0)
            Case GeometricPropertiesType.ISection
                Return BeamShapes.Princ_Izz(-4, Prop(MaterialProp.Ia), Prop(MaterialProp.Ib), Prop(MaterialProp.Ic), Prop(MaterialProp.Id))
            Case GeometricPropertiesType.CircularBar
                Return BeamShapes.Princ_Izz(-8, Prop(MaterialProp.RoundOD) / 2, 0, 0, 0)
            Case GeometricPropertiesType.UniformCircularTube
                Return BeamShapes.Princ_Izz(-7, Prop(MaterialProp.RoundOD) / 2, Prop(MaterialProp.RoundID) / 2, 0, 0)
            Case GeometricPropertiesType.RectangularBar
                Return BeamShapes.Princ_Izz(-6, Prop(MaterialProp.Recta), Prop(MaterialProp.Rectb), 0, 0)
            Case GeometricPropertiesType.RectangularTube
                Return BeamShapes.Princ_Izz(-5, Prop(MaterialProp.Recta), Prop(MaterialProp.Rectb), Prop(MaterialProp.RectThickness), 0)
            Case Else
        End Select
    End Function

    ''' <summary>
    ''' Same dispatch again: the stored TorsionConstant for uniform general sections,
    ''' BeamShapes.Shape_J for standard shapes, and 0 otherwise because the Function ends without
    ''' Return.
    ''' </summary>
    Public Function CalcTorsionConstant() As Double
        Select Case GeometricType
            Case GeometricPropertiesType.UniformGeneralSection
                Return Prop(MaterialProp.TorsionConstant)
            Case GeometricPropertiesType.CSection
                Return BeamShapes.Shape_J(-1, Prop(MaterialProp.Ca), Prop(MaterialProp.Cb), Prop(MaterialProp.Cc), Prop(MaterialProp.Cd))
            Case GeometricPropertiesType.TSection
                Return BeamShapes.Shape_J(-2, Prop(MaterialProp.Ta), Prop(MaterialProp.Tb), Prop(MaterialProp.Tc), Prop(MaterialProp.Td))
            Case GeometricPropertiesType.LSection
                Return BeamShapes.Shape_J(-3, Prop(MaterialProp.La), Prop(MaterialProp.Lb), Prop(MaterialProp.Lc), 0)
            Case GeometricPropertiesType.ISection
                Return BeamShapes.Shape_J(-4, Prop(MaterialProp.Ia), Prop(MaterialProp.Ib), Prop(MaterialProp.Ic), Prop(MaterialProp.Id))
            Case GeometricPropertiesType.CircularBar
                Return BeamShapes.Shape_J(-8, Prop(MaterialProp.RoundOD) / 2, 0, 0, 0)
            Case GeometricPropertiesType.UniformCircularTube
                Return BeamShapes.Shape_J(-7, Prop(MaterialProp.RoundOD) / 2, Prop(MaterialProp.RoundID) / 2, 0, 0)
            Case GeometricPropertiesType.RectangularBar
                Return BeamShapes.Shape_J(-6, Prop(MaterialProp.Recta), Prop(MaterialProp.Rectb), 0, 0)
            Case GeometricPropertiesType.RectangularTube
                Return BeamShapes.Shape_J(-5, Prop(MaterialProp.Recta), Prop(MaterialProp.Rectb), Prop(MaterialProp.RectThickness), 0)
            Case Else
        End Select
    End Function

#End Region

#Region "Mechanics"

    ''' <summary>
    ''' Builds a 6x6 matrix relating six strain components to six stresses. VB sizes C(6, 6) as 7x7
    ''' with indices 0 to 6; only 1 to 6 are filled, so row and column 0 stay zero and callers must
    ''' index from 1. Mechanical types other than the three handled return an all-zero matrix.
    ''' </summary>
    Public Function ElasticityMatrix() As Double(,)
        Dim C(6, 6) As Double
        Dim E As Double

        If MechanicalType = MechanicalPropertiesType.Isotropic Then
            Dim nu As Double = Prop(MaterialProp.PoissonRatio)
            ' E here is a scaling factor, FirstMechanical / ((1 + nu)(1 - 2nu)), not the modulus
            ' itself. Modulus 200 and nu 0.25 give 320, so diagonal 240, off-diagonal 80 and shear
            ' 320 * 0.25 = 80, which equals 200 / (2 * 1.25). A nu of 0.5 or -1 zeroes the
            ' denominator, and Double arithmetic then yields infinite or NaN entries instead of an
            ' exception.
            E = Prop(MaterialProp.FirstMechanical) / ((1 + nu) * (1 - 2 * nu))
            C(1, 1) = E * (1 - nu) : C(1, 2) = E * nu : C(1, 3) = E * nu
            C(2, 1) = E * nu : C(2, 2) = E * (1 - nu) : C(2, 3) = E * nu
            C(3, 1) = E * nu : C(3, 2) = E * nu : C(3, 3) = E * (1 - nu)
            C(4, 4) = E * ((1 - 2 * nu) / 2)
            C(5, 5) = E * ((1 - 2 * nu) / 2)
            C(6, 6) = E * ((1 - 2 * nu) / 2)

        ElseIf MechanicalType = MechanicalPropertiesType.Orthotropic Then
            Dim Eu As Double, Ev As Double, Ew As Double
            Dim nuUV As Double, nu23 As Double, nu31 As Double
            Dim nu21 As Double, nu32 As Double, nu13 As Double
            Eu = Prop(MaterialProp.YoungsModulusU)
            Ev = Prop(MaterialProp.YoungsModulusV)
            Ew = Prop(MaterialProp.YoungsModulusW)
            nuUV = Prop(MaterialProp.PoissonRatioUV)
            nu23 = Prop(MaterialProp.PoissonRatioVW)
            nu31 = Prop(MaterialProp.PoissonRatioWU)
            ' The reciprocal Poisson ratios come from the symmetry of compliance, nu_ji = nu_ij *
            ' Ej / Ei; nuUV 0.3 with Eu 100 and Ev 50 gives nu21 0.15.
            nu21 = nuUV * Ev / Eu
            nu32 = nu23 * Ew / Ev
            nu13 = nu31 * Eu / Ew

            ' E is a determinant-like factor divided by Eu * Ev * Ew, and each entry below divides
            ' by the product of two moduli times E; if the factor is zero the entries become
            ' infinite or NaN.
            E = (1 - nuUV * nu21 - nu23 * nu32 - nu31 * nu13 - 2 * nuUV * nu23 * nu31) _
                / (Eu * Ev * Ew)

            C(1, 1) = (1 - nu23 * nu32) / (Ev * Ew * E)
            C(1, 2) = (nu21 + nu31 * nu23) / (Ev * Ew * E)
            C(1, 3) = (nu31 + nu21 * nu32) / (Ev * Ew * E)
            C(2, 1) = C(1, 2)
            C(2, 2) = (1 - nu31 * nu13) / (Ew * Eu * E)
            C(2, 3) = (nu32 + nu31 * nuUV) / (Ew * Eu * E)
            C(3, 1) = C(1, 3)
            C(3, 2) = C(2, 3)
            C(3, 3) = (1 - nuUV * nu21) / (Eu * Ev * E)

            ' Shear moduli go straight onto the diagonal, uncoupled from the normal terms.
            C(4, 4) = Prop(MaterialProp.ShearModulusUV)
            C(5, 5) = Prop(MaterialProp.ShearModulusVW)
            C(6, 6) = Prop(MaterialProp.ShearModulusWU)

            'Anisotropic SOLIDS
        ElseIf MechanicalType = MechanicalPropertiesType.AnisotropicSolid Then

            ' Anisotropic solids read the 21 upper-triangle entries from sQ11 to sQ66, and each
            ' lower entry copies its mirror, so the result is symmetric whatever was stored.
            C(1, 1) = Prop(MaterialProp.sQ11)
            C(1, 2) = Prop(MaterialProp.sQ12)
            C(1, 3) = Prop(MaterialProp.sQ13)
            C(1, 4) = Prop(MaterialProp.sQ14)
            C(1, 5) = Prop(MaterialProp.sQ15)
            C(1, 6) = Prop(MaterialProp.sQ16)

            C(2, 1) = C(1, 2)
            C(2, 2) = Prop(MaterialProp.sQ22)
            C(2, 3) = Prop(MaterialProp.sQ23)
            C(2, 4) = Prop(MaterialProp.sQ24)
            C(2, 5) = Prop(MaterialProp.sQ25)
            C(2, 6) = Prop(MaterialProp.sQ26)

            C(3, 1) = C(1, 3)
            C(3, 2) = C(2, 3)
            C(3, 3) = Prop(MaterialProp.sQ33)
            C(3, 4) = Prop(MaterialProp.sQ34)
            C(3, 5) = Prop(MaterialProp.sQ35)
            C(3, 6) = Prop(MaterialProp.sQ36)

            C(4, 1) = C(1, 4)
            C(4, 2) = C(2, 4)
            C(4, 3) = C(3, 4)
            C(4, 4) = Prop(MaterialProp.sQ44)
            C(4, 5) = Prop(MaterialProp.sQ45)
            C(4, 6) = Prop(MaterialProp.sQ46)

            C(5, 1) = C(1, 5)
            C(5, 2) = C(2, 5)
            C(5, 3) = C(3, 5)
            C(5, 4) = C(4, 5)
            C(5, 5) = Prop(MaterialProp.sQ55)
            C(5, 6) = Prop(MaterialProp.sQ56)

            C(6, 1) = C(1, 6)
            C(6, 2) = C(2, 6)
            C(6, 3) = C(3, 6)
            C(6, 4) = C(4, 6)
            C(6, 5) = C(5, 6)
            C(6, 6) = Prop(MaterialProp.sQ66)
        End If

        Return C
    End Function

    ''' <summary>
    ''' Layers are stacked through the thickness: each layer's in-plane stiffness Q is rotated by
    ''' its fibre angle and summed into Membrane, Coupling and Bending, and its transverse shear
    ''' moduli into Shear. Isotropic and orthotropic materials become one layer of thickness
    ''' FirstGeometric at angle 0 through NumberOfLayers, ThickNess and FibreAngle, while laminates
    ''' supply values per layer. In-plane terms use indices 1, 2 and 6, transverse shear uses 4 and
    ''' 5, and index 3 is never assigned.
    ''' </summary>
    Public Function ShellStiffness() As PlateAndShellStiffness
        Dim ShellStiff As New PlateAndShellStiffness

        Dim nu12 As Double
        Select Case MechanicalType
            ' Single-material types fill Q once here and reuse it for every slab of the loop
            ' below; laminates fill Q inside the loop instead, and for any other mechanical type
            ' this method assigns no Q at all.
            Case MechanicalPropertiesType.Isotropic, MechanicalPropertiesType.Orthotropic
                Dim E1 As Double, E2 As Double
                Select Case MechanicalType
                    Case MechanicalPropertiesType.Isotropic
                        E1 = Prop(MaterialProp.FirstMechanical)
                        E2 = Prop(MaterialProp.FirstMechanical)
                        nu12 = Prop(MaterialProp.PoissonRatio)
                        ' The isotropic shear modulus E / (2(1 + nu)) serves as the in-plane term
                        ' Q(6,6) and both transverse terms: E 200 and nu 0.25 give 80.
                        ShellStiff.Q(6, 6) = Prop(MaterialProp.FirstMechanical) / (2 * _
                            (1 + Prop(MaterialProp.PoissonRatio)))
                        ShellStiff.Q(4, 4) = Prop(MaterialProp.FirstMechanical) / (2 * _
                            (1 + Prop(MaterialProp.PoissonRatio)))
                        ShellStiff.Q(5, 5) = Prop(MaterialProp.FirstMechanical) / (2 * _
                            (1 + Prop(MaterialProp.PoissonRatio)))
                    Case MechanicalPropertiesType.Orthotropic
                        E1 = Prop(MaterialProp.YoungsModulusU)
                        E2 = Prop(MaterialProp.YoungsModulusV)
                        nu12 = Prop(MaterialProp.PoissonRatioUV)
                        ShellStiff.Q(6, 6) = Prop(MaterialProp.ShearModulusUV)
                        ShellStiff.Q(4, 4) = Prop(MaterialProp.ShearModulusVW)
                        ShellStiff.Q(5, 5) = Prop(MaterialProp.ShearModulusWU)

                End Select

                Dim nu21 As Double
                ' Plane-stress reduced stiffness: with E1 = E2 = 200 and nu12 = 0.25, nu21 is
                ' 0.25, the denominator is 0.9375, Q11 and Q22 are about 213.3 and Q12 about 53.3;
                ' the material axes carry no shear coupling, so Q16 and Q26 are 0.
                nu21 = nu12 * E2 / E1

                ShellStiff.Q(1, 1) = E1 / (1 - (nu12 * nu21))
                ShellStiff.Q(1, 2) = (E1 * nu21) / (1 - (nu12 * nu21))
                ShellStiff.Q(1, 6) = 0

                ShellStiff.Q(2, 1) = ShellStiff.Q(1, 2)
                ShellStiff.Q(2, 2) = E2 / (1 - (nu12 * nu21))
                ShellStiff.Q(2, 6) = 0

                ShellStiff.Q(6, 1) = 0
                ShellStiff.Q(6, 2) = 0

        End Select


        Dim SinT As Double, CosT As Double
        Dim C(6, 6) As Double

        ' NumberOfLayers is 1 for non-laminates, so the loops below run once; the arrays are used
        ' from index 1.
        Dim NLayers As Integer = NumberOfLayers
        Dim Dimensions() As Double
        ReDim Dimensions(NLayers + 1)
        Dim T() As Double
        ReDim T(NLayers)

        Dim i As Integer
        Dim k As Integer
        For i = 1 To NLayers
            T(i) = FibreAngle(i)
        Next i

        ' halfH is half the total thickness, so interface coordinates run from -halfH to +halfH
        ' about the mid-surface.
        Dim halfH As Double = 0
        For i = 1 To NLayers
            halfH += ThickNess(i)
        Next i
        halfH /= 2
        Dimensions(1) = -halfH
        ' Dimensions(i) and Dimensions(i + 1) bound the i-th slab from the bottom, which holds
        ' layer NLayers - i + 1, so layers are stacked in reverse index order. Layers 1 and 2 with
        ' thicknesses 1 and 3 give halfH 2 and interfaces -2, 1, 2; the bottom slab from -2 to 1
        ' is layer 2.
        For i = 1 To NLayers
            Dimensions(i + 1) = Dimensions(i) + ThickNess(NLayers - i + 1)
        Next i

        ' Slab k uses layer NLayers + 1 - k everywhere, matching the stacking above, so its
        ' bounds, angle and layer moduli all belong to the same layer.
        For k = 1 To NLayers
            ' Each laminate layer has its own moduli, so Q is rebuilt for every slab; the
            ' transverse terms set here are set again in the shear loop below.
            If MechanicalType = MechanicalPropertiesType.Laminate Then

                ' In this branch nu12 holds LayerNu12 * E2 / E1 of layer NLayers + 1 - k, the
                ' same quantity nu21 holds in the single-material branch. The plane-stress
                ' denominator is then 1 - LayerNu12 * nu12.
                nu12 = ActualMaterial.LayerNu12(NLayers + 1 - k) * ActualMaterial.LayerE2(NLayers + 1 - k) / ActualMaterial.LayerE1(NLayers + 1 - k)

                ShellStiff.Q(1, 1) = ActualMaterial.LayerE1(NLayers + 1 - k) / (1 - (ActualMaterial.LayerNu12(NLayers + 1 - k) * nu12))
                ShellStiff.Q(1, 2) = (ActualMaterial.LayerE1(NLayers + 1 - k) * nu12) / (1 - (ActualMaterial.LayerNu12(NLayers + 1 - k) * nu12))
                ShellStiff.Q(1, 6) = 0

                ShellStiff.Q(2, 1) = ShellStiff.Q(1, 2)
                ShellStiff.Q(2, 2) = ActualMaterial.LayerE2(NLayers + 1 - k) / (1 - (ActualMaterial.LayerNu12(NLayers + 1 - k) * nu12))
                ShellStiff.Q(2, 6) = 0

                ShellStiff.Q(6, 1) = 0
                ShellStiff.Q(6, 2) = 0
                ShellStiff.Q(6, 6) = ActualMaterial.LayerG12(NLayers + 1 - k)

                ShellStiff.Q(4, 4) = ActualMaterial.LayerG23(NLayers + 1 - k)
                ShellStiff.Q(5, 5) = ActualMaterial.LayerG31(NLayers + 1 - k)
            End If

            ' Fibre angles are stored in degrees and converted to radians for Math.Cos and
            ' Math.Sin.
            Dim TR As Double = Math.PI * T(NLayers + 1 - k) / 180
            CosT = Math.Cos(TR)
            SinT = Math.Sin(TR)

            ' C receives the layer's Q rotated into the laminate axes. At 0 degrees C equals Q; at
            ' 90 degrees C(1,1) becomes Q(2,2) and C(2,2) becomes Q(1,1), and the coupling terms
            ' vanish apart from rounding, since Math.Cos of pi/2 is a tiny nonzero number.
            C(1, 1) = ShellStiff.Q(1, 1) * CosT ^ 4 _
                   + 2 * (ShellStiff.Q(1, 2) + 2 * ShellStiff.Q(6, 6)) * CosT ^ 2 * SinT ^ 2 _
                   + ShellStiff.Q(2, 2) * SinT ^ 4

            C(1, 2) = (ShellStiff.Q(1, 1) + ShellStiff.Q(2, 2) - 4 * ShellStiff.Q(6, 6)) * SinT ^ 2 * CosT ^ 2 _
                   + ShellStiff.Q(1, 2) * (CosT ^ 4 + SinT ^ 4)

            ' Shear-extension coupling, nonzero only off 0 and 90 degrees; at 45 degrees both
            ' C(1,6) and C(2,6) equal (Q11 - Q22) / 4.
            C(1, 6) = (ShellStiff.Q(1, 1) - ShellStiff.Q(1, 2) - 2 * ShellStiff.Q(6, 6)) * SinT * CosT ^ 3 _
                   + (ShellStiff.Q(1, 2) - ShellStiff.Q(2, 2) + 2 * ShellStiff.Q(6, 6)) * SinT ^ 3 * CosT

            C(2, 1) = C(1, 2)

            C(2, 2) = ShellStiff.Q(1, 1) * SinT ^ 4 _
                   + 2 * (ShellStiff.Q(1, 2) + 2 * ShellStiff.Q(6, 6)) * CosT ^ 2 * SinT ^ 2 _
                   + ShellStiff.Q(2, 2) * CosT ^ 4
            C(2, 6) = (ShellStiff.Q(1, 1) - ShellStiff.Q(1, 2) - 2 * ShellStiff.Q(6, 6)) * SinT ^ 3 * CosT _
                   + (ShellStiff.Q(1, 2) - ShellStiff.Q(2, 2) + 2 * ShellStiff.Q(6, 6)) * SinT * CosT ^ 3

            C(6, 1) = C(1, 6)

            C(6, 2) = C(2, 6)
            C(6, 6) = (ShellStiff.Q(1, 1) + ShellStiff.Q(2, 2) - 2 * ShellStiff.Q(1, 2) - 2 * ShellStiff.Q(6, 6)) * CosT ^ 2 * SinT ^ 2 _
                   + ShellStiff.Q(6, 6) * (CosT ^ 4 + SinT ^ 4)

            ' Bending adds C times the integral of z squared over the slab, (z_top^3 - z_bottom^3)
            ' / 3; one layer of thickness 2 gives (1 + 1) / 3 = 2/3 of C, that is C * h^3 / 12.
            ' The mirrored entries are copied after each update, so Bending stays symmetric.
            ShellStiff.Bending(1, 1) = ShellStiff.Bending(1, 1) + C(1, 1) * (Dimensions(k + 1) ^ 3 - Dimensions(k) ^ 3) / 3
            ShellStiff.Bending(1, 2) = ShellStiff.Bending(1, 2) + C(1, 2) * (Dimensions(k + 1) ^ 3 - Dimensions(k) ^ 3) / 3
            ShellStiff.Bending(1, 6) = ShellStiff.Bending(1, 6) + C(1, 6) * (Dimensions(k + 1) ^ 3 - Dimensions(k) ^ 3) / 3

            ShellStiff.Bending(2, 1) = ShellStiff.Bending(1, 2)
            ShellStiff.Bending(2, 2) = ShellStiff.Bending(2, 2) + C(2, 2) * (Dimensions(k + 1) ^ 3 - Dimensions(k) ^ 3) / 3
            ShellStiff.Bending(2, 6) = ShellStiff.Bending(2, 6) + C(2, 6) * (Dimensions(k + 1) ^ 3 - Dimensions(k) ^ 3) / 3

            ShellStiff.Bending(6, 1) = ShellStiff.Bending(1, 6)
            ShellStiff.Bending(6, 2) = ShellStiff.Bending(2, 6)
            ShellStiff.Bending(6, 6) = ShellStiff.Bending(6, 6) + C(6, 6) * (Dimensions(k + 1) ^ 3 - Dimensions(k) ^ 3) / 3

            ' Membrane adds C weighted by slab thickness and divided by the total thickness 2 *
            ' halfH, giving the thickness-weighted average of the rotated stiffnesses; one layer
            ' gives exactly C. A total thickness of zero makes this a division by zero.
            ShellStiff.Membrane(1, 1) = ShellStiff.Membrane(1, 1) + C(1, 1) * (Dimensions(k + 1) - Dimensions(k)) / (2 * halfH)
            ShellStiff.Membrane(1, 2) = ShellStiff.Membrane(1, 2) + C(1, 2) * (Dimensions(k + 1) - Dimensions(k)) / (2 * halfH)
            ShellStiff.Membrane(1, 6) = ShellStiff.Membrane(1, 6) + C(1, 6) * (Dimensions(k + 1) - Dimensions(k)) / (2 * halfH)

            ShellStiff.Membrane(2, 1) = ShellStiff.Membrane(2, 1) + C(2, 1) * (Dimensions(k + 1) - Dimensions(k)) / (2 * halfH)
            ShellStiff.Membrane(2, 2) = ShellStiff.Membrane(2, 2) + C(2, 2) * (Dimensions(k + 1) - Dimensions(k)) / (2 * halfH)
            ShellStiff.Membrane(2, 6) = ShellStiff.Membrane(2, 6) + C(2, 6) * (Dimensions(k + 1) - Dimensions(k)) / (2 * halfH)

            ShellStiff.Membrane(6, 1) = ShellStiff.Membrane(6, 1) + C(6, 1) * (Dimensions(k + 1) - Dimensions(k)) / (2 * halfH)
            ShellStiff.Membrane(6, 2) = ShellStiff.Membrane(6, 2) + C(6, 2) * (Dimensions(k + 1) - Dimensions(k)) / (2 * halfH)
            ShellStiff.Membrane(6, 6) = ShellStiff.Membrane(6, 6) + C(6, 6) * (Dimensions(k + 1) - Dimensions(k)) / (2 * halfH)

            ' Coupling adds minus half of C times (z_top^2 - z_bottom^2), the negated first moment
            ' of the slab; a single layer, or any stack mirrored about the mid-surface, sums to
            ' zero.
            ShellStiff.Coupling(1, 1) = ShellStiff.Coupling(1, 1) - (1 / 2) * C(1, 1) * (Dimensions(k + 1) ^ 2 - Dimensions(k) ^ 2)
            ShellStiff.Coupling(1, 2) = ShellStiff.Coupling(1, 2) - (1 / 2) * C(1, 2) * (Dimensions(k + 1) ^ 2 - Dimensions(k) ^ 2)
            ShellStiff.Coupling(1, 6) = ShellStiff.Coupling(1, 6) - (1 / 2) * C(1, 6) * (Dimensions(k + 1) ^ 2 - Dimensions(k) ^ 2)

            ShellStiff.Coupling(2, 1) = ShellStiff.Coupling(2, 1) - (1 / 2) * C(2, 1) * (Dimensions(k + 1) ^ 2 - Dimensions(k) ^ 2)
            ShellStiff.Coupling(2, 2) = ShellStiff.Coupling(2, 2) - (1 / 2) * C(2, 2) * (Dimensions(k + 1) ^ 2 - Dimensions(k) ^ 2)
            ShellStiff.Coupling(2, 6) = ShellStiff.Coupling(2, 6) - (1 / 2) * C(2, 6) * (Dimensions(k + 1) ^ 2 - Dimensions(k) ^ 2)

            ShellStiff.Coupling(6, 1) = ShellStiff.Coupling(6, 1) - (1 / 2) * C(6, 1) * (Dimensions(k + 1) ^ 2 - Dimensions(k) ^ 2)
            ShellStiff.Coupling(6, 2) = ShellStiff.Coupling(6, 2) - (1 / 2) * C(6, 2) * (Dimensions(k + 1) ^ 2 - Dimensions(k) ^ 2)
            ShellStiff.Coupling(6, 6) = ShellStiff.Coupling(6, 6) - (1 / 2) * C(6, 6) * (Dimensions(k + 1) ^ 2 - Dimensions(k) ^ 2)
        Next k

        'for transverse shear calculation

        For k = 1 To NLayers
            ' Transverse shear is summed in a second pass over the same slabs and the same
            ' reversed layer order.
            Dim TR As Double
            TR = Math.PI * T(NLayers + 1 - k) / 180
            ' Laminates must reset these per layer because the first loop left Q(4,4) and Q(5,5)
            ' holding the values of the last layer it processed.
            If MechanicalType = MechanicalPropertiesType.Laminate Then
                ShellStiff.Q(4, 4) = ActualMaterial.LayerG23(NLayers + 1 - k)
                ShellStiff.Q(5, 5) = ActualMaterial.LayerG31(NLayers + 1 - k)
            End If

            CosT = Math.Cos(TR)
            SinT = Math.Sin(TR)
            ' The two transverse moduli are rotated by the fibre angle and multiplied by slab
            ' thickness, so Shear is summed over the thickness without the averaging used for
            ' Membrane; at 90 degrees Q(4,4) and Q(5,5) swap roles.
            ShellStiff.Shear(4, 4) = ShellStiff.Shear(4, 4) + (ShellStiff.Q(4, 4) * CosT * CosT + ShellStiff.Q(5, 5) * SinT * SinT) * (Dimensions(k + 1) - Dimensions(k))
            ShellStiff.Shear(4, 5) = ShellStiff.Shear(4, 5) + (ShellStiff.Q(5, 5) - ShellStiff.Q(4, 4)) * CosT * SinT * (Dimensions(k + 1) - Dimensions(k))
            ShellStiff.Shear(5, 5) = ShellStiff.Shear(5, 5) + (ShellStiff.Q(4, 4) * SinT * SinT + ShellStiff.Q(5, 5) * CosT * CosT) * (Dimensions(k + 1) - Dimensions(k))
        Next k
        ' Only the upper off-diagonal entry is accumulated, so the lower one is mirrored once
        ' after the loop.
        ShellStiff.Shear(5, 4) = ShellStiff.Shear(4, 5)

        Return ShellStiff
    End Function

    ''' <summary>
    ''' Non-laminates report one layer so ShellStiffness can treat every material type as a stack.
    ''' </summary>
    Public ReadOnly Property NumberOfLayers() As Integer
        Get
            If MechanicalType = MechanicalPropertiesType.Laminate Then
                Return ActualMaterial.NumberOfLayers
            Else
                Return 1
            End If
        End Get
    End Property

    ''' <summary>
    ''' LayerNum is ignored for non-laminates: each call returns FirstGeometric as the single
    ''' layer's thickness, and unlike CalcThickNess this does not check that the geometric type is
    ''' Plate.
    ''' </summary>
    Public ReadOnly Property ThickNess(ByVal LayerNum As Integer) As Double
        Get
            If MechanicalType = MechanicalPropertiesType.Laminate Then
                Return ActualMaterial.Thickness(LayerNum)
            Else
                Return Prop(MaterialProp.FirstGeometric)
            End If
        End Get
    End Property

    ''' <summary>
    ''' Builds its result in the implicit return variable: laminates sum every layer's thickness,
    ''' plates return FirstGeometric, and any other combination leaves the default 0.
    ''' </summary>
    Public ReadOnly Property CalcThickNess() As Double
        Get
            If MechanicalType = MechanicalPropertiesType.Laminate Then
                Dim i As Integer
                For i = 1 To NumberOfLayers
                    CalcThickNess += ThickNess(i)
                Next
            ElseIf GeometricType = GeometricPropertiesType.Plate Then
                CalcThickNess = Prop(MaterialProp.FirstGeometric)
            End If
        End Get
    End Property

    ''' <summary>
    ''' Non-laminates always report 0 degrees, which makes the rotation in ShellStiffness leave Q
    ''' unchanged.
    ''' </summary>
    Public ReadOnly Property FibreAngle(ByVal LayerNum As Integer) As Double
        Get
            If MechanicalType = MechanicalPropertiesType.Laminate Then
                Return ActualMaterial.FibreAngle(LayerNum)
            Else
                Return 0
            End If
        End Get
    End Property

    ''' <summary>
    ''' Write-only and indexed by temperature: assigning stores a value for that temperature on the
    ''' wrapped object, which decides how entries are kept; they are read back through the counts
    ''' and the indexed Temp and Value properties below.
    ''' </summary>
    Public WriteOnly Property TempDepThermalConductivity(ByVal Temp As Double) As Double
        Set(ByVal value As Double)
            ActualMaterial.TempDepThermalConductivity(Temp) = value
        End Set
    End Property

    Public WriteOnly Property TempDepSpecificHeat(ByVal Temp As Double) As Double
        Set(ByVal value As Double)
            ActualMaterial.TempDepSpecificHeat(Temp) = value
        End Set
    End Property

    ''' <summary>
    ''' The counts pair with the indexed TempDepTC and TempDepCp properties; the valid index range
    ''' is whatever the wrapped object uses.
    ''' </summary>
    Public Function NumberOfTempDepTCs() As Integer
        NumberOfTempDepTCs = ActualMaterial.NumberOfTempDepTCs
    End Function

    Public Function NumberOfTempDepCps() As Integer
        NumberOfTempDepCps = ActualMaterial.NumberOfTempDepCps
    End Function

    Public ReadOnly Property TempDepTCTemp(ByVal Index As Integer) As Double
        Get
            Return ActualMaterial.TempDepTCTemp(Index)
        End Get
    End Property

    Public ReadOnly Property TempDepTCValue(ByVal Index As Integer) As Double
        Get
            Return ActualMaterial.TempDepTCValue(Index)
        End Get
    End Property

    Public ReadOnly Property TempDepCpTemp(ByVal Index As Integer) As Double
        Get
            Return ActualMaterial.TempDepCpTemp(Index)
        End Get
    End Property

    Public ReadOnly Property TempDepCpValue(ByVal Index As Integer) As Double
        Get
            Return ActualMaterial.TempDepCpValue(Index)
        End Get
    End Property

    ''' <summary>
    ''' Conductivity and specific heat at a temperature are computed entirely by the wrapped object;
    ''' the U, V and W variants give per-axis conductivities.
    ''' </summary>
    Public Function CalcThermalConductivity(ByVal Tavg As Double) As Double  'Tavg is projected temp for next time step
        Return ActualMaterial.CalcThermalConductivity(Tavg)
    End Function

    Public Function CalcThermalConductivityU(ByVal Tavg As Double) As Double  'Tavg is projected temp for next time step
        Return ActualMaterial.CalcThermalConductivityU(Tavg)
    End Function

    Public Function CalcThermalConductivityV(ByVal Tavg As Double) As Double  'Tavg is projected temp for next time step
        Return ActualMaterial.CalcThermalConductivityV(Tavg)
    End Function

    Public Function CalcThermalConductivityW(ByVal Tavg As Double) As Double  'Tavg is projected temp for next time step
        Return ActualMaterial.CalcThermalConductivityW(Tavg)
    End Function

    Public Function CalcSpecificHeat(ByVal Tavg As Double) As Double		'Tavg is projected temp for next time step
        Return ActualMaterial.CalcSpecificHeat(Tavg)
    End Function

#End Region

#Region "EM"

    ''' <summary>
    ''' Isotropic EM materials use FirstEM for every axis and orthotropic ones PermittivityU, V and
    ''' W for X, Y and Z; any other EM type reaches the empty Case Else and returns the Double
    ''' default, 0.
    ''' </summary>
    Public Function CalcPermittivityX() As Double
        Select Case EMType
            Case ElectromagneticPropertiesType.Isotropic
                Return Prop(MaterialProp.FirstEM)
            Case ElectromagneticPropertiesType.Orthotropic
                Return Prop(MaterialProp.PermittivityU)
            Case Else
        End Select
    End Function

    Public Function CalcPermittivityY() As Double
        Select Case EMType
            Case ElectromagneticPropertiesType.Isotropic
                Return Prop(MaterialProp.FirstEM)
            Case ElectromagneticPropertiesType.Orthotropic
                Return Prop(MaterialProp.PermittivityV)
            Case Else
        End Select
    End Function

    Public Function CalcPermittivityZ() As Double
        Select Case EMType
            Case ElectromagneticPropertiesType.Isotropic
                Return Prop(MaterialProp.FirstEM)
            Case ElectromagneticPropertiesType.Orthotropic
                Return Prop(MaterialProp.PermittivityW)
            Case Else
        End Select
    End Function

    ''' <summary>
    ''' Same dispatch as the permittivity functions: one Conductivity value for isotropic materials,
    ''' ConductivityU, V or W for orthotropic ones, 0 otherwise.
    ''' </summary>
    Public Function CalcConductivityX() As Double
        Select Case EMType
            Case ElectromagneticPropertiesType.Isotropic
                Return Prop(MaterialProp.Conductivity)
            Case ElectromagneticPropertiesType.Orthotropic
                Return Prop(MaterialProp.ConductivityU)
            Case Else
        End Select
    End Function

    Public Function CalcConductivityY() As Double
        Select Case EMType
            Case ElectromagneticPropertiesType.Isotropic
                Return Prop(MaterialProp.Conductivity)
            Case ElectromagneticPropertiesType.Orthotropic
                Return Prop(MaterialProp.ConductivityV)
            Case Else
        End Select
    End Function

    Public Function CalcConductivityZ() As Double
        Select Case EMType
            Case ElectromagneticPropertiesType.Isotropic
                Return Prop(MaterialProp.Conductivity)
            Case ElectromagneticPropertiesType.Orthotropic
                Return Prop(MaterialProp.ConductivityW)
            Case Else
        End Select
    End Function

    ''' <summary>
    ''' Permeability follows the same pattern, with Permeability for isotropic and PermeabilityU or
    ''' V for orthotropic materials, 0 otherwise.
    ''' </summary>
    Public Function CalcPermeabilityX() As Double
        Select Case EMType
            Case ElectromagneticPropertiesType.Isotropic
                Return Prop(MaterialProp.Permeability)
            Case ElectromagneticPropertiesType.Orthotropic
                Return Prop(MaterialProp.PermeabilityU)
            Case Else
        End Select
    End Function

    Public Function CalcPermeabilityY() As Double
        Select Case EMType
            Case ElectromagneticPropertiesType.Isotropic
                Return Prop(MaterialProp.Permeability)
            Case ElectromagneticPropertiesType.Orthotropic
                Return Prop(MaterialProp.PermeabilityV)
            Case Else
        End Select
    End Function

#End Region

    ''' <summary>
    ''' True only when the constructor received Nothing; the wrapped values then come from a default
    ''' MaterialProperties, not from a supplied material.
    ''' </summary>
    Public ReadOnly Property IsNothing() As Boolean
        Get
            Return NotARealMaterial
        End Get
    End Property

    ''' <summary>
    ''' Returns an empty string for a missing material instead of the default object's Name, so
    ''' displays show a blank entry.
    ''' </summary>
    Public Overrides Function ToString() As String
        If IsNothing Then
            Return ""
        Else
            Return Name
        End If
    End Function

End Class
