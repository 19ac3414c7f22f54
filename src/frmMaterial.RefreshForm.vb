' Loads the current Material into the material dialog: it checks the radio button for each
' property family, greys out the options and input fields that do not fit the elements using this
' material, fills the text boxes with stored values, and picks a starting tab. The set of element
' shapes that use this material drives everything else. Each geometric, mechanical, thermal, fluid
' and electromagnetic option is enabled only if MaterialCollection rates it USEFUL for every one
' of those shapes under the model's analysis type. Field enabling is delegated to the IsEnabled*
' helpers. Text boxes are cleared and then refilled, so no value from an earlier refresh survives
' unless the material still has it.
Partial Friend Class frmMaterial
    Inherits Form

#Region "Functions and Methods"

    ''' <summary>
    ''' Rebuilds the whole form from Material and the project model, so it can be called again after
    ''' the material or the model changes. Radio selection comes first, then the CheckedChanged
    ''' handlers, then option and field enabling, then values, then the tab choice.
    ''' </summary>
    Private Sub RefreshForm()
        ' Every later read of property values, layer data and temperature tables goes through
        ' wProp, so all of them come from the same Material value.
        Dim wProp As MaterialProperties = Material


        ' Radios of one family share a container, so checking one clears the others. If
        ' GeometricType holds a value not listed here, no case matches and whichever radio was
        ' checked before stays checked. The same holds for the four Select blocks below.
        Select Case wProp.GeometricType
            Case GeometricPropertiesType.NoType
                rdoGeoNone.Checked = True
            Case GeometricPropertiesType.Plate
                rdoPlate.Checked = True
            Case GeometricPropertiesType.CSection
                rdoC.Checked = True
            Case GeometricPropertiesType.TSection
                rdoT.Checked = True
            Case GeometricPropertiesType.LSection
                rdoL.Checked = True
            Case GeometricPropertiesType.ISection
                rdoI.Checked = True
            Case GeometricPropertiesType.RectangularBar
                rdoRectBar.Checked = True
            Case GeometricPropertiesType.RectangularTube
                rdoRectTube.Checked = True
            Case GeometricPropertiesType.CircularBar
                rdoCircularBar.Checked = True
            Case GeometricPropertiesType.UniformCircularTube
                rdoUniformCircularTube.Checked = True
            Case GeometricPropertiesType.UniformGeneralSection
                rdoUniformGeneralSection.Checked = True
            Case GeometricPropertiesType.TaperedGeneralSection
                rdoTaperedGeneralSection.Checked = True
        End Select

        ' The Orthotropic mechanical type maps to the radio named rdoOrthotropicSolid. No separate
        ' orthotropic plate radio appears here.
        Select Case wProp.MechanicalType
            Case MechanicalPropertiesType.NoType
                rdoMechNone.Checked = True
            Case MechanicalPropertiesType.Isotropic
                rdoIsotropic.Checked = True
            Case MechanicalPropertiesType.Orthotropic
                rdoOrthotropicSolid.Checked = True
            Case MechanicalPropertiesType.AnisotropicPlate
                rdoAnisotropicPlate.Checked = True
            Case MechanicalPropertiesType.AnisotropicSolid
                rdoAnisotropicSolid.Checked = True
            Case MechanicalPropertiesType.Laminate
                rdoLaminate.Checked = True
            Case MechanicalPropertiesType.Spring
                rdoSpring.Checked = True
        End Select

        ' Selects the thermal radio. TempDependent is the mode whose tables are rebuilt from the
        ' TempDepTC and TempDepCp lists near the end.
        Select Case wProp.ThermalType
            Case ThermalPropertiesType.NoType
                rdoThermNone.Checked = True
            Case ThermalPropertiesType.Isotropic
                rdoThIsotropic.Checked = True
            Case ThermalPropertiesType.TempDependent
                rdoThTempDep.Checked = True
            Case ThermalPropertiesType.OrthotropicLocal
                rdoThOrthotropicLocal.Checked = True
        End Select

        ' Selects the fluid radio; the Newtonian and Herschel-Bulkley values are written to the *2
        ' text boxes further down.
        Select Case wProp.FluidType
            Case FluidPropertiesType.NoType
                rdoFluidNone.Checked = True
            Case FluidPropertiesType.Newtonian
                rdoFlNewtonian.Checked = True
            Case FluidPropertiesType.HerschelBulkley
                rdoFlHerschelBulkley.Checked = True
        End Select

        ' Selects the electromagnetic radio; Isotropic, Orthotropic and Extensive map one to one
        ' onto their radios.
        Select Case wProp.EMType
            Case ElectromagneticPropertiesType.NoType
                rdoEMNone.Checked = True
            Case ElectromagneticPropertiesType.Isotropic
                rdoEMIsotropic.Checked = True
            Case ElectromagneticPropertiesType.Orthotropic
                rdoEMOrthotropic.Checked = True
            Case ElectromagneticPropertiesType.Extensive
                rdoEMExtensive.Checked = True
        End Select

        ' The handlers run once per family so each panel matches the radios just checked. They
        ' receive Nothing for both sender and e, so they must not depend on either argument. They
        ' run before the enabling below, so any Enabled values they set on the controls that
        ' follow are overwritten.
        rdoGeometric_CheckedChanged(Nothing, Nothing)
        rdoMechanical_CheckedChanged(Nothing, Nothing)
        rdoFluid_CheckedChanged(Nothing, Nothing)
        rdoThermal_CheckedChanged(Nothing, Nothing)
        rdoEM_CheckedChanged(Nothing, Nothing)


        ' The title shows the material's name in brackets, for example "Material Properties
        ' (Steel)" when MaterialName is Steel.
        Me.Text = "Material Properties (" & MaterialName & ")"

        ' Element numbers run from 1 to NEGESGlobal. With zero elements the loop does not run and
        ' the table stays empty.
        Dim wElementTable As New ArrayList
        For I = 1 To Project.MDLmodel.NEGESGlobal
            ' Uses reference identity (Is). Only elements whose ActualMaterial is this very object
            ' are collected; an equal-looking but separate material object does not match.
            If Project.MDLmodel.Element(I).Material.ActualMaterial Is Material Then
                wElementTable.Add(I)
            End If
        Next
        ' The dictionary serves as a set of distinct shapes, and the stored 0 is never read. For
        ' example, elements shaped HEX8, HEX8 and LINE2 give two keys, HEX8 and LINE2, so each
        ' shape is validated once.
        Dim wShapeTable As New Dictionary(Of ShapeType, Integer)
        For Each wElem As Integer In wElementTable
            wShapeTable(Project.MDLmodel.Element(wElem).Shape) = 0
        Next

        ' Every option is re-enabled before the shape checks, because an earlier refresh for
        ' another material or model state may have disabled some. The loop below can only switch
        ' options off.
        rdoGeoNone.Enabled = True
        rdoPlate.Enabled = True
        rdoC.Enabled = True
        rdoT.Enabled = True
        rdoL.Enabled = True
        rdoI.Enabled = True
        rdoRectBar.Enabled = True
        rdoRectTube.Enabled = True
        rdoCircularBar.Enabled = True
        rdoUniformCircularTube.Enabled = True
        rdoUniformGeneralSection.Enabled = True
        rdoTaperedGeneralSection.Enabled = True

        rdoMechNone.Enabled = True
        rdoIsotropic.Enabled = True
        rdoOrthotropicSolid.Enabled = True
        rdoAnisotropicPlate.Enabled = True
        rdoAnisotropicSolid.Enabled = True
        rdoLaminate.Enabled = True
        rdoSpring.Enabled = True

        rdoThermNone.Enabled = True
        rdoThIsotropic.Enabled = True
        rdoThTempDep.Enabled = True
        rdoThOrthotropicLocal.Enabled = True

        rdoFluidNone.Enabled = True
        rdoFlNewtonian.Enabled = True
        rdoFlHerschelBulkley.Enabled = True

        rdoEMNone.Enabled = True
        rdoEMIsotropic.Enabled = True
        rdoEMOrthotropic.Enabled = True
        rdoEMExtensive.Enabled = True

        ' Each shape can only disable options, so an option stays enabled only when every shape in
        ' use rates it USEFUL. For example, if HEX8 rates Plate USEFUL but LINE2 does not, Plate
        ' ends up disabled. With an empty shape table nothing is disabled and all options stay
        ' available.
        For Each wShape As ShapeType In wShapeTable.Keys
            ' Any result other than VALID.USEFUL disables the option, whatever other values VALID
            ' may have.
            If MaterialCollection.ValidityGeometricType(Project.MDLmodel.AnalysisType, wShape, GeometricPropertiesType.NoType) <> VALID.USEFUL Then
                rdoGeoNone.Enabled = False
            End If
            If MaterialCollection.ValidityGeometricType(Project.MDLmodel.AnalysisType, wShape, GeometricPropertiesType.Plate) <> VALID.USEFUL Then
                rdoPlate.Enabled = False
            End If
            If MaterialCollection.ValidityGeometricType(Project.MDLmodel.AnalysisType, wShape, GeometricPropertiesType.CSection) <> VALID.USEFUL Then
                rdoC.Enabled = False
            End If
            If MaterialCollection.ValidityGeometricType(Project.MDLmodel.AnalysisType, wShape, GeometricPropertiesType.TSection) <> VALID.USEFUL Then
                rdoT.Enabled = False
            End If
            If MaterialCollection.ValidityGeometricType(Project.MDLmodel.AnalysisType, wShape, GeometricPropertiesType.LSection) <> VALID.USEFUL Then
                rdoL.Enabled = False
            End If
            If MaterialCollection.ValidityGeometricType(Project.MDLmodel.AnalysisType, wShape, GeometricPropertiesType.ISection) <> VALID.USEFUL Then
                rdoI.Enabled = False
            End If
            If MaterialCollection.ValidityGeometricType(Project.MDLmodel.AnalysisType, wShape, GeometricPropertiesType.RectangularBar) <> VALID.USEFUL Then
                rdoRectBar.Enabled = False
            End If
            If MaterialCollection.ValidityGeometricType(Project.MDLmodel.AnalysisType, wShape, GeometricPropertiesType.RectangularTube) <> VALID.USEFUL Then
                rdoRectTube.Enabled = False
            End If
            If MaterialCollection.ValidityGeometricType(Project.MDLmodel.AnalysisType, wShape, GeometricPropertiesType.CircularBar) <> VALID.USEFUL Then
                rdoCircularBar.Enabled = False
            End If
            If MaterialCollection.ValidityGeometricType(Project.MDLmodel.AnalysisType, wShape, GeometricPropertiesType.UniformCircularTube) <> VALID.USEFUL Then
                rdoUniformCircularTube.Enabled = False
            End If
            If MaterialCollection.ValidityGeometricType(Project.MDLmodel.AnalysisType, wShape, GeometricPropertiesType.UniformGeneralSection) <> VALID.USEFUL Then
                rdoUniformGeneralSection.Enabled = False
            End If
            If MaterialCollection.ValidityGeometricType(Project.MDLmodel.AnalysisType, wShape, GeometricPropertiesType.TaperedGeneralSection) <> VALID.USEFUL Then
                rdoTaperedGeneralSection.Enabled = False
            End If

            ' The mechanical options follow the same rule. Each check uses the shared analysis
            ' type and the current shape, including the NoType option.
            If MaterialCollection.ValidityMechType(Project.MDLmodel.AnalysisType, wShape, MechanicalPropertiesType.NoType) <> VALID.USEFUL Then
                rdoMechNone.Enabled = False
            End If
            If MaterialCollection.ValidityMechType(Project.MDLmodel.AnalysisType, wShape, MechanicalPropertiesType.Isotropic) <> VALID.USEFUL Then
                rdoIsotropic.Enabled = False
            End If
            If MaterialCollection.ValidityMechType(Project.MDLmodel.AnalysisType, wShape, MechanicalPropertiesType.Orthotropic) <> VALID.USEFUL Then
                rdoOrthotropicSolid.Enabled = False
            End If
            If MaterialCollection.ValidityMechType(Project.MDLmodel.AnalysisType, wShape, MechanicalPropertiesType.AnisotropicPlate) <> VALID.USEFUL Then
                rdoAnisotropicPlate.Enabled = False
            End If
            If MaterialCollection.ValidityMechType(Project.MDLmodel.AnalysisType, wShape, MechanicalPropertiesType.AnisotropicSolid) <> VALID.USEFUL Then
                rdoAnisotropicSolid.Enabled = False
            End If
            If MaterialCollection.ValidityMechType(Project.MDLmodel.AnalysisType, wShape, MechanicalPropertiesType.Laminate) <> VALID.USEFUL Then
                rdoLaminate.Enabled = False
            End If
            If MaterialCollection.ValidityMechType(Project.MDLmodel.AnalysisType, wShape, MechanicalPropertiesType.Spring) <> VALID.USEFUL Then
                rdoSpring.Enabled = False
            End If

            ' The thermal options follow the same rule.
            If MaterialCollection.ValidityThermalType(Project.MDLmodel.AnalysisType, wShape, ThermalPropertiesType.NoType) <> VALID.USEFUL Then
                rdoThermNone.Enabled = False
            End If
            If MaterialCollection.ValidityThermalType(Project.MDLmodel.AnalysisType, wShape, ThermalPropertiesType.Isotropic) <> VALID.USEFUL Then
                rdoThIsotropic.Enabled = False
            End If
            If MaterialCollection.ValidityThermalType(Project.MDLmodel.AnalysisType, wShape, ThermalPropertiesType.TempDependent) <> VALID.USEFUL Then
                rdoThTempDep.Enabled = False
            End If
            If MaterialCollection.ValidityThermalType(Project.MDLmodel.AnalysisType, wShape, ThermalPropertiesType.OrthotropicLocal) <> VALID.USEFUL Then
                rdoThOrthotropicLocal.Enabled = False
            End If

            ' The fluid options follow the same rule.
            If MaterialCollection.ValidityFluidType(Project.MDLmodel.AnalysisType, wShape, FluidPropertiesType.NoType) <> VALID.USEFUL Then
                rdoFluidNone.Enabled = False
            End If
            If MaterialCollection.ValidityFluidType(Project.MDLmodel.AnalysisType, wShape, FluidPropertiesType.Newtonian) <> VALID.USEFUL Then
                rdoFlNewtonian.Enabled = False
            End If
            If MaterialCollection.ValidityFluidType(Project.MDLmodel.AnalysisType, wShape, FluidPropertiesType.HerschelBulkley) <> VALID.USEFUL Then
                rdoFlHerschelBulkley.Enabled = False
            End If

            ' The electromagnetic options follow the same rule.
            If MaterialCollection.ValidityEMType(Project.MDLmodel.AnalysisType, wShape, ElectromagneticPropertiesType.NoType) <> VALID.USEFUL Then
                rdoEMNone.Enabled = False
            End If
            If MaterialCollection.ValidityEMType(Project.MDLmodel.AnalysisType, wShape, ElectromagneticPropertiesType.Isotropic) <> VALID.USEFUL Then
                rdoEMIsotropic.Enabled = False
            End If
            If MaterialCollection.ValidityEMType(Project.MDLmodel.AnalysisType, wShape, ElectromagneticPropertiesType.Orthotropic) <> VALID.USEFUL Then
                rdoEMOrthotropic.Enabled = False
            End If
            If MaterialCollection.ValidityEMType(Project.MDLmodel.AnalysisType, wShape, ElectromagneticPropertiesType.Extensive) <> VALID.USEFUL Then
                rdoEMExtensive.Enabled = False
            End If
        Next

        ' This extra restriction applies only when this material is on at least one LINE2 element
        ' and the analysis type is Static3D, Eigen3D6 or Modal3D6. And evaluates both sides, but
        ' both are plain comparisons.
        If wShapeTable.ContainsKey(ShapeType.LINE2) And
            (Project.MDLmodel.AnalysisType = ModelDataBase.AnalysisTypeType.Static3D Or
             Project.MDLmodel.AnalysisType = ModelDataBase.AnalysisTypeType.Eigen3D6 Or
             Project.MDLmodel.AnalysisType = ModelDataBase.AnalysisTypeType.Modal3D6) Then
            ' This loop scans every element in the model, not only those using this material. One
            ' LINE2 element with Truss False anywhere is enough to disable the C, T and L section
            ' options. Once disabled, they stay disabled for the rest of the loop.
            For I = 1 To Project.MDLmodel.NEGESGlobal
                If Project.MDLmodel.Element(I).Shape = ShapeType.LINE2 AndAlso
                    Not Project.MDLmodel.Element(I).Truss Then
                    rdoC.Enabled = False
                    rdoT.Enabled = False
                    rdoL.Enabled = False
                End If
            Next
        End If


        ' The first geometric key feeds the thickness field and the last geometric key feeds the
        ' plain-strain check box. Each label follows the enabled state of its input.
        lblThickness.Enabled = IsEnabledGeo(MaterialProp.FirstGeometric)
        txtThickness.Enabled = IsEnabledGeo(MaterialProp.FirstGeometric)
        chkPlainStrain.Enabled = IsEnabledGeo(MaterialProp.LastGeometric)

        lbla.Enabled = IsEnabledGeo(MaterialProp.Ca)
        txtCa.Enabled = IsEnabledGeo(MaterialProp.Ca)
        lblb.Enabled = IsEnabledGeo(MaterialProp.Cb)
        txtCb.Enabled = IsEnabledGeo(MaterialProp.Cb)
        lblc.Enabled = IsEnabledGeo(MaterialProp.Cc)
        txtCc.Enabled = IsEnabledGeo(MaterialProp.Cc)
        lbld.Enabled = IsEnabledGeo(MaterialProp.Cd)
        txtCd.Enabled = IsEnabledGeo(MaterialProp.Cd)

        Label5.Enabled = IsEnabledGeo(MaterialProp.Ta)
        txtTa.Enabled = IsEnabledGeo(MaterialProp.Ta)
        Label4.Enabled = IsEnabledGeo(MaterialProp.Tb)
        txtTb.Enabled = IsEnabledGeo(MaterialProp.Tb)
        Label3.Enabled = IsEnabledGeo(MaterialProp.Tc)
        txtTc.Enabled = IsEnabledGeo(MaterialProp.Tc)
        Label2.Enabled = IsEnabledGeo(MaterialProp.Td)
        txtTd.Enabled = IsEnabledGeo(MaterialProp.Td)

        Label10.Enabled = IsEnabledGeo(MaterialProp.La)
        txtLa.Enabled = IsEnabledGeo(MaterialProp.La)
        Label9.Enabled = IsEnabledGeo(MaterialProp.Lb)
        txtLb.Enabled = IsEnabledGeo(MaterialProp.Lb)
        Label8.Enabled = IsEnabledGeo(MaterialProp.Lc)
        txtLc.Enabled = IsEnabledGeo(MaterialProp.Lc)

        Label15.Enabled = IsEnabledGeo(MaterialProp.Ia)
        txtIa.Enabled = IsEnabledGeo(MaterialProp.Ia)
        Label14.Enabled = IsEnabledGeo(MaterialProp.Ib)
        txtIb.Enabled = IsEnabledGeo(MaterialProp.Ib)
        Label13.Enabled = IsEnabledGeo(MaterialProp.Ic)
        txtIc.Enabled = IsEnabledGeo(MaterialProp.Ic)
        Label12.Enabled = IsEnabledGeo(MaterialProp.Id)
        txtId.Enabled = IsEnabledGeo(MaterialProp.Id)

        Label20.Enabled = IsEnabledGeo(MaterialProp.Recta)
        txtRectBara.Enabled = IsEnabledGeo(MaterialProp.Recta)
        Label19.Enabled = IsEnabledGeo(MaterialProp.Rectb)
        txtRectBarb.Enabled = IsEnabledGeo(MaterialProp.Rectb)


        ' The rectangular tube reuses the Recta and Rectb keys of the rectangular bar, so the bar
        ' and tube width and height fields are always enabled together. Only the wall thickness
        ' has its own key.
        Label25.Enabled = IsEnabledGeo(MaterialProp.Recta)
        txtRectTubea.Enabled = IsEnabledGeo(MaterialProp.Recta)
        Label24.Enabled = IsEnabledGeo(MaterialProp.Rectb)
        txtRectTubeb.Enabled = IsEnabledGeo(MaterialProp.Rectb)
        Label23.Enabled = IsEnabledGeo(MaterialProp.RectThickness)
        txtRectThickness.Enabled = IsEnabledGeo(MaterialProp.RectThickness)

        ' The circular bar diameter and the tube outer size share the RoundOD key, and only the
        ' tube has an inner size (RoundID).
        Label30.Enabled = IsEnabledGeo(MaterialProp.RoundOD)
        txtCircularBara.Enabled = IsEnabledGeo(MaterialProp.RoundOD)

        Label35.Enabled = IsEnabledGeo(MaterialProp.RoundOD)
        txtCircularTubeRo.Enabled = IsEnabledGeo(MaterialProp.RoundOD)
        Label34.Enabled = IsEnabledGeo(MaterialProp.RoundID)
        txtCircularTubeRi.Enabled = IsEnabledGeo(MaterialProp.RoundID)

        ' The general-section constants (Iyy, Izz, torsion constant, area, perimeter) and the
        ' tapered pair of area and perimeter values each have their own key.
        Label32.Enabled = IsEnabledGeo(MaterialProp.Iyy)
        txtIyy.Enabled = IsEnabledGeo(MaterialProp.Iyy)
        Label29.Enabled = IsEnabledGeo(MaterialProp.Izz)
        txtIzz.Enabled = IsEnabledGeo(MaterialProp.Izz)
        Label28.Enabled = IsEnabledGeo(MaterialProp.TorsionConstant)
        txtTorsionConstant.Enabled = IsEnabledGeo(MaterialProp.TorsionConstant)
        Label27.Enabled = IsEnabledGeo(MaterialProp.Area)
        txtArea.Enabled = IsEnabledGeo(MaterialProp.Area)
        Label33.Enabled = IsEnabledGeo(MaterialProp.Perimeter)
        txtPerimeter.Enabled = IsEnabledGeo(MaterialProp.Perimeter)

        Label42.Enabled = IsEnabledGeo(MaterialProp.Area1)
        txtArea1.Enabled = IsEnabledGeo(MaterialProp.Area1)
        Label40.Enabled = IsEnabledGeo(MaterialProp.Area2)
        txtArea2.Enabled = IsEnabledGeo(MaterialProp.Area2)
        Label41.Enabled = IsEnabledGeo(MaterialProp.Perimeter1)
        txtPerimeter1.Enabled = IsEnabledGeo(MaterialProp.Perimeter1)
        Label39.Enabled = IsEnabledGeo(MaterialProp.Perimeter2)
        txtPerimeter2.Enabled = IsEnabledGeo(MaterialProp.Perimeter2)

        lblPy.Enabled = IsEnabledGeo(MaterialProp.StressRecoveryY)
        txty.Enabled = IsEnabledGeo(MaterialProp.StressRecoveryY)
        lblPz.Enabled = IsEnabledGeo(MaterialProp.StressRecoveryZ)
        txtz.Enabled = IsEnabledGeo(MaterialProp.StressRecoveryZ)


        ' The first mechanical key feeds the Young's modulus box. Density, thermal expansion and
        ' speed of sound are enabled through the same IsEnabled helper as the mechanical keys.
        Label37.Enabled = IsEnabled(MaterialProp.FirstMechanical)
        txtYoungsModulus.Enabled = IsEnabled(MaterialProp.FirstMechanical)
        Label38.Enabled = IsEnabled(MaterialProp.PoissonRatio)
        txtPoissonRatio.Enabled = IsEnabled(MaterialProp.PoissonRatio)
        Label43.Enabled = IsEnabled(MaterialProp.Density)
        txtDensity.Enabled = IsEnabled(MaterialProp.Density)
        Label45.Enabled = IsEnabled(MaterialProp.ThermalExpansionCoeff)
        TxtThermalExpansion.Enabled = IsEnabled(MaterialProp.ThermalExpansionCoeff)

        Label11.Enabled = IsEnabled(MaterialProp.SpeedOfSound)
        txtSpeedOfSound.Enabled = IsEnabled(MaterialProp.SpeedOfSound)

        ' The W-direction orthotropic fields are considered only when the material is used by at
        ' least one of the listed solid shapes, or by no element at all (Count = 0). Otherwise
        ' they are forced off whatever IsEnabled would return.
        If wShapeTable.ContainsKey(ShapeType.TET4) Or
           wShapeTable.ContainsKey(ShapeType.TET10) Or
           wShapeTable.ContainsKey(ShapeType.PYR5) Or
           wShapeTable.ContainsKey(ShapeType.PYR13) Or
           wShapeTable.ContainsKey(ShapeType.WEDGE6) Or
           wShapeTable.ContainsKey(ShapeType.WEDGE15) Or
           wShapeTable.ContainsKey(ShapeType.HEX8) Or
           wShapeTable.ContainsKey(ShapeType.HEX20) Or
           wShapeTable.Count = 0 Then

            Label47.Enabled = IsEnabled(MaterialProp.YoungsModulusW)
            txtYoungsModulusZOrth3D.Enabled = IsEnabled(MaterialProp.YoungsModulusW)
            Label56.Enabled = IsEnabled(MaterialProp.PoissonRatioVW)
            txtPoissonRatio2Orth3D.Enabled = IsEnabled(MaterialProp.PoissonRatioVW)
            Label55.Enabled = IsEnabled(MaterialProp.PoissonRatioWU)
            txtPoissonRatio3Orth3D.Enabled = IsEnabled(MaterialProp.PoissonRatioWU)

            Label59.Enabled = IsEnabled(MaterialProp.ThermalExpansionCoeffW)
            txtThermalExpZOrth3D.Enabled = IsEnabled(MaterialProp.ThermalExpansionCoeffW)
        Else
            ' Reached when every shape using the material is outside the solid list, for example
            ' only LINE2 elements.
            Label47.Enabled = False
            txtYoungsModulusZOrth3D.Enabled = False
            Label56.Enabled = False
            txtPoissonRatio2Orth3D.Enabled = False
            Label55.Enabled = False
            txtPoissonRatio3Orth3D.Enabled = False

            Label59.Enabled = False
            txtThermalExpZOrth3D.Enabled = False
        End If

        ' Each group caption (Young's moduli, Poisson ratios, shear moduli, expansion
        ' coefficients) is enabled when any of its three direction fields is. It still asks
        ' IsEnabled for W, even if the W boxes were forced off above.
        Label49.Enabled = IsEnabled(MaterialProp.YoungsModulusU) Or IsEnabled(MaterialProp.YoungsModulusV) Or IsEnabled(MaterialProp.YoungsModulusW)
        Label46.Enabled = IsEnabled(MaterialProp.YoungsModulusU)
        txtYoungsModulusXOrth3D.Enabled = IsEnabled(MaterialProp.YoungsModulusU)
        Label48.Enabled = IsEnabled(MaterialProp.YoungsModulusV)
        txtYoungsModulusYOrth3D.Enabled = IsEnabled(MaterialProp.YoungsModulusV)

        Label57.Enabled = IsEnabled(MaterialProp.PoissonRatioUV) Or IsEnabled(MaterialProp.PoissonRatioVW) Or IsEnabled(MaterialProp.PoissonRatioWU)
        Label58.Enabled = IsEnabled(MaterialProp.PoissonRatioUV)
        txtPoissonRatio1Orth3D.Enabled = IsEnabled(MaterialProp.PoissonRatioUV)

        Label53.Enabled = IsEnabled(MaterialProp.ShearModulusUV) Or IsEnabled(MaterialProp.ShearModulusVW) Or IsEnabled(MaterialProp.ShearModulusWU)
        Label50.Enabled = IsEnabled(MaterialProp.ShearModulusUV)
        txtShearModulusXYOrth3D.Enabled = IsEnabled(MaterialProp.ShearModulusUV)
        Label52.Enabled = IsEnabled(MaterialProp.ShearModulusVW)
        txtShearModulusYZOrth3D.Enabled = IsEnabled(MaterialProp.ShearModulusVW)
        Label51.Enabled = IsEnabled(MaterialProp.ShearModulusWU)
        txtShearModulusZXOrth3D.Enabled = IsEnabled(MaterialProp.ShearModulusWU)

        Label61.Enabled = IsEnabled(MaterialProp.ThermalExpansionCoeffU) Or IsEnabled(MaterialProp.ThermalExpansionCoeffV) Or IsEnabled(MaterialProp.ThermalExpansionCoeffW)
        Label54.Enabled = IsEnabled(MaterialProp.ThermalExpansionCoeffU)
        txtThermalExpXOrth3D.Enabled = IsEnabled(MaterialProp.ThermalExpansionCoeffU)
        Label60.Enabled = IsEnabled(MaterialProp.ThermalExpansionCoeffV)
        txtThermalExpYOrth3D.Enabled = IsEnabled(MaterialProp.ThermalExpansionCoeffV)

        Label67.Enabled = IsEnabled(MaterialProp.Density)
        txtDensityOrth3D.Enabled = IsEnabled(MaterialProp.Density)

        ' The 2D anisotropic matrix is entered row by row, with the upper triangle of a 3 by 3
        ' matrix split into rows of 3, 2 and 1 entries. A row box is enabled if any entry in its
        ' row is, and the caption if any entry at all is.
        Label112.Enabled = IsEnabled(MaterialProp.pQ11) Or IsEnabled(MaterialProp.pQ12) Or IsEnabled(MaterialProp.pQ13) Or IsEnabled(MaterialProp.pQ22) Or IsEnabled(MaterialProp.pQ23) Or IsEnabled(MaterialProp.pQ33)
        Label108.Enabled = IsEnabled(MaterialProp.pQ11) Or IsEnabled(MaterialProp.pQ12) Or IsEnabled(MaterialProp.pQ13)
        txtQ1_2D.Enabled = IsEnabled(MaterialProp.pQ11) Or IsEnabled(MaterialProp.pQ12) Or IsEnabled(MaterialProp.pQ13)
        Label81.Enabled = IsEnabled(MaterialProp.pQ22) Or IsEnabled(MaterialProp.pQ23)
        txtQ2_2D.Enabled = IsEnabled(MaterialProp.pQ22) Or IsEnabled(MaterialProp.pQ23)
        Label71.Enabled = IsEnabled(MaterialProp.pQ33)
        txtQ3_2D.Enabled = IsEnabled(MaterialProp.pQ33)

        Label113.Enabled = IsEnabled(MaterialProp.Density)
        txtDensityAniso2D.Enabled = IsEnabled(MaterialProp.Density)

        ' The 3D anisotropic matrix uses the upper triangle of a 6 by 6 matrix: rows of 6, 5, 4,
        ' 3, 2 and 1 entries, 21 keys in all. The caption is enabled if any of the 21 is.
        Label88.Enabled = IsEnabled(MaterialProp.sQ11) Or IsEnabled(MaterialProp.sQ12) Or IsEnabled(MaterialProp.sQ13) Or IsEnabled(MaterialProp.sQ14) Or IsEnabled(MaterialProp.sQ15) Or IsEnabled(MaterialProp.sQ16) _
                       Or IsEnabled(MaterialProp.sQ22) Or IsEnabled(MaterialProp.sQ23) Or IsEnabled(MaterialProp.sQ24) Or IsEnabled(MaterialProp.sQ25) Or IsEnabled(MaterialProp.sQ26) _
                       Or IsEnabled(MaterialProp.sQ33) Or IsEnabled(MaterialProp.sQ34) Or IsEnabled(MaterialProp.sQ35) Or IsEnabled(MaterialProp.sQ36) _
                       Or IsEnabled(MaterialProp.sQ44) Or IsEnabled(MaterialProp.sQ45) Or IsEnabled(MaterialProp.sQ46) _
                       Or IsEnabled(MaterialProp.sQ55) Or IsEnabled(MaterialProp.sQ56) _
                       Or IsEnabled(MaterialProp.sQ66)

        Label87.Enabled = IsEnabled(MaterialProp.sQ11) Or IsEnabled(MaterialProp.sQ12) Or IsEnabled(MaterialProp.sQ13) Or IsEnabled(MaterialProp.sQ14) Or IsEnabled(MaterialProp.sQ15) Or IsEnabled(MaterialProp.sQ16)
        txtQ1_3D.Enabled = IsEnabled(MaterialProp.sQ11) Or IsEnabled(MaterialProp.sQ12) Or IsEnabled(MaterialProp.sQ13) Or IsEnabled(MaterialProp.sQ14) Or IsEnabled(MaterialProp.sQ15) Or IsEnabled(MaterialProp.sQ16)
        Label86.Enabled = IsEnabled(MaterialProp.sQ22) Or IsEnabled(MaterialProp.sQ23) Or IsEnabled(MaterialProp.sQ24) Or IsEnabled(MaterialProp.sQ25) Or IsEnabled(MaterialProp.sQ26)
        txtQ2_3D.Enabled = IsEnabled(MaterialProp.sQ22) Or IsEnabled(MaterialProp.sQ23) Or IsEnabled(MaterialProp.sQ24) Or IsEnabled(MaterialProp.sQ25) Or IsEnabled(MaterialProp.sQ26)
        Label85.Enabled = IsEnabled(MaterialProp.sQ33) Or IsEnabled(MaterialProp.sQ34) Or IsEnabled(MaterialProp.sQ35) Or IsEnabled(MaterialProp.sQ36)
        txtQ3_3D.Enabled = IsEnabled(MaterialProp.sQ33) Or IsEnabled(MaterialProp.sQ34) Or IsEnabled(MaterialProp.sQ35) Or IsEnabled(MaterialProp.sQ36)
        Label84.Enabled = IsEnabled(MaterialProp.sQ44) Or IsEnabled(MaterialProp.sQ45) Or IsEnabled(MaterialProp.sQ46)
        txtQ4_3D.Enabled = IsEnabled(MaterialProp.sQ44) Or IsEnabled(MaterialProp.sQ45) Or IsEnabled(MaterialProp.sQ46)
        Label83.Enabled = IsEnabled(MaterialProp.sQ55) Or IsEnabled(MaterialProp.sQ56)
        txtQ5_3D.Enabled = IsEnabled(MaterialProp.sQ55) Or IsEnabled(MaterialProp.sQ56)
        Label82.Enabled = IsEnabled(MaterialProp.sQ66)
        txtQ6_3D.Enabled = IsEnabled(MaterialProp.sQ66)
        Label89.Enabled = IsEnabled(MaterialProp.Density)
        txtDensityAniso3D.Enabled = IsEnabled(MaterialProp.Density)

        ' The spring fields use SpringConstant and the last mechanical key, which feeds the free
        ' length box.
        Label166.Enabled = IsEnabled(MaterialProp.SpringConstant)
        txtSpringConstant.Enabled = IsEnabled(MaterialProp.SpringConstant)
        Label168.Enabled = IsEnabled(MaterialProp.LastMechanical)
        txtFreeLength.Enabled = IsEnabled(MaterialProp.LastMechanical)

        ' The first thermal key feeds the isotropic conductivity box and the last thermal key
        ' feeds the W conductivity box. Specific heat drives both the isotropic and the
        ' local-orthotropic specific heat fields.
        Label109.Enabled = IsEnabledTh(MaterialProp.FirstThermal)
        txtThermalCond.Enabled = IsEnabledTh(MaterialProp.FirstThermal)
        Label110.Enabled = IsEnabledTh(MaterialProp.SpecificHeat)
        txtSpecificHeatIso.Enabled = IsEnabledTh(MaterialProp.SpecificHeat)

        lblThermalCondU.Enabled = IsEnabledTh(MaterialProp.ThermalConductivityU)
        txtThermalCondU.Enabled = IsEnabledTh(MaterialProp.ThermalConductivityU)
        lblThermalCondV.Enabled = IsEnabledTh(MaterialProp.ThermalConductivityV)
        txtThermalCondV.Enabled = IsEnabledTh(MaterialProp.ThermalConductivityV)
        lblThermalCondW.Enabled = IsEnabledTh(MaterialProp.LastThermal)
        txtThermalCondW.Enabled = IsEnabledTh(MaterialProp.LastThermal)

        lblSpecificHeatLocal.Enabled = IsEnabledTh(MaterialProp.SpecificHeat)
        txtSpecificHeatLocal.Enabled = IsEnabledTh(MaterialProp.SpecificHeat)

        ' The temperature-dependent specific heat table is enabled only for ThermalTransient3D
        ' analyses. Unlike the other fields, it does not go through a helper.
        If Project.MDLmodel.AnalysisType = ModelDataBase.AnalysisTypeType.ThermalTransient3D Then
            Label154.Enabled = True
            txtTempDepCp.Enabled = True
        Else
            Label154.Enabled = False
            txtTempDepCp.Enabled = False
        End If


        ' The first EM key feeds the scalar permittivity box and the last EM key feeds the W
        ' permeability box. The U, V and W boxes take the directional conductivity, permittivity
        ' and permeability keys.
        Label36.Enabled = IsEnabledEM(MaterialProp.Conductivity)
        txtConductivity.Enabled = IsEnabledEM(MaterialProp.Conductivity)
        Label134.Enabled = IsEnabledEM(MaterialProp.FirstEM)
        txtPermittivity.Enabled = IsEnabledEM(MaterialProp.FirstEM)
        Label174.Enabled = IsEnabledEM(MaterialProp.Permeability)
        txtPermeability.Enabled = IsEnabledEM(MaterialProp.Permeability)

        Label175.Enabled = IsEnabledEM(MaterialProp.ConductivityU)
        txtConductivityX.Enabled = IsEnabledEM(MaterialProp.ConductivityU)
        Label176.Enabled = IsEnabledEM(MaterialProp.ConductivityV)
        txtConductivityY.Enabled = IsEnabledEM(MaterialProp.ConductivityV)
        Label177.Enabled = IsEnabledEM(MaterialProp.ConductivityW)
        txtConductivityZ.Enabled = IsEnabledEM(MaterialProp.ConductivityW)

        Label132.Enabled = IsEnabledEM(MaterialProp.PermittivityU)
        txtPermittivityX.Enabled = IsEnabledEM(MaterialProp.PermittivityU)
        Label131.Enabled = IsEnabledEM(MaterialProp.PermittivityV)
        txtPermittivityY.Enabled = IsEnabledEM(MaterialProp.PermittivityV)
        Label130.Enabled = IsEnabledEM(MaterialProp.PermittivityW)
        txtPermittivityZ.Enabled = IsEnabledEM(MaterialProp.PermittivityW)


        Label178.Enabled = IsEnabledEM(MaterialProp.PermeabilityU)
        txtPermeabilityX.Enabled = IsEnabledEM(MaterialProp.PermeabilityU)
        Label179.Enabled = IsEnabledEM(MaterialProp.PermeabilityV)
        txtPermeabilityY.Enabled = IsEnabledEM(MaterialProp.PermeabilityV)
        Label180.Enabled = IsEnabledEM(MaterialProp.LastEM)
        txtPermeabilityZ.Enabled = IsEnabledEM(MaterialProp.LastEM)

        Label164.Enabled = IsEnabledEM(MaterialProp.Resistance)
        txtResistance.Enabled = IsEnabledEM(MaterialProp.Resistance)


        ' Clears only TextBoxes that sit directly in a GroupBox that sits directly on a page of
        ' Tab1. Boxes nested deeper, or placed straight on a page, are not touched here. The
        ' clearing stops values from a previous material from lingering where this material lacks
        ' a key.
        For Each wCtrl1 As Control In Me.Tab1.Controls
            If TypeOf wCtrl1 Is TabPage Then
                For Each wCtrl2 As Control In wCtrl1.Controls
                    If TypeOf wCtrl2 Is GroupBox Then
                        For Each wCtrl3 As Control In wCtrl2.Controls
                            If TypeOf wCtrl3 Is TextBox Then
                                wCtrl3.Text = ""
                            End If
                        Next
                    End If
                Next
            End If
        Next

        ' Each box is written only when HasProp is true; otherwise it keeps the empty text left by
        ' the clearing loop. Values are assigned to Text through implicit conversion to string.
        If wProp.HasProp(MaterialProp.FirstGeometric) Then
            txtThickness.Text = wProp(MaterialProp.FirstGeometric)
        End If
        If wProp.HasProp(MaterialProp.Ca) Then
            txtCa.Text = wProp(MaterialProp.Ca)
        End If
        If wProp.HasProp(MaterialProp.Cb) Then
            txtCb.Text = wProp(MaterialProp.Cb)
        End If
        If wProp.HasProp(MaterialProp.Cc) Then
            txtCc.Text = wProp(MaterialProp.Cc)
        End If
        If wProp.HasProp(MaterialProp.Cd) Then
            txtCd.Text = wProp(MaterialProp.Cd)
        End If
        If wProp.HasProp(MaterialProp.Ta) Then
            txtTa.Text = wProp(MaterialProp.Ta)
        End If
        If wProp.HasProp(MaterialProp.Tb) Then
            txtTb.Text = wProp(MaterialProp.Tb)
        End If
        If wProp.HasProp(MaterialProp.Tc) Then
            txtTc.Text = wProp(MaterialProp.Tc)
        End If
        If wProp.HasProp(MaterialProp.Td) Then
            txtTd.Text = wProp(MaterialProp.Td)
        End If
        If wProp.HasProp(MaterialProp.La) Then
            txtLa.Text = wProp(MaterialProp.La)
        End If
        If wProp.HasProp(MaterialProp.Lb) Then
            txtLb.Text = wProp(MaterialProp.Lb)
        End If
        If wProp.HasProp(MaterialProp.Lc) Then
            txtLc.Text = wProp(MaterialProp.Lc)
        End If
        If wProp.HasProp(MaterialProp.Ia) Then
            txtIa.Text = wProp(MaterialProp.Ia)
        End If
        If wProp.HasProp(MaterialProp.Ib) Then
            txtIb.Text = wProp(MaterialProp.Ib)
        End If
        If wProp.HasProp(MaterialProp.Ic) Then
            txtIc.Text = wProp(MaterialProp.Ic)
        End If
        If wProp.HasProp(MaterialProp.Id) Then
            txtId.Text = wProp(MaterialProp.Id)
        End If
        ' A shared key fills every box that represents it, so the bar and tube tabs show the same
        ' width and height. RoundOD and Density below follow the same pattern.
        If wProp.HasProp(MaterialProp.Recta) Then
            txtRectBara.Text = wProp(MaterialProp.Recta)
            txtRectTubea.Text = wProp(MaterialProp.Recta)
        End If
        If wProp.HasProp(MaterialProp.Rectb) Then
            txtRectBarb.Text = wProp(MaterialProp.Rectb)
            txtRectTubeb.Text = wProp(MaterialProp.Rectb)
        End If
        If wProp.HasProp(MaterialProp.RectThickness) Then
            txtRectThickness.Text = wProp(MaterialProp.RectThickness)
        End If
        If wProp.HasProp(MaterialProp.RoundOD) Then
            txtCircularBara.Text = wProp(MaterialProp.RoundOD)
            txtCircularTubeRo.Text = wProp(MaterialProp.RoundOD)
        End If
        If wProp.HasProp(MaterialProp.RoundID) Then
            txtCircularTubeRi.Text = wProp(MaterialProp.RoundID)
        End If
        If wProp.HasProp(MaterialProp.Iyy) Then
            txtIyy.Text = wProp(MaterialProp.Iyy)
        End If
        If wProp.HasProp(MaterialProp.Izz) Then
            txtIzz.Text = wProp(MaterialProp.Izz)
        End If
        If wProp.HasProp(MaterialProp.TorsionConstant) Then
            txtTorsionConstant.Text = wProp(MaterialProp.TorsionConstant)
        End If
        If wProp.HasProp(MaterialProp.Area) Then
            txtArea.Text = wProp(MaterialProp.Area)
        End If
        If wProp.HasProp(MaterialProp.Perimeter) Then
            txtPerimeter.Text = wProp(MaterialProp.Perimeter)
        End If
        If wProp.HasProp(MaterialProp.Area1) Then
            txtArea1.Text = wProp(MaterialProp.Area1)
        End If
        If wProp.HasProp(MaterialProp.Area2) Then
            txtArea2.Text = wProp(MaterialProp.Area2)
        End If
        If wProp.HasProp(MaterialProp.Perimeter1) Then
            txtPerimeter1.Text = wProp(MaterialProp.Perimeter1)
        End If
        If wProp.HasProp(MaterialProp.Perimeter2) Then
            txtPerimeter2.Text = wProp(MaterialProp.Perimeter2)
        End If

        ' Zero means unchecked and any other value means checked, for example 1.0 checks the box.
        ' Without the key, the check box keeps its previous state, because the clearing loop only
        ' touches TextBoxes.
        If wProp.HasProp(MaterialProp.LastGeometric) Then
            If wProp(MaterialProp.LastGeometric) = 0.0 Then
                chkPlainStrain.Checked = False
            Else
                chkPlainStrain.Checked = True
            End If
        End If
        If wProp.HasProp(MaterialProp.StressRecoveryY) Then
            txty.Text = wProp(MaterialProp.StressRecoveryY)
        End If
        If wProp.HasProp(MaterialProp.StressRecoveryZ) Then
            txtz.Text = wProp(MaterialProp.StressRecoveryZ)
        End If
        If wProp.HasProp(MaterialProp.FirstMechanical) Then
            txtYoungsModulus.Text = wProp(MaterialProp.FirstMechanical)
        End If
        If wProp.HasProp(MaterialProp.PoissonRatio) Then
            txtPoissonRatio.Text = wProp(MaterialProp.PoissonRatio)
        End If
        ' Density is shown on four panels (isotropic, 3D orthotropic, 3D anisotropic, 2D
        ' anisotropic), so it reads the same whichever mechanical type is active.
        If wProp.HasProp(MaterialProp.Density) Then
            txtDensity.Text = wProp(MaterialProp.Density)
            txtDensityOrth3D.Text = wProp(MaterialProp.Density)
            txtDensityAniso3D.Text = wProp(MaterialProp.Density)
            txtDensityAniso2D.Text = wProp(MaterialProp.Density)
        End If
        If wProp.HasProp(MaterialProp.ThermalExpansionCoeff) Then
            TxtThermalExpansion.Text = wProp(MaterialProp.ThermalExpansionCoeff)
        End If
        If wProp.HasProp(MaterialProp.SpeedOfSound) Then
            txtSpeedOfSound.Text = wProp(MaterialProp.SpeedOfSound)
        End If
        If wProp.HasProp(MaterialProp.YoungsModulusU) Then
            txtYoungsModulusXOrth3D.Text = wProp(MaterialProp.YoungsModulusU)
        End If
        If wProp.HasProp(MaterialProp.YoungsModulusV) Then
            txtYoungsModulusYOrth3D.Text = wProp(MaterialProp.YoungsModulusV)
        End If
        If wProp.HasProp(MaterialProp.YoungsModulusW) Then
            txtYoungsModulusZOrth3D.Text = wProp(MaterialProp.YoungsModulusW)
        End If
        If wProp.HasProp(MaterialProp.PoissonRatioUV) Then
            txtPoissonRatio1Orth3D.Text = wProp(MaterialProp.PoissonRatioUV)
        End If
        If wProp.HasProp(MaterialProp.PoissonRatioVW) Then
            txtPoissonRatio2Orth3D.Text = wProp(MaterialProp.PoissonRatioVW)
        End If
        If wProp.HasProp(MaterialProp.PoissonRatioWU) Then
            txtPoissonRatio3Orth3D.Text = wProp(MaterialProp.PoissonRatioWU)
        End If
        If wProp.HasProp(MaterialProp.ShearModulusUV) Then
            txtShearModulusXYOrth3D.Text = wProp(MaterialProp.ShearModulusUV)
        End If
        If wProp.HasProp(MaterialProp.ShearModulusVW) Then
            txtShearModulusYZOrth3D.Text = wProp(MaterialProp.ShearModulusVW)
        End If
        If wProp.HasProp(MaterialProp.ShearModulusWU) Then
            txtShearModulusZXOrth3D.Text = wProp(MaterialProp.ShearModulusWU)
        End If
        If wProp.HasProp(MaterialProp.ThermalExpansionCoeffU) Then
            txtThermalExpXOrth3D.Text = wProp(MaterialProp.ThermalExpansionCoeffU)
        End If
        If wProp.HasProp(MaterialProp.ThermalExpansionCoeffV) Then
            txtThermalExpYOrth3D.Text = wProp(MaterialProp.ThermalExpansionCoeffV)
        End If
        If wProp.HasProp(MaterialProp.ThermalExpansionCoeffW) Then
            txtThermalExpZOrth3D.Text = wProp(MaterialProp.ThermalExpansionCoeffW)
        End If

        ' Matrix rows are read without HasProp checks and joined with commas. For example, pQ22 =
        ' 5 and pQ23 = 0 give "5,0" in the second row box. The row lengths must match the 3, 2, 1
        ' layout that the enabling above assumes.
        txtQ1_2D.Text = wProp(MaterialProp.pQ11) & "," & wProp(MaterialProp.pQ12) & "," & wProp(MaterialProp.pQ13)
        txtQ2_2D.Text = wProp(MaterialProp.pQ22) & "," & wProp(MaterialProp.pQ23)
        txtQ3_2D.Text = wProp(MaterialProp.pQ33)

        ' The six 3D rows hold 6, 5, 4, 3, 2 and 1 values, matching the upper triangle used by the
        ' enabling logic.
        txtQ1_3D.Text = wProp(MaterialProp.sQ11) & "," & wProp(MaterialProp.sQ12) & "," & wProp(MaterialProp.sQ13) & "," & wProp(MaterialProp.sQ14) & "," & wProp(MaterialProp.sQ15) & "," & wProp(MaterialProp.sQ16)
        txtQ2_3D.Text = wProp(MaterialProp.sQ22) & "," & wProp(MaterialProp.sQ23) & "," & wProp(MaterialProp.sQ24) & "," & wProp(MaterialProp.sQ25) & "," & wProp(MaterialProp.sQ26)
        txtQ3_3D.Text = wProp(MaterialProp.sQ33) & "," & wProp(MaterialProp.sQ34) & "," & wProp(MaterialProp.sQ35) & "," & wProp(MaterialProp.sQ36)
        txtQ4_3D.Text = wProp(MaterialProp.sQ44) & "," & wProp(MaterialProp.sQ45) & "," & wProp(MaterialProp.sQ46)
        txtQ5_3D.Text = wProp(MaterialProp.sQ55) & "," & wProp(MaterialProp.sQ56)
        txtQ6_3D.Text = wProp(MaterialProp.sQ66)

        ' The laminate box is cleared first, because the loop appends to its existing text.
        txtLaminateLayers.Clear()
        ' Each layer becomes one line: thickness, fibre angle, E1, E2, nu12, G12, G23 and G31,
        ' separated by comma and space and ended with a newline. With NumberOfLayers = 0 the box
        ' stays empty. Layer indexes start at 1.
        For I = 1 To wProp.NumberOfLayers
            txtLaminateLayers.Text = txtLaminateLayers.Text & wProp.Thickness(I) & ", " & wProp.FibreAngle(I) & ", " & wProp.LayerE1(I) & ", " & wProp.LayerE2(I) & ", " & wProp.LayerNu12(I) & ", " & wProp.LayerG12(I) & ", " & wProp.LayerG23(I) & ", " & wProp.LayerG31(I) & vbNewLine
        Next

        If wProp.HasProp(MaterialProp.SpringConstant) Then
            txtSpringConstant.Text = wProp(MaterialProp.SpringConstant)
        End If
        If wProp.HasProp(MaterialProp.LastMechanical) Then
            txtFreeLength.Text = wProp(MaterialProp.LastMechanical)
        End If

        ' The last fluid key feeds txtViscosity2. The critical stress, consistence factor and
        ' exponent n keys feed the other *2 fluid boxes.
        If wProp.HasProp(MaterialProp.LastFluid) Then
            txtViscosity2.Text = wProp(MaterialProp.LastFluid)
        End If
        If wProp.HasProp(MaterialProp.CriticalStress) Then
            txtCriticalStress2.Text = wProp(MaterialProp.CriticalStress)
        End If
        If wProp.HasProp(MaterialProp.ConsistenceFactor) Then
            txtConsistence2.Text = wProp(MaterialProp.ConsistenceFactor)
        End If
        If wProp.HasProp(MaterialProp.Exponentn) Then
            txtExponentn2.Text = wProp(MaterialProp.Exponentn)
        End If

        ' Specific heat fills both the isotropic and the local-orthotropic box, matching the
        ' shared enabling above.
        If wProp.HasProp(MaterialProp.SpecificHeat) Then
            txtSpecificHeatIso.Text = wProp(MaterialProp.SpecificHeat)
            txtSpecificHeatLocal.Text = wProp(MaterialProp.SpecificHeat)
        End If
        If wProp.HasProp(MaterialProp.FirstThermal) Then
            txtThermalCond.Text = wProp(MaterialProp.FirstThermal)
        End If
        If wProp.HasProp(MaterialProp.ThermalConductivityU) Then
            txtThermalCondU.Text = wProp(MaterialProp.ThermalConductivityU)
        End If
        If wProp.HasProp(MaterialProp.ThermalConductivityV) Then
            txtThermalCondV.Text = wProp(MaterialProp.ThermalConductivityV)
        End If
        If wProp.HasProp(MaterialProp.LastThermal) Then
            txtThermalCondW.Text = wProp(MaterialProp.LastThermal)
        End If


        ' The electromagnetic values are filled key by key; any key the material lacks leaves its
        ' box blank.
        If wProp.HasProp(MaterialProp.Resistance) Then
            txtResistance.Text = wProp(MaterialProp.Resistance)
        End If

        If wProp.HasProp(MaterialProp.FirstEM) Then
            txtPermittivity.Text = wProp(MaterialProp.FirstEM)
        End If
        If wProp.HasProp(MaterialProp.PermittivityU) Then
            txtPermittivityX.Text = wProp(MaterialProp.PermittivityU)
        End If
        If wProp.HasProp(MaterialProp.PermittivityV) Then
            txtPermittivityY.Text = wProp(MaterialProp.PermittivityV)
        End If
        If wProp.HasProp(MaterialProp.PermittivityW) Then
            txtPermittivityZ.Text = wProp(MaterialProp.PermittivityW)
        End If
        If wProp.HasProp(MaterialProp.Conductivity) Then
            txtConductivity.Text = wProp(MaterialProp.Conductivity)
        End If
        If wProp.HasProp(MaterialProp.Permeability) Then
            txtPermeability.Text = wProp(MaterialProp.Permeability)
        End If

        If wProp.HasProp(MaterialProp.ConductivityU) Then
            txtConductivityX.Text = wProp(MaterialProp.ConductivityU)
        End If
        If wProp.HasProp(MaterialProp.ConductivityV) Then
            txtConductivityY.Text = wProp(MaterialProp.ConductivityV)
        End If
        If wProp.HasProp(MaterialProp.ConductivityW) Then
            txtConductivityZ.Text = wProp(MaterialProp.ConductivityW)
        End If

        If wProp.HasProp(MaterialProp.PermeabilityU) Then
            txtPermeabilityX.Text = wProp(MaterialProp.PermeabilityU)
        End If
        If wProp.HasProp(MaterialProp.PermeabilityV) Then
            txtPermeabilityY.Text = wProp(MaterialProp.PermeabilityV)
        End If
        If wProp.HasProp(MaterialProp.LastEM) Then
            txtPermeabilityZ.Text = wProp(MaterialProp.LastEM)
        End If


        ' Each temperature-dependent table is rebuilt as one "temperature, value" line per entry,
        ' using 1-based indexes. A zero count leaves the box empty.
        txtTepDepThCond.Clear()
        For I = 1 To wProp.NumberOfTempDepTCs
            txtTepDepThCond.Text = txtTepDepThCond.Text & wProp.TempDepTCTemp(I) & ", " & wProp.TempDepTCValue(I) & vbNewLine
        Next
        txtTempDepCp.Clear()
        For I = 1 To wProp.NumberOfTempDepCps
            txtTempDepCp.Text = txtTempDepCp.Text & wProp.TempDepCpTemp(I) & ", " & wProp.TempDepCpValue(I) & vbNewLine
        Next

        ' wParent is reused as a flag in each stage. It turns True when at least one shape in use
        ' has no USEFUL option other than NoType in the family being tested.
        Dim wParent As Boolean = False

        ' NoType is left out on purpose. The test asks whether a shape can take any real geometric
        ' definition; if one shape cannot, the geometry tab is skipped.
        For Each wShape As ShapeType In wShapeTable.Keys
            If MaterialCollection.ValidityGeometricType(Project.MDLmodel.AnalysisType, wShape, GeometricPropertiesType.Plate) <> VALID.USEFUL And
                MaterialCollection.ValidityGeometricType(Project.MDLmodel.AnalysisType, wShape, GeometricPropertiesType.CSection) <> VALID.USEFUL And
                MaterialCollection.ValidityGeometricType(Project.MDLmodel.AnalysisType, wShape, GeometricPropertiesType.TSection) <> VALID.USEFUL And
                MaterialCollection.ValidityGeometricType(Project.MDLmodel.AnalysisType, wShape, GeometricPropertiesType.LSection) <> VALID.USEFUL And
                MaterialCollection.ValidityGeometricType(Project.MDLmodel.AnalysisType, wShape, GeometricPropertiesType.ISection) <> VALID.USEFUL And
                MaterialCollection.ValidityGeometricType(Project.MDLmodel.AnalysisType, wShape, GeometricPropertiesType.RectangularBar) <> VALID.USEFUL And
                MaterialCollection.ValidityGeometricType(Project.MDLmodel.AnalysisType, wShape, GeometricPropertiesType.RectangularTube) <> VALID.USEFUL And
                MaterialCollection.ValidityGeometricType(Project.MDLmodel.AnalysisType, wShape, GeometricPropertiesType.CircularBar) <> VALID.USEFUL And
                MaterialCollection.ValidityGeometricType(Project.MDLmodel.AnalysisType, wShape, GeometricPropertiesType.UniformCircularTube) <> VALID.USEFUL And
                MaterialCollection.ValidityGeometricType(Project.MDLmodel.AnalysisType, wShape, GeometricPropertiesType.UniformGeneralSection) <> VALID.USEFUL And
                MaterialCollection.ValidityGeometricType(Project.MDLmodel.AnalysisType, wShape, GeometricPropertiesType.TaperedGeneralSection) <> VALID.USEFUL Then
                wParent = True
            End If
        Next

        ' The selected tab is the first family, in the order geometry, mechanical, thermal, fluid,
        ' electromagnetic, for which every shape has a real option. With no shapes, no loop body
        ' runs, the flag stays False and tab 0 is chosen. For example, one shape with no USEFUL
        ' geometric option but a USEFUL Isotropic mechanical option gives tab 1.
        If Not wParent Then
            Tab1.SelectedIndex = 0
        Else
            wParent = False
            ' The flag is reset before each later family, so only shapes failing that family
            ' count.
            For Each wShape As ShapeType In wShapeTable.Keys
                If MaterialCollection.ValidityMechType(Project.MDLmodel.AnalysisType, wShape, MechanicalPropertiesType.Isotropic) <> VALID.USEFUL And
                    MaterialCollection.ValidityMechType(Project.MDLmodel.AnalysisType, wShape, MechanicalPropertiesType.Orthotropic) <> VALID.USEFUL And
                    MaterialCollection.ValidityMechType(Project.MDLmodel.AnalysisType, wShape, MechanicalPropertiesType.AnisotropicPlate) <> VALID.USEFUL And
                    MaterialCollection.ValidityMechType(Project.MDLmodel.AnalysisType, wShape, MechanicalPropertiesType.AnisotropicSolid) <> VALID.USEFUL And
                    MaterialCollection.ValidityMechType(Project.MDLmodel.AnalysisType, wShape, MechanicalPropertiesType.Laminate) <> VALID.USEFUL And
                    MaterialCollection.ValidityMechType(Project.MDLmodel.AnalysisType, wShape, MechanicalPropertiesType.Spring) <> VALID.USEFUL Then
                    wParent = True
                End If
            Next
            ' Only mechanical types other than NoType are tested, in the same way as the geometric
            ' stage.
            If Not wParent Then
                Tab1.SelectedIndex = 1
            Else
                wParent = False
                For Each wShape As ShapeType In wShapeTable.Keys
                    If MaterialCollection.ValidityThermalType(Project.MDLmodel.AnalysisType, wShape, ThermalPropertiesType.Isotropic) <> VALID.USEFUL And
                        MaterialCollection.ValidityThermalType(Project.MDLmodel.AnalysisType, wShape, ThermalPropertiesType.TempDependent) <> VALID.USEFUL And
                        MaterialCollection.ValidityThermalType(Project.MDLmodel.AnalysisType, wShape, ThermalPropertiesType.OrthotropicLocal) <> VALID.USEFUL Then
                        wParent = True
                    End If
                Next
                If Not wParent Then
                    Tab1.SelectedIndex = 2
                Else
                    wParent = False
                    ' The fluid stage tests Newtonian and Herschel-Bulkley; if any shape rates
                    ' neither USEFUL, the choice moves on to electromagnetic.
                    For Each wShape As ShapeType In wShapeTable.Keys
                        If MaterialCollection.ValidityFluidType(Project.MDLmodel.AnalysisType, wShape, FluidPropertiesType.Newtonian) <> VALID.USEFUL And
                                  MaterialCollection.ValidityFluidType(Project.MDLmodel.AnalysisType, wShape, FluidPropertiesType.HerschelBulkley) <> VALID.USEFUL Then
                            wParent = True
                        End If
                    Next
                    If Not wParent Then
                        Tab1.SelectedIndex = 3
                    Else
                        wParent = False
                        ' The electromagnetic stage tests Isotropic, Orthotropic and Extensive.
                        For Each wShape As ShapeType In wShapeTable.Keys
                            If MaterialCollection.ValidityEMType(Project.MDLmodel.AnalysisType, wShape, ElectromagneticPropertiesType.Isotropic) <> VALID.USEFUL And
                                MaterialCollection.ValidityEMType(Project.MDLmodel.AnalysisType, wShape, ElectromagneticPropertiesType.Orthotropic) <> VALID.USEFUL And
                                MaterialCollection.ValidityEMType(Project.MDLmodel.AnalysisType, wShape, ElectromagneticPropertiesType.Extensive) <> VALID.USEFUL Then
                                wParent = True
                            End If
                        Next
                        If Not wParent Then
                            Tab1.SelectedIndex = 4
                        Else
                            ' When some shape fails every family, the dialog falls back to the
                            ' first tab.
                            Tab1.SelectedIndex = 0
                        End If
                    End If
                End If
            End If
        End If

    End Sub
#End Region

End Class
