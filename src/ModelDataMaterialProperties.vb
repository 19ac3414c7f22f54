' Decides how the model treats each material property for the current AnalysisType, returning
' VALID.REQD, VALID.USEFUL or VALID.IGNORED, with a separate function for mechanical, thermal,
' fluid and electromagnetic properties. Every function runs the same two stages: the optional
' property-type argument first narrows which properties can matter at all, and only a property
' that passes that filter is looked up in a per-analysis table. VALID.NULL serves purely as the
' hand-off mark between the two stages and is never returned. The functions only read AnalysisType
' and change no state, so they can be called in any order once AnalysisType holds the analysis of
' interest.
Partial Class ModelData
    Inherits ModelDataBase

    ''' <summary>
    ''' Prop is the property asked about and Type is the mechanical model the material uses; an
    ''' omitted Type takes the sentinel -100, which skips the type filter. Worked example: Type
    ''' Isotropic with Prop PoissonRatio passes the filter and gives REQD under DynRespAxi but
    ''' USEFUL under Static2D. Prop YoungsModulusU with Type Isotropic gives IGNORED under Static2D,
    ''' even though Static2D grades it REQD, because the filter rejects it first.
    ''' </summary>
    Public Function ValidityMatPropMechanical(ByVal Prop As MaterialProp, _
            Optional ByVal Type As MechanicalPropertiesType = CType((-100), MechanicalPropertiesType)) As VALID

        ' With no Type supplied, every property counts as passing the filter, so the answer
        ' depends on AnalysisType alone; for example YoungsModulusU under Static2D then gives
        ' REQD.
        If Type = -100 Then
            ValidityMatPropMechanical = VALID.NULL
        Else

            ' Starting at IGNORED means that a Type matching no Case below, or a Prop outside that
            ' Type's list, leaves the property rejected and the second stage is skipped.
            ValidityMatPropMechanical = VALID.IGNORED

            ' Density appears in the isotropic, orthotropic and both anisotropic lists, so it
            ' survives the filter for all four of those models, but not for Spring.
            Select Case Type

                Case MechanicalPropertiesType.Isotropic
                    Select Case Prop
                        Case MaterialProp.FirstMechanical, MaterialProp.PoissonRatio, _
                            MaterialProp.Density, MaterialProp.ThermalExpansionCoeff, MaterialProp.SpeedOfSound
                            ValidityMatPropMechanical = VALID.NULL
                    End Select

                Case MechanicalPropertiesType.Orthotropic
                    Select Case Prop
                        Case MaterialProp.YoungsModulusU, MaterialProp.YoungsModulusV, MaterialProp.YoungsModulusW, _
                            MaterialProp.PoissonRatioUV, MaterialProp.PoissonRatioVW, MaterialProp.PoissonRatioWU, _
                            MaterialProp.ShearModulusUV, MaterialProp.ShearModulusVW, MaterialProp.ShearModulusWU, _
                            MaterialProp.ThermalExpansionCoeffU, MaterialProp.ThermalExpansionCoeffV, _
                            MaterialProp.ThermalExpansionCoeffW, MaterialProp.Density
                            ValidityMatPropMechanical = VALID.NULL
                    End Select

                Case MechanicalPropertiesType.AnisotropicPlate
                    Select Case Prop
                        Case MaterialProp.pQ11, MaterialProp.pQ12, MaterialProp.pQ13, _
                            MaterialProp.pQ22, MaterialProp.pQ23, MaterialProp.pQ33, _
                            MaterialProp.Density
                            ValidityMatPropMechanical = VALID.NULL
                    End Select

                Case MechanicalPropertiesType.AnisotropicSolid
                    Select Case Prop
                        Case MaterialProp.sQ11, MaterialProp.sQ12, MaterialProp.sQ13, _
                            MaterialProp.sQ14, MaterialProp.sQ15, MaterialProp.sQ16, _
                            MaterialProp.sQ22, MaterialProp.sQ23, MaterialProp.sQ24, _
                            MaterialProp.sQ25, MaterialProp.sQ26, MaterialProp.sQ33, _
                            MaterialProp.sQ34, MaterialProp.sQ35, MaterialProp.sQ36, _
                            MaterialProp.sQ44, MaterialProp.sQ45, MaterialProp.sQ46, _
                            MaterialProp.sQ55, MaterialProp.sQ56, MaterialProp.sQ66, _
                            MaterialProp.Density
                            ValidityMatPropMechanical = VALID.NULL
                    End Select

                ' A Spring material passes only SpringConstant and LastMechanical, so under
                ' DynResp2D it gets USEFUL for SpringConstant and IGNORED for everything else,
                ' LastMechanical included, since DynResp2D does not list it.
                Case MechanicalPropertiesType.Spring
                    Select Case Prop
                        Case MaterialProp.SpringConstant
                            ValidityMatPropMechanical = VALID.NULL
                        Case MaterialProp.LastMechanical
                            ValidityMatPropMechanical = VALID.NULL
                    End Select

            End Select
        End If

        ' Only properties that passed the type filter, or any property when Type was omitted,
        ' reach this table.
        If ValidityMatPropMechanical = VALID.NULL Then

            ' Resetting to IGNORED before the table means that any analysis not named below, such
            ' as ThermalSteady3D or the electromagnetic analyses, ignores every mechanical
            ' property. The same goes for any property that a branch does not mention.
            ValidityMatPropMechanical = VALID.IGNORED

            ' Each branch uses independent If lines, so all of them run; if two listed names ever
            ' shared one enum value, the last matching line would decide the result.
            Select Case AnalysisType

                Case ModelDataBase.AnalysisTypeType.DynResp2D
                    If Prop = MaterialProp.FirstMechanical Then ValidityMatPropMechanical = VALID.REQD
                    If Prop = MaterialProp.PoissonRatio Then ValidityMatPropMechanical = VALID.USEFUL
                    If Prop = MaterialProp.Density Then ValidityMatPropMechanical = VALID.REQD
                    If Prop = MaterialProp.SpringConstant Then ValidityMatPropMechanical = VALID.USEFUL

                Case ModelDataBase.AnalysisTypeType.DynResp3D
                    If Prop = MaterialProp.FirstMechanical Then ValidityMatPropMechanical = VALID.REQD
                    If Prop = MaterialProp.PoissonRatio Then ValidityMatPropMechanical = VALID.USEFUL
                    If Prop = MaterialProp.Density Then ValidityMatPropMechanical = VALID.REQD
                    If Prop = MaterialProp.SpringConstant Then ValidityMatPropMechanical = VALID.USEFUL

                ' DynRespAxi makes PoissonRatio REQD, unlike the USEFUL grade in the 2D and 3D
                ' response branches. It lists neither SpringConstant nor LastMechanical, so a
                ' Spring material is IGNORED throughout.
                Case ModelDataBase.AnalysisTypeType.DynRespAxi
                    If Prop = MaterialProp.FirstMechanical Then ValidityMatPropMechanical = VALID.REQD
                    If Prop = MaterialProp.PoissonRatio Then ValidityMatPropMechanical = VALID.REQD
                    If Prop = MaterialProp.Density Then ValidityMatPropMechanical = VALID.REQD

                ' Eigen2D differs from DynResp2D only in grading SpringConstant REQD instead of
                ' USEFUL.
                Case ModelDataBase.AnalysisTypeType.Eigen2D
                    If Prop = MaterialProp.FirstMechanical Then ValidityMatPropMechanical = VALID.REQD
                    If Prop = MaterialProp.PoissonRatio Then ValidityMatPropMechanical = VALID.USEFUL
                    If Prop = MaterialProp.Density Then ValidityMatPropMechanical = VALID.REQD
                    If Prop = MaterialProp.SpringConstant Then ValidityMatPropMechanical = VALID.REQD

                Case ModelDataBase.AnalysisTypeType.Eigen3D3
                    If Prop = MaterialProp.FirstMechanical Then ValidityMatPropMechanical = VALID.REQD
                    If Prop = MaterialProp.PoissonRatio Then ValidityMatPropMechanical = VALID.USEFUL
                    If Prop = MaterialProp.Density Then ValidityMatPropMechanical = VALID.REQD
                    If Prop = MaterialProp.SpringConstant Then ValidityMatPropMechanical = VALID.REQD
                    If Prop = MaterialProp.LastMechanical Then ValidityMatPropMechanical = VALID.USEFUL
                    If Prop = MaterialProp.ThermalExpansionCoeff Then ValidityMatPropMechanical = VALID.USEFUL

                ' Eigen3D6 also accepts orthotropic properties: YoungsModulusU, YoungsModulusV and
                ' all three shear moduli are REQD. YoungsModulusW, PoissonRatioVW and
                ' PoissonRatioWU are not listed and so come back IGNORED.
                Case ModelDataBase.AnalysisTypeType.Eigen3D6
                    If Prop = MaterialProp.FirstMechanical Then ValidityMatPropMechanical = VALID.REQD
                    If Prop = MaterialProp.PoissonRatio Then ValidityMatPropMechanical = VALID.USEFUL
                    If Prop = MaterialProp.Density Then ValidityMatPropMechanical = VALID.REQD
                    If Prop = MaterialProp.YoungsModulusU Then ValidityMatPropMechanical = VALID.REQD
                    If Prop = MaterialProp.YoungsModulusV Then ValidityMatPropMechanical = VALID.REQD
                    If Prop = MaterialProp.PoissonRatioUV Then ValidityMatPropMechanical = VALID.USEFUL
                    If Prop = MaterialProp.ShearModulusUV Then ValidityMatPropMechanical = VALID.REQD
                    If Prop = MaterialProp.ShearModulusVW Then ValidityMatPropMechanical = VALID.REQD
                    If Prop = MaterialProp.ShearModulusWU Then ValidityMatPropMechanical = VALID.REQD
                    If Prop = MaterialProp.ThermalExpansionCoeffU Then ValidityMatPropMechanical = VALID.USEFUL
                    If Prop = MaterialProp.ThermalExpansionCoeffV Then ValidityMatPropMechanical = VALID.USEFUL
                    If Prop = MaterialProp.ThermalExpansionCoeffW Then ValidityMatPropMechanical = VALID.USEFUL

                Case ModelDataBase.AnalysisTypeType.EigenBeam2D
                    If Prop = MaterialProp.FirstMechanical Then ValidityMatPropMechanical = VALID.REQD
                    If Prop = MaterialProp.Density Then ValidityMatPropMechanical = VALID.REQD

                ' SpeedOfSound sits in the isotropic list alone, so when a Type is given, only an
                ' Isotropic material can reach REQD in the acoustic analyses.
                Case ModelDataBase.AnalysisTypeType.HelmholtzAcoustic2D, ModelDataBase.AnalysisTypeType.HelmholtzAcoustic3D
                    If Prop = MaterialProp.SpeedOfSound Then ValidityMatPropMechanical = VALID.REQD

                Case ModelDataBase.AnalysisTypeType.HelmholtzMembrane
                    If Prop = MaterialProp.Density Then ValidityMatPropMechanical = VALID.REQD

                ' Modal2D and Modal3D3 share one branch with the same four grades as Eigen2D.
                Case ModelDataBase.AnalysisTypeType.Modal2D, ModelDataBase.AnalysisTypeType.Modal3D3
                    If Prop = MaterialProp.FirstMechanical Then ValidityMatPropMechanical = VALID.REQD
                    If Prop = MaterialProp.PoissonRatio Then ValidityMatPropMechanical = VALID.USEFUL
                    If Prop = MaterialProp.Density Then ValidityMatPropMechanical = VALID.REQD
                    If Prop = MaterialProp.SpringConstant Then ValidityMatPropMechanical = VALID.REQD

                Case ModelDataBase.AnalysisTypeType.Modal3D6
                    If Prop = MaterialProp.FirstMechanical Then ValidityMatPropMechanical = VALID.REQD
                    If Prop = MaterialProp.Density Then ValidityMatPropMechanical = VALID.REQD

                Case ModelDataBase.AnalysisTypeType.ModalBeam2D
                    If Prop = MaterialProp.FirstMechanical Then ValidityMatPropMechanical = VALID.REQD
                    If Prop = MaterialProp.Density Then ValidityMatPropMechanical = VALID.REQD

                ' From the mechanical set, the flow analyses take only Density; the fluid check
                ' grades LastFluid for the same two analyses.
                Case ModelDataBase.AnalysisTypeType.NavierStokes2D, ModelDataBase.AnalysisTypeType.NavierStokesAxi
                    If Prop = MaterialProp.Density Then ValidityMatPropMechanical = VALID.REQD

                ' Static2D grades the isotropic entries, the U and V orthotropic entries and the
                ' pQ coefficients, and the pQ coefficients are USEFUL only. Density here is
                ' USEFUL, whereas the dynamic and modal branches grade it REQD.
                Case ModelDataBase.AnalysisTypeType.Static2D
                    If Prop = MaterialProp.FirstMechanical Then ValidityMatPropMechanical = VALID.REQD
                    If Prop = MaterialProp.PoissonRatio Then ValidityMatPropMechanical = VALID.USEFUL
                    If Prop = MaterialProp.Density Then ValidityMatPropMechanical = VALID.USEFUL
                    If Prop = MaterialProp.ThermalExpansionCoeff Then ValidityMatPropMechanical = VALID.USEFUL
                    If Prop = MaterialProp.YoungsModulusU Then ValidityMatPropMechanical = VALID.REQD
                    If Prop = MaterialProp.YoungsModulusV Then ValidityMatPropMechanical = VALID.REQD
                    If Prop = MaterialProp.PoissonRatioUV Then ValidityMatPropMechanical = VALID.USEFUL
                    If Prop = MaterialProp.ShearModulusUV Then ValidityMatPropMechanical = VALID.REQD
                    If Prop = MaterialProp.ThermalExpansionCoeffU Then ValidityMatPropMechanical = VALID.USEFUL
                    If Prop = MaterialProp.ThermalExpansionCoeffV Then ValidityMatPropMechanical = VALID.USEFUL
                    If Prop = MaterialProp.pQ11 Then ValidityMatPropMechanical = VALID.USEFUL
                    If Prop = MaterialProp.pQ12 Then ValidityMatPropMechanical = VALID.USEFUL
                    If Prop = MaterialProp.pQ13 Then ValidityMatPropMechanical = VALID.USEFUL
                    If Prop = MaterialProp.pQ22 Then ValidityMatPropMechanical = VALID.USEFUL
                    If Prop = MaterialProp.pQ23 Then ValidityMatPropMechanical = VALID.USEFUL
                    If Prop = MaterialProp.pQ33 Then ValidityMatPropMechanical = VALID.USEFUL
                    If Prop = MaterialProp.SpringConstant Then ValidityMatPropMechanical = VALID.REQD
                    If Prop = MaterialProp.LastMechanical Then ValidityMatPropMechanical = VALID.USEFUL

                ' Static3D extends the Static2D list with the W entries and the sQ coefficients,
                ' while the pQ coefficients are absent. So an AnisotropicPlate material under
                ' Static3D gets USEFUL for Density and IGNORED for every pQ entry. YoungsModulusW
                ' is only USEFUL, unlike the REQD U and V moduli.
                Case ModelDataBase.AnalysisTypeType.Static3D
                    If Prop = MaterialProp.FirstMechanical Then ValidityMatPropMechanical = VALID.REQD
                    If Prop = MaterialProp.PoissonRatio Then ValidityMatPropMechanical = VALID.USEFUL
                    If Prop = MaterialProp.Density Then ValidityMatPropMechanical = VALID.USEFUL
                    If Prop = MaterialProp.ThermalExpansionCoeff Then ValidityMatPropMechanical = VALID.USEFUL
                    If Prop = MaterialProp.YoungsModulusU Then ValidityMatPropMechanical = VALID.REQD
                    If Prop = MaterialProp.YoungsModulusV Then ValidityMatPropMechanical = VALID.REQD
                    If Prop = MaterialProp.YoungsModulusW Then ValidityMatPropMechanical = VALID.USEFUL
                    If Prop = MaterialProp.PoissonRatioUV Then ValidityMatPropMechanical = VALID.USEFUL
                    If Prop = MaterialProp.PoissonRatioVW Then ValidityMatPropMechanical = VALID.USEFUL
                    If Prop = MaterialProp.PoissonRatioWU Then ValidityMatPropMechanical = VALID.USEFUL
                    If Prop = MaterialProp.ShearModulusUV Then ValidityMatPropMechanical = VALID.REQD
                    If Prop = MaterialProp.ShearModulusVW Then ValidityMatPropMechanical = VALID.REQD
                    If Prop = MaterialProp.ShearModulusWU Then ValidityMatPropMechanical = VALID.REQD
                    If Prop = MaterialProp.ThermalExpansionCoeffU Then ValidityMatPropMechanical = VALID.USEFUL
                    If Prop = MaterialProp.ThermalExpansionCoeffV Then ValidityMatPropMechanical = VALID.USEFUL
                    If Prop = MaterialProp.ThermalExpansionCoeffW Then ValidityMatPropMechanical = VALID.USEFUL
                    If Prop = MaterialProp.sQ11 Then ValidityMatPropMechanical = VALID.USEFUL
                    If Prop = MaterialProp.sQ12 Then ValidityMatPropMechanical = VALID.USEFUL
                    If Prop = MaterialProp.sQ13 Then ValidityMatPropMechanical = VALID.USEFUL
                    If Prop = MaterialProp.sQ14 Then ValidityMatPropMechanical = VALID.USEFUL
                    If Prop = MaterialProp.sQ15 Then ValidityMatPropMechanical = VALID.USEFUL
                    If Prop = MaterialProp.sQ16 Then ValidityMatPropMechanical = VALID.USEFUL
                    If Prop = MaterialProp.sQ22 Then ValidityMatPropMechanical = VALID.USEFUL
                    If Prop = MaterialProp.sQ23 Then ValidityMatPropMechanical = VALID.USEFUL
                    If Prop = MaterialProp.sQ24 Then ValidityMatPropMechanical = VALID.USEFUL
                    If Prop = MaterialProp.sQ25 Then ValidityMatPropMechanical = VALID.USEFUL
                    If Prop = MaterialProp.sQ26 Then ValidityMatPropMechanical = VALID.USEFUL
                    If Prop = MaterialProp.sQ33 Then ValidityMatPropMechanical = VALID.USEFUL
                    If Prop = MaterialProp.sQ34 Then ValidityMatPropMechanical = VALID.USEFUL
                    If Prop = MaterialProp.sQ35 Then ValidityMatPropMechanical = VALID.USEFUL
                    If Prop = MaterialProp.sQ36 Then ValidityMatPropMechanical = VALID.USEFUL
                    If Prop = MaterialProp.sQ44 Then ValidityMatPropMechanical = VALID.USEFUL
                    If Prop = MaterialProp.sQ45 Then ValidityMatPropMechanical = VALID.USEFUL
                    If Prop = MaterialProp.sQ46 Then ValidityMatPropMechanical = VALID.USEFUL
                    If Prop = MaterialProp.sQ55 Then ValidityMatPropMechanical = VALID.USEFUL
                    If Prop = MaterialProp.sQ56 Then ValidityMatPropMechanical = VALID.USEFUL
                    If Prop = MaterialProp.sQ66 Then ValidityMatPropMechanical = VALID.USEFUL
                    If Prop = MaterialProp.SpringConstant Then ValidityMatPropMechanical = VALID.REQD
                    If Prop = MaterialProp.LastMechanical Then ValidityMatPropMechanical = VALID.USEFUL

                ' StaticAxi lists only isotropic entries, so an Orthotropic material under it gets
                ' USEFUL for Density and IGNORED for the rest.
                Case ModelDataBase.AnalysisTypeType.StaticAxi
                    If Prop = MaterialProp.FirstMechanical Then ValidityMatPropMechanical = VALID.REQD
                    If Prop = MaterialProp.PoissonRatio Then ValidityMatPropMechanical = VALID.USEFUL
                    If Prop = MaterialProp.Density Then ValidityMatPropMechanical = VALID.USEFUL
                    If Prop = MaterialProp.ThermalExpansionCoeff Then ValidityMatPropMechanical = VALID.USEFUL

                ' ThermalTransient3D takes only Density from the mechanical set; the thermal check
                ' grades the remaining entries for the same analysis.
                Case ModelDataBase.AnalysisTypeType.ThermalTransient3D
                    If Prop = MaterialProp.Density Then ValidityMatPropMechanical = VALID.REQD

                'Just density USEFUL rather than REQD
                Case ModelDataBase.AnalysisTypeType.PotentialFlow2D, ModelDataBase.AnalysisTypeType.PotentialFlow3D
                    If Prop = MaterialProp.Density Then ValidityMatPropMechanical = VALID.USEFUL

                ' BucklingBeam2D grades FirstMechanical alone, so Density, which EigenBeam2D and
                ' ModalBeam2D grade REQD, is IGNORED for buckling.
                Case ModelDataBase.AnalysisTypeType.BucklingBeam2D
                    If Prop = MaterialProp.FirstMechanical Then ValidityMatPropMechanical = VALID.REQD

                ' The MaxCode branch grades the isotropic and spring entries exactly as Static2D
                ' grades them, and grades no orthotropic or anisotropic entry.
                Case ModelDataBase.AnalysisTypeType.MaxCode
                    If Prop = MaterialProp.ThermalExpansionCoeff Then ValidityMatPropMechanical = VALID.USEFUL
                    If Prop = MaterialProp.Density Then ValidityMatPropMechanical = VALID.USEFUL
                    If Prop = MaterialProp.FirstMechanical Then ValidityMatPropMechanical = VALID.REQD
                    If Prop = MaterialProp.PoissonRatio Then ValidityMatPropMechanical = VALID.USEFUL
                    If Prop = MaterialProp.SpringConstant Then ValidityMatPropMechanical = VALID.REQD
                    If Prop = MaterialProp.LastMechanical Then ValidityMatPropMechanical = VALID.USEFUL

            End Select
        End If

    End Function

    ''' <summary>
    ''' Grades thermal properties with the same two stages as the mechanical check. Worked example:
    ''' Type OrthotropicLocal with Prop FirstThermal comes back IGNORED even under ThermalSteady3D,
    ''' where FirstThermal is REQD, because the filter rejects it first.
    ''' </summary>
    Public Function ValidityMatPropThermal(ByVal Prop As MaterialProp, _
        Optional ByVal Type As ThermalPropertiesType = -100) As VALID

        ' Omitting Type passes every property straight to the analysis table.
        If Type = -100 Then
            ValidityMatPropThermal = VALID.NULL
        Else

            ValidityMatPropThermal = VALID.IGNORED

            ' SpecificHeat is in both lists, so it reaches the table for either thermal model;
            ' FirstThermal passes only for Isotropic, and the conductivity entries only for
            ' OrthotropicLocal.
            Select Case Type
                Case ThermalPropertiesType.Isotropic
                    Select Case Prop
                        Case MaterialProp.FirstThermal, MaterialProp.SpecificHeat
                            ValidityMatPropThermal = VALID.NULL
                    End Select
                Case ThermalPropertiesType.OrthotropicLocal
                    Select Case Prop
                        Case MaterialProp.ThermalConductivityU, MaterialProp.ThermalConductivityV, MaterialProp.LastThermal, MaterialProp.SpecificHeat
                            ValidityMatPropThermal = VALID.NULL
                    End Select
            End Select
        End If

        ' Only ThermalSteady3D and ThermalTransient3D grade anything here; every other analysis,
        ' mechanical and fluid ones included, returns IGNORED for all thermal properties.
        If ValidityMatPropThermal = VALID.NULL Then

            ValidityMatPropThermal = VALID.IGNORED
            Select Case AnalysisType

                ' SpecificHeat is not listed for the steady analysis, so it is IGNORED there
                ' whatever Type is given. FirstThermal is the one REQD entry, so an
                ' OrthotropicLocal material has no REQD property under ThermalSteady3D.
                Case ModelDataBase.AnalysisTypeType.ThermalSteady3D
                    If Prop = MaterialProp.FirstThermal Then ValidityMatPropThermal = VALID.REQD
                    If Prop = MaterialProp.ThermalConductivityU Then ValidityMatPropThermal = VALID.USEFUL
                    If Prop = MaterialProp.ThermalConductivityV Then ValidityMatPropThermal = VALID.USEFUL
                    If Prop = MaterialProp.LastThermal Then ValidityMatPropThermal = VALID.USEFUL

                'Note that the Specific Heat is UNUSED and marked as REQUIRED
                'otherwise we get incorrect mesh focusing via the density
                Case ModelDataBase.AnalysisTypeType.ThermalTransient3D
                    If Prop = MaterialProp.FirstThermal Then ValidityMatPropThermal = VALID.REQD
                    If Prop = MaterialProp.ThermalConductivityU Then ValidityMatPropThermal = VALID.USEFUL
                    If Prop = MaterialProp.ThermalConductivityV Then ValidityMatPropThermal = VALID.USEFUL
                    If Prop = MaterialProp.LastThermal Then ValidityMatPropThermal = VALID.USEFUL
                    If Prop = MaterialProp.SpecificHeat Then ValidityMatPropThermal = VALID.REQD

            End Select
        End If
    End Function

    ''' <summary>
    ''' Grades fluid properties with the same two stages. No branch of the table assigns REQD, so
    ''' the result is only ever USEFUL or IGNORED. Worked example: Type Newtonian with Prop
    ''' LastFluid gives USEFUL under NavierStokes2D. Type HerschelBulkley with the same Prop gives
    ''' IGNORED, because LastFluid is not in that model's list.
    ''' </summary>
    Public Function ValidityMatPropFluid(ByVal Prop As MaterialProp, _
        Optional ByVal Type As FluidPropertiesType = -100) As VALID

        If Type = -100 Then
            ValidityMatPropFluid = VALID.NULL
        Else

            ValidityMatPropFluid = VALID.IGNORED

            ' The Newtonian list holds LastFluid alone, and the three HerschelBulkley entries are
            ' distinct from it, so no property passes the filter for both models.
            Select Case Type
                Case FluidPropertiesType.Newtonian
                    Select Case Prop
                        Case MaterialProp.LastFluid
                            ValidityMatPropFluid = VALID.NULL
                    End Select

                Case FluidPropertiesType.HerschelBulkley
                    Select Case Prop
                        Case MaterialProp.CriticalStress, MaterialProp.ConsistenceFactor, MaterialProp.Exponentn
                            ValidityMatPropFluid = VALID.NULL
                    End Select

            End Select
        End If

        If ValidityMatPropFluid = VALID.NULL Then

            ValidityMatPropFluid = VALID.IGNORED
            Select Case AnalysisType

                ' These analyses grade only LastFluid, so the HerschelBulkley properties are
                ' IGNORED here even though they pass their type filter.
                Case ModelDataBase.AnalysisTypeType.NavierStokes2D, ModelDataBase.AnalysisTypeType.NavierStokesAxi
                    If Prop = MaterialProp.LastFluid Then ValidityMatPropFluid = VALID.USEFUL

                ' NonNewtonianVelocity grades only the HerschelBulkley entries, so a Newtonian
                ' material gets IGNORED for every property under it.
                Case ModelDataBase.AnalysisTypeType.NonNewtonianVelocity
                    If Prop = MaterialProp.ConsistenceFactor Then ValidityMatPropFluid = VALID.USEFUL
                    If Prop = MaterialProp.Exponentn Then ValidityMatPropFluid = VALID.USEFUL
                    If Prop = MaterialProp.CriticalStress Then ValidityMatPropFluid = VALID.USEFUL

            End Select
        End If
    End Function

    ''' <summary>
    ''' Grades electromagnetic properties in the same two stages, with three material forms:
    ''' Isotropic, Orthotropic and Extensive. Worked example: Type Orthotropic with Prop
    ''' PermittivityW gives IGNORED under ElectroStatic2D, which has no W entry, but USEFUL under
    ''' ElectroStatic3D.
    ''' </summary>
    Public Function ValidityMatPropEM(ByVal Prop As MaterialProp, _
            Optional ByVal Type As ElectromagneticPropertiesType = -100) As VALID

        If Type = -100 Then
            ValidityMatPropEM = VALID.NULL
        Else

            ValidityMatPropEM = VALID.IGNORED

            ' Isotropic passes Conductivity, FirstEM and Permeability; its two Case lines have the
            ' same effect. Extensive passes only Resistance.
            Select Case Type

                Case ElectromagneticPropertiesType.Isotropic
                    Select Case Prop
                        Case MaterialProp.Conductivity, MaterialProp.FirstEM
                            ValidityMatPropEM = VALID.NULL
                        Case MaterialProp.Permeability
                            ValidityMatPropEM = VALID.NULL

                    End Select

                Case ElectromagneticPropertiesType.Orthotropic
                    Select Case Prop
                        Case MaterialProp.ConductivityU, MaterialProp.ConductivityV, MaterialProp.ConductivityW, MaterialProp.PermittivityU, _
                            MaterialProp.PermittivityV, MaterialProp.PermittivityW, MaterialProp.PermeabilityU, MaterialProp.PermeabilityV, _
                            MaterialProp.LastEM
                            ValidityMatPropEM = VALID.NULL

                    End Select

                Case ElectromagneticPropertiesType.Extensive
                    Select Case Prop
                        Case MaterialProp.Resistance : ValidityMatPropEM = VALID.NULL
                    End Select
            End Select
        End If

        ' Only the four analyses below grade anything; every other analysis returns IGNORED for
        ' each electromagnetic property.
        If ValidityMatPropEM = VALID.NULL Then

            ValidityMatPropEM = VALID.IGNORED

            Select Case AnalysisType

                ' DCCurrent3D grades both Conductivity and Resistance REQD, but they sit in
                ' different type lists. For an Isotropic material Resistance is therefore IGNORED,
                ' and for an Extensive one Conductivity is IGNORED; both are REQD only when Type
                ' is omitted.
                Case ModelDataBase.AnalysisTypeType.DCCurrent3D
                    If Prop = MaterialProp.Conductivity Then ValidityMatPropEM = VALID.REQD
                    If Prop = MaterialProp.ConductivityU Then ValidityMatPropEM = VALID.USEFUL
                    If Prop = MaterialProp.ConductivityV Then ValidityMatPropEM = VALID.USEFUL
                    If Prop = MaterialProp.ConductivityW Then ValidityMatPropEM = VALID.USEFUL
                    If Prop = MaterialProp.Resistance Then ValidityMatPropEM = VALID.REQD

                ' FirstEM is the only REQD entry for electrostatics and passes only the isotropic
                ' filter, so an Orthotropic material here has USEFUL permittivities and no REQD
                ' entry.
                Case ModelDataBase.AnalysisTypeType.ElectroStatic2D
                    If Prop = MaterialProp.FirstEM Then ValidityMatPropEM = VALID.REQD
                    If Prop = MaterialProp.PermittivityU Then ValidityMatPropEM = VALID.USEFUL
                    If Prop = MaterialProp.PermittivityV Then ValidityMatPropEM = VALID.USEFUL

                Case ModelDataBase.AnalysisTypeType.ElectroStatic3D
                    If Prop = MaterialProp.FirstEM Then ValidityMatPropEM = VALID.REQD
                    If Prop = MaterialProp.PermittivityU Then ValidityMatPropEM = VALID.USEFUL
                    If Prop = MaterialProp.PermittivityV Then ValidityMatPropEM = VALID.USEFUL
                    If Prop = MaterialProp.PermittivityW Then ValidityMatPropEM = VALID.USEFUL

                ' Permeability passes only for Isotropic, so an Orthotropic material under
                ' MagnetoStatic2D gets USEFUL for PermeabilityU and PermeabilityV and has no REQD
                ' entry.
                Case ModelDataBase.AnalysisTypeType.MagnetoStatic2D
                    If Prop = MaterialProp.Permeability Then ValidityMatPropEM = VALID.REQD
                    If Prop = MaterialProp.PermeabilityU Then ValidityMatPropEM = VALID.USEFUL
                    If Prop = MaterialProp.PermeabilityV Then ValidityMatPropEM = VALID.USEFUL

            End Select
        End If
    End Function

End Class
