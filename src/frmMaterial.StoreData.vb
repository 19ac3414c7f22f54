' Keeps a material-editing form's visible input groups in step with its radio buttons and, on
' close, copies the entered values into Material. For each property category (geometric,
' mechanical, thermal, fluid, electromagnetic), a CheckedChanged handler hides every group in that
' category and then shows the one for the checked button. cmdClose_Click calls StoreData, which
' clears Material and then writes the checked type and its fields, mostly through StoreProp so
' that blank boxes are skipped. Editing the L-section legs recomputes the angle shown in txtTheta.
' The IsEnabled* helpers ask Project.MDLmodel whether a property is ignored for a category.
Partial Class frmMaterial
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' True unless the model reports the property as VALID.IGNORED for the geometric category; the
    ''' type argument is the constant -100 cast to GeometricPropertiesType, not the type currently
    ''' selected on the form.
    ''' </summary>
    Private Function IsEnabledGeo(ByVal Prop As MaterialProp) As Boolean
        Return Project.MDLmodel.ValidityMatPropGeometric(Prop, CType(-100, GeometricPropertiesType)) <> VALID.IGNORED
    End Function
    ''' <summary>
    ''' Same test as IsEnabledGeo for mechanical properties; the Th, Fl and EM variants below repeat
    ''' it for their own validity call and enum, each with the same -100 cast.
    ''' </summary>
    Private Function IsEnabled(ByVal Prop As MaterialProp) As Boolean
        Return Project.MDLmodel.ValidityMatPropMechanical(Prop, CType(-100, MechanicalPropertiesType)) <> VALID.IGNORED
    End Function
    Private Function IsEnabledTh(ByVal Prop As MaterialProp) As Boolean
        Return Project.MDLmodel.ValidityMatPropThermal(Prop, CType(-100, ThermalPropertiesType)) <> VALID.IGNORED
    End Function
    Private Function IsEnabledFl(ByVal Prop As MaterialProp) As Boolean
        Return Project.MDLmodel.ValidityMatPropFluid(Prop, CType(-100, FluidPropertiesType)) <> VALID.IGNORED
    End Function
    Private Function IsEnabledEM(ByVal Prop As MaterialProp) As Boolean
        Return Project.MDLmodel.ValidityMatPropEM(Prop, CType(-100, ElectromagneticPropertiesType)) <> VALID.IGNORED
    End Function

    ''' <summary>
    ''' Stricter than the IsEnabled* helpers: only VALID.USEFUL gives True, and every other VALID
    ''' value, IGNORED included, gives False.
    ''' </summary>
    Private Function ValidToBool(ByVal Validity As VALID) As Boolean

        If Validity = VALID.USEFUL Then
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' WinForms raises CheckedChanged both on the button that becomes unchecked and on the one that
    ''' becomes checked, so a switch runs this twice. Hiding everything first and then showing by
    ''' Checked state makes the final layout the same either way.
    ''' </summary>
    Private Sub rdoGeometric_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdoPlate.CheckedChanged, _
     rdoTaperedGeneralSection.CheckedChanged, rdoUniformGeneralSection.CheckedChanged, _
     rdoUniformCircularTube.CheckedChanged, rdoCircularBar.CheckedChanged, rdoRectTube.CheckedChanged, _
     rdoRectBar.CheckedChanged, rdoI.CheckedChanged, rdoL.CheckedChanged, rdoT.CheckedChanged, _
     rdoC.CheckedChanged, rdoGeoNone.CheckedChanged

        '   hide all
        grpPlate.Visible = False
        grpC.Visible = False
        grpT.Visible = False
        grpL.Visible = False
        grpI.Visible = False

        grpRectBar.Visible = False
        grpRectTube.Visible = False
        grpCircularBar.Visible = False
        grpUniformCircularTube.Visible = False
        grpUniformGeneralSection.Visible = False
        grpTaperedGeneralSection.Visible = False
        ' The stress-recovery frame starts hidden and is reshown by every section below except
        ' plate and tapered general section; rdoGeoNone leaves all groups and the frame hidden.
        fraSR.Visible = False

        If rdoPlate.Checked Then grpPlate.Visible = True
        ' In a single-line VB If, every statement after Then joined by a colon is conditional, so
        ' fraSR is made visible only when this button is checked.
        If rdoC.Checked Then grpC.Visible = True : fraSR.Visible = True
        If rdoT.Checked Then grpT.Visible = True : fraSR.Visible = True
        If rdoL.Checked Then grpL.Visible = True : fraSR.Visible = True
        If rdoI.Checked Then grpI.Visible = True : fraSR.Visible = True


        If rdoRectBar.Checked Then grpRectBar.Visible = True : fraSR.Visible = True
        If rdoRectTube.Checked Then grpRectTube.Visible = True : fraSR.Visible = True
        If rdoCircularBar.Checked Then grpCircularBar.Visible = True : fraSR.Visible = True
        If rdoUniformCircularTube.Checked Then grpUniformCircularTube.Visible = True : fraSR.Visible = True


        If rdoUniformGeneralSection.Checked Then grpUniformGeneralSection.Visible = True : fraSR.Visible = True
        ' Tapered general section does not show fraSR, which matches StoreData storing no
        ' stress-recovery values for it.
        If rdoTaperedGeneralSection.Checked Then grpTaperedGeneralSection.Visible = True

    End Sub

    ''' <summary>
    ''' Same hide-all-then-show pattern for the mechanical types. With rdoMechNone checked, no
    ''' mechanical group is visible.
    ''' </summary>
    Private Sub rdoMechanical_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdoAnisotropicSolid.CheckedChanged, _
        rdoAnisotropicPlate.CheckedChanged, rdoOrthotropicSolid.CheckedChanged, rdoIsotropic.CheckedChanged, _
        rdoMechNone.CheckedChanged, rdoSpring.CheckedChanged, rdoLaminate.CheckedChanged

        '   hide all
        grpMeIsotropic.Visible = False
        grpOrthotropicSolid.Visible = False
        grpAnisotropicPlate.Visible = False
        grpAnisotropicSolid.Visible = False
        grpLaminate.Visible = False
        grpSpring.Visible = False


        If rdoIsotropic.Checked = True Then grpMeIsotropic.Visible = True
        If rdoOrthotropicSolid.Checked = True Then grpOrthotropicSolid.Visible = True
        If rdoAnisotropicPlate.Checked = True Then grpAnisotropicPlate.Visible = True

        If rdoAnisotropicSolid.Checked = True Then grpAnisotropicSolid.Visible = True
        If rdoLaminate.Checked = True Then grpLaminate.Visible = True
        If rdoSpring.Checked = True Then grpSpring.Visible = True
    End Sub

    ''' <summary>
    ''' Thermal groups follow the same pattern. Visibility is decided from the Checked state of each
    ''' thermal button, not from sender.
    ''' </summary>
    Private Sub rdoThermal_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdoThIsotropic.CheckedChanged, _
      rdoThermNone.CheckedChanged, rdoThOrthotropicLocal.CheckedChanged

        '   hide all
        grpThIsotropic.Visible = False
        grpThTempDep.Visible = False
        grpThOrthotropicLocal.Visible = False

        If rdoThIsotropic.Checked Then grpThIsotropic.Visible = True
        If rdoThTempDep.Checked Then grpThTempDep.Visible = True
        If rdoThOrthotropicLocal.Checked Then grpThOrthotropicLocal.Visible = True

    End Sub

    ''' <summary>
    ''' Fluid groups: rdoFluidNone leaves both fluid groups hidden.
    ''' </summary>
    Private Sub rdoFluid_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdoFluidNone.CheckedChanged, _
         rdoFlHerschelBulkley.CheckedChanged, rdoFlNewtonian.CheckedChanged

        '   hide all
        grpFlNewtonian.Visible = False
        grpFlHerschelBulkley.Visible = False

        If rdoFlNewtonian.Checked Then grpFlNewtonian.Visible = True
        If rdoFlHerschelBulkley.Checked Then grpFlHerschelBulkley.Visible = True

    End Sub

    ''' <summary>
    ''' Electromagnetic groups follow the same hide-then-show pattern. At most one of the three is
    ''' left visible, because only checked buttons reshow theirs.
    ''' </summary>
    Private Sub rdoEM_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdoEMOrthotropic.CheckedChanged, _
        rdoEMIsotropic.CheckedChanged, rdoEMNone.CheckedChanged

        '   hide all
        grpEMIsotropic.Visible = False
        grpEMOrthotropic.Visible = False
        grpEMExtensive.Visible = False

        If rdoEMIsotropic.Checked Then grpEMIsotropic.Visible = True
        If rdoEMOrthotropic.Checked Then grpEMOrthotropic.Visible = True
        If rdoEMExtensive.Checked Then grpEMExtensive.Visible = True

    End Sub

    ''' <summary>
    ''' A blank box leaves the property as Material.Clear left it instead of sending empty text to
    ''' valdbl. Any non-blank text, including stray spaces, is passed to valdbl unchanged.
    ''' </summary>
    Private Sub StoreProp(ByVal TextString As String, ByVal Prop As MaterialProp)

        If TextString <> "" Then Material.Prop(Prop) = valdbl(TextString)

    End Sub

    ''' <summary>
    ''' Rebuilds Material entirely from the current controls. Clear runs first so values from a type
    ''' chosen earlier cannot survive into the new one. In each category the checked button's line
    ''' sets the type and its fields, and the unchecked lines do nothing.
    ''' </summary>
    Private Sub StoreData()

        Material.Clear()

        '   check geometric properties
        If rdoPlate.Checked Then Material.GeometricType = GeometricPropertiesType.Plate : StoreProp(txtThickness.Text, MaterialProp.FirstGeometric) : StoreProp(IIf(chkPlainStrain.Checked, "1", "0"), MaterialProp.LastGeometric)
        ' Every section that has a stress-recovery point reads it from the same shared txty and
        ' txtz boxes, so one pair of values serves whichever section is checked.
        If rdoC.Checked Then Material.GeometricType = GeometricPropertiesType.CSection : StoreProp(txtCa.Text, MaterialProp.Ca) : StoreProp(txtCb.Text, MaterialProp.Cb) : StoreProp(txtCc.Text, MaterialProp.Cc) : StoreProp(txtCd.Text, MaterialProp.Cd) : StoreProp(txty.Text, MaterialProp.StressRecoveryY) : StoreProp(txtz.Text, MaterialProp.StressRecoveryZ)
        If rdoT.Checked Then Material.GeometricType = GeometricPropertiesType.TSection : StoreProp(txtTa.Text, MaterialProp.Ta) : StoreProp(txtTb.Text, MaterialProp.Tb) : StoreProp(txtTc.Text, MaterialProp.Tc) : StoreProp(txtTd.Text, MaterialProp.Td) : StoreProp(txty.Text, MaterialProp.StressRecoveryY) : StoreProp(txtz.Text, MaterialProp.StressRecoveryZ)
        If rdoL.Checked Then Material.GeometricType = GeometricPropertiesType.LSection : StoreProp(txtLa.Text, MaterialProp.La) : StoreProp(txtLb.Text, MaterialProp.Lb) : StoreProp(txtLc.Text, MaterialProp.Lc) : StoreProp(txty.Text, MaterialProp.StressRecoveryY) : StoreProp(txtz.Text, MaterialProp.StressRecoveryZ)
        If rdoI.Checked Then Material.GeometricType = GeometricPropertiesType.ISection : StoreProp(txtIa.Text, MaterialProp.Ia) : StoreProp(txtIb.Text, MaterialProp.Ib) : StoreProp(txtIc.Text, MaterialProp.Ic) : StoreProp(txtId.Text, MaterialProp.Id) : StoreProp(txty.Text, MaterialProp.StressRecoveryY) : StoreProp(txtz.Text, MaterialProp.StressRecoveryZ)
        ' Rectangular bar and rectangular tube write to the same Recta and Rectb slots; only the
        ' tube adds a wall thickness.
        If rdoRectBar.Checked Then Material.GeometricType = GeometricPropertiesType.RectangularBar : StoreProp(txtRectBara.Text, MaterialProp.Recta) : StoreProp(txtRectBarb.Text, MaterialProp.Rectb) : StoreProp(txty.Text, MaterialProp.StressRecoveryY) : StoreProp(txtz.Text, MaterialProp.StressRecoveryZ)
        If rdoRectTube.Checked Then Material.GeometricType = GeometricPropertiesType.RectangularTube : StoreProp(txtRectTubea.Text, MaterialProp.Recta) : StoreProp(txtRectTubeb.Text, MaterialProp.Rectb) : StoreProp(txtRectThickness.Text, MaterialProp.RectThickness) : StoreProp(txty.Text, MaterialProp.StressRecoveryY) : StoreProp(txtz.Text, MaterialProp.StressRecoveryZ)
        ' Circular bar and uniform circular tube share the RoundOD slot; only the tube also stores
        ' an inner diameter in RoundID.
        If rdoCircularBar.Checked Then Material.GeometricType = GeometricPropertiesType.CircularBar : StoreProp(txtCircularBara.Text, MaterialProp.RoundOD) : StoreProp(txty.Text, MaterialProp.StressRecoveryY) : StoreProp(txtz.Text, MaterialProp.StressRecoveryZ)
        If rdoUniformCircularTube.Checked Then Material.GeometricType = GeometricPropertiesType.UniformCircularTube : StoreProp(txtCircularTubeRo.Text, MaterialProp.RoundOD) : StoreProp(txtCircularTubeRi.Text, MaterialProp.RoundID) : StoreProp(txty.Text, MaterialProp.StressRecoveryY) : StoreProp(txtz.Text, MaterialProp.StressRecoveryZ)

        If rdoUniformGeneralSection.Checked Then Material.GeometricType = GeometricPropertiesType.UniformGeneralSection : StoreProp(txtIyy.Text, MaterialProp.Iyy) : StoreProp(txtIzz.Text, MaterialProp.Izz) : StoreProp(txtTorsionConstant.Text, MaterialProp.TorsionConstant) : StoreProp(txtArea.Text, MaterialProp.Area) : StoreProp(txtPerimeter.Text, MaterialProp.Perimeter) : StoreProp(txty.Text, MaterialProp.StressRecoveryY) : StoreProp(txtz.Text, MaterialProp.StressRecoveryZ)
        ' The tapered section stores end areas and perimeters only, with no stress-recovery point.
        If rdoTaperedGeneralSection.Checked Then Material.GeometricType = GeometricPropertiesType.TaperedGeneralSection : StoreProp(txtArea1.Text, MaterialProp.Area1) : StoreProp(txtArea2.Text, MaterialProp.Area2) : StoreProp(txtPerimeter1.Text, MaterialProp.Perimeter1) : StoreProp(txtPerimeter2.Text, MaterialProp.Perimeter2)

        If rdoGeoNone.Checked Then Material.GeometricType = GeometricPropertiesType.NoType

        '   check mechanical properties
        If rdoIsotropic.Checked Then Material.MechanicalType = MechanicalPropertiesType.Isotropic : StoreProp(txtYoungsModulus.Text, MaterialProp.FirstMechanical) : StoreProp(txtPoissonRatio.Text, MaterialProp.PoissonRatio) : StoreProp(txtDensity.Text, MaterialProp.Density) : StoreProp(TxtThermalExpansion.Text, MaterialProp.ThermalExpansionCoeff) : StoreProp(txtSpeedOfSound.Text, MaterialProp.SpeedOfSound)

        ' Orthotropic solid: nine elastic constants, three expansion coefficients and density,
        ' each stored only when its box is non-blank.
        If rdoOrthotropicSolid.Checked Then
            Material.MechanicalType = MechanicalPropertiesType.Orthotropic
            StoreProp(txtYoungsModulusXOrth3D.Text, MaterialProp.YoungsModulusU)
            StoreProp(txtYoungsModulusYOrth3D.Text, MaterialProp.YoungsModulusV)
            StoreProp(txtYoungsModulusZOrth3D.Text, MaterialProp.YoungsModulusW)
            StoreProp(txtPoissonRatio1Orth3D.Text, MaterialProp.PoissonRatioUV)
            StoreProp(txtPoissonRatio2Orth3D.Text, MaterialProp.PoissonRatioVW)
            StoreProp(txtPoissonRatio3Orth3D.Text, MaterialProp.PoissonRatioWU)
            StoreProp(txtShearModulusXYOrth3D.Text, MaterialProp.ShearModulusUV)
            StoreProp(txtShearModulusYZOrth3D.Text, MaterialProp.ShearModulusVW)
            StoreProp(txtShearModulusZXOrth3D.Text, MaterialProp.ShearModulusWU)
            StoreProp(txtThermalExpXOrth3D.Text, MaterialProp.ThermalExpansionCoeffU)
            StoreProp(txtThermalExpYOrth3D.Text, MaterialProp.ThermalExpansionCoeffV)
            StoreProp(txtThermalExpZOrth3D.Text, MaterialProp.ThermalExpansionCoeffW)
            StoreProp(txtDensityOrth3D.Text, MaterialProp.Density)
        End If

        ' The symmetric 3x3 stiffness matrix is entered as its upper triangle, one comma-separated
        ' row per box, with 3, 2 and 1 values. A row with the wrong number of values is skipped
        ' whole, leaving those entries as Clear set them.
        If rdoAnisotropicPlate.Checked Then
            Material.MechanicalType = MechanicalPropertiesType.AnisotropicPlate
            StoreProp(txtDensityAniso2D.Text, MaterialProp.Density)
            Dim Terms() As String
            Terms = Split(txtQ1_2D.Text, ",")
            ' UBound is the count minus one. For example, "10,2,0" splits into 3 terms with UBound
            ' 2, so pQ11=10, pQ12=2 and pQ13=0; "10,2" has UBound 1 and is ignored.
            If UBound(Terms) = 2 Then
                Material.Prop(MaterialProp.pQ11) = valdbl(Terms(0))
                Material.Prop(MaterialProp.pQ12) = valdbl(Terms(1))
                Material.Prop(MaterialProp.pQ13) = valdbl(Terms(2))
            End If
            Terms = Split(txtQ2_2D.Text, ",")
            If UBound(Terms) = 1 Then
                Material.Prop(MaterialProp.pQ22) = valdbl(Terms(0))
                Material.Prop(MaterialProp.pQ23) = valdbl(Terms(1))
            End If
            ' The last diagonal term is written directly with valdbl, not through StoreProp, so it
            ' is assigned even when the box is blank.
            Material.Prop(MaterialProp.pQ33) = valdbl(txtQ3_2D.Text)
        End If

        ' Upper triangle of a symmetric 6x6 matrix, one box per row, holding 6, 5, 4, 3, 2 and 1
        ' values. Each row is accepted only when its count is exact.
        If rdoAnisotropicSolid.Checked Then
            Material.MechanicalType = MechanicalPropertiesType.AnisotropicSolid
            StoreProp(txtDensityAniso3D.Text, MaterialProp.Density)
            Dim Terms() As String
            Terms = Split(txtQ1_3D.Text, ",")
            ' Row 1 needs six values, so UBound 5. With five values the whole row is dropped, not
            ' stored in part.
            If UBound(Terms) = 5 Then
                Material.Prop(MaterialProp.sQ11) = valdbl(Terms(0))
                Material.Prop(MaterialProp.sQ12) = valdbl(Terms(1))
                Material.Prop(MaterialProp.sQ13) = valdbl(Terms(2))
                Material.Prop(MaterialProp.sQ14) = valdbl(Terms(3))
                Material.Prop(MaterialProp.sQ15) = valdbl(Terms(4))
                Material.Prop(MaterialProp.sQ16) = valdbl(Terms(5))
            End If
            Terms = Split(txtQ2_3D.Text, ",")
            If UBound(Terms) = 4 Then
                Material.Prop(MaterialProp.sQ22) = valdbl(Terms(0))
                Material.Prop(MaterialProp.sQ23) = valdbl(Terms(1))
                Material.Prop(MaterialProp.sQ24) = valdbl(Terms(2))
                Material.Prop(MaterialProp.sQ25) = valdbl(Terms(3))
                Material.Prop(MaterialProp.sQ26) = valdbl(Terms(4))
            End If
            Terms = Split(txtQ3_3D.Text, ",")
            If UBound(Terms) = 3 Then
                Material.Prop(MaterialProp.sQ33) = valdbl(Terms(0))
                Material.Prop(MaterialProp.sQ34) = valdbl(Terms(1))
                Material.Prop(MaterialProp.sQ35) = valdbl(Terms(2))
                Material.Prop(MaterialProp.sQ36) = valdbl(Terms(3))
            End If
            Terms = Split(txtQ4_3D.Text, ",")
            If UBound(Terms) = 2 Then
                Material.Prop(MaterialProp.sQ44) = valdbl(Terms(0))
                Material.Prop(MaterialProp.sQ45) = valdbl(Terms(1))
                Material.Prop(MaterialProp.sQ46) = valdbl(Terms(2))
            End If
            Terms = Split(txtQ5_3D.Text, ",")
            If UBound(Terms) = 1 Then
                Material.Prop(MaterialProp.sQ55) = valdbl(Terms(0))
                Material.Prop(MaterialProp.sQ56) = valdbl(Terms(1))
            End If
            ' As in the plate case, sQ66 bypasses StoreProp and is assigned even from a blank box.
            Material.Prop(MaterialProp.sQ66) = valdbl(txtQ6_3D.Text)
        End If

        ' Each non-blank line of the layers box describes one layer. Fields in order: thickness,
        ' fibre angle, E1, E2, nu12, G12, G23, G31. Layers are numbered from 1.
        If rdoLaminate.Checked Then
            Material.MechanicalType = MechanicalPropertiesType.Laminate
            ' iCount advances only on non-blank lines, so blank lines between layers leave no gaps
            ' in the layer numbering.
            Dim iCount As Integer = 1
            Dim Terms() As String
            For iRow As Integer = 0 To txtLaminateLayers.Lines.Length - 1
                Terms = Split(txtLaminateLayers.Lines(iRow), ",")
                If txtLaminateLayers.Lines(iRow).Trim <> "" Then
                    ' Short lines are padded to eight entries so the indexing below cannot run
                    ' past the array. The added entries are Nothing, not text. For example,
                    ' "0.5,45,140e9" has UBound 2 and is extended to 7, with Terms(3) to Terms(7)
                    ' Nothing. Fields beyond the eighth are ignored.
                    If UBound(Terms) < 7 Then ReDim Preserve Terms(7)
                    Material.Thickness(iCount) = valdbl(Terms(0))
                    Material.FibreAngle(iCount) = valdbl(Terms(1))
                    Material.LayerE1(iCount) = valdbl(Terms(2))
                    Material.LayerE2(iCount) = valdbl(Terms(3))
                    Material.LayerNu12(iCount) = valdbl(Terms(4))
                    Material.LayerG12(iCount) = valdbl(Terms(5))
                    Material.LayerG23(iCount) = valdbl(Terms(6))
                    Material.LayerG31(iCount) = valdbl(Terms(7))
                    iCount += 1
                End If
            Next iRow
        End If

        If rdoSpring.Checked Then
            Material.MechanicalType = MechanicalPropertiesType.Spring
            StoreProp(txtSpringConstant.Text, MaterialProp.SpringConstant)
            ' Free length is stored in the LastMechanical slot.
            StoreProp(txtFreeLength.Text, MaterialProp.LastMechanical)
        End If

        If rdoMechNone.Checked Then Material.MechanicalType = MechanicalPropertiesType.NoType

        '   check thermal properties
        If rdoThIsotropic.Checked Then Material.ThermalType = ThermalPropertiesType.Isotropic : StoreProp(txtThermalCond.Text, MaterialProp.FirstThermal) : StoreProp(txtSpecificHeatIso.Text, MaterialProp.SpecificHeat)
        ' The W-direction conductivity goes to the LastThermal slot, and specific heat to the same
        ' SpecificHeat slot the isotropic case uses.
        If rdoThOrthotropicLocal.Checked Then Material.ThermalType = ThermalPropertiesType.OrthotropicLocal : StoreProp(txtThermalCondU.Text, MaterialProp.ThermalConductivityU) : StoreProp(txtThermalCondV.Text, MaterialProp.ThermalConductivityV) : StoreProp(txtThermalCondW.Text, MaterialProp.LastThermal) : StoreProp(txtSpecificHeatLocal.Text, MaterialProp.SpecificHeat)
        ' Each line of the two tables must be exactly "temperature,value". Lines with any other
        ' field count, blank ones included, are skipped. Values are assigned in line order, so for
        ' a repeated temperature the later line's assignment runs last.
        If rdoThTempDep.Checked Then
            Material.ThermalType = ThermalPropertiesType.TempDependent
            Dim Terms() As String
            For iRow As Integer = 0 To txtTepDepThCond.Lines.Length - 1
                Terms = Split(txtTepDepThCond.Lines(iRow), ",")
                If UBound(Terms) = 1 Then
                    ' The indexer is keyed by the parsed temperature, so "300,45" sets
                    ' TempDepThermalConductivity(300) to 45.
                    Material.TempDepThermalConductivity(valdbl(Terms(0))) = valdbl(Terms(1))
                End If
            Next iRow
            For iRow As Integer = 0 To txtTempDepCp.Lines.Length - 1
                Terms = Split(txtTempDepCp.Lines(iRow), ",")
                If UBound(Terms) = 1 Then
                    Material.TempDepSpecificHeat(valdbl(Terms(0))) = valdbl(Terms(1))
                End If
            Next iRow
        End If
        If rdoThermNone.Checked Then Material.ThermalType = ThermalPropertiesType.NoType


        '   check fluid properties
        If rdoFlNewtonian.Checked Then Material.FluidType = FluidPropertiesType.Newtonian : StoreProp(txtViscosity2.Text, MaterialProp.LastFluid)
        ' Herschel-Bulkley stores yield stress, consistency and exponent n. The Newtonian case
        ' above stores only viscosity, in LastFluid.
        If rdoFlHerschelBulkley.Checked Then Material.FluidType = FluidPropertiesType.HerschelBulkley : StoreProp(txtCriticalStress2.Text, MaterialProp.CriticalStress) : StoreProp(txtConsistence2.Text, MaterialProp.ConsistenceFactor) : StoreProp(txtExponentn2.Text, MaterialProp.Exponentn)
        If rdoFluidNone.Checked Then Material.FluidType = FluidPropertiesType.NoType

        '   check EM properties
        If rdoEMIsotropic.Checked Then Material.EMType = ElectromagneticPropertiesType.Isotropic : StoreProp(txtPermittivity.Text, MaterialProp.FirstEM) : StoreProp(txtConductivity.Text, MaterialProp.Conductivity) : StoreProp(txtPermeability.Text, MaterialProp.Permeability)
        ' Permittivity, conductivity and permeability each take U, V and W components; the
        ' permeability Z box feeds the LastEM slot.
        If rdoEMOrthotropic.Checked Then Material.EMType = ElectromagneticPropertiesType.Orthotropic : StoreProp(txtPermittivityX.Text, MaterialProp.PermittivityU) : StoreProp(txtPermittivityY.Text, MaterialProp.PermittivityV) : StoreProp(txtPermittivityZ.Text, MaterialProp.PermittivityW) : StoreProp(txtConductivityX.Text, MaterialProp.ConductivityU) : StoreProp(txtConductivityY.Text, MaterialProp.ConductivityV) : StoreProp(txtConductivityZ.Text, MaterialProp.ConductivityW) : StoreProp(txtPermeabilityX.Text, MaterialProp.PermeabilityU) : StoreProp(txtPermeabilityY.Text, MaterialProp.PermeabilityV) : StoreProp(txtPermeabilityZ.Text, MaterialProp.LastEM)
        ' Extensive EM stores a single resistance value.
        If rdoEMExtensive.Checked Then Material.EMType = ElectromagneticPropertiesType.Extensive : StoreProp(txtResistance.Text, MaterialProp.Resistance)
        If rdoEMNone.Checked Then Material.EMType = ElectromagneticPropertiesType.NoType

    End Sub


    ''' <summary>
    ''' StoreData runs before Close so Material is rebuilt from the controls while the form is still
    ''' open. Whatever is on screen is stored, with no validation step in between.
    ''' </summary>
    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClose.Click

        StoreData()
        Me.Close()

    End Sub
    ''' <summary>
    ''' Reads the three L-section dimensions and passes them to BeamShapes.PrincipalAngle with the
    ''' fixed arguments -3 and 0. The result is treated as radians and shown in degrees.
    ''' </summary>
    Private Sub UpdateTheta()
        Dim a, b, c As Double
        Dim theta1 As Double
        a = valdbl(txtLa.Text)
        b = valdbl(txtLb.Text)
        c = valdbl(txtLc.Text)
        theta1 = BeamShapes.PrincipalAngle(-3, a, b, c, 0)
        ' Degrees = radians * 180 / pi. For example, a returned 0.785398 (pi/4) displays as about
        ' 45. CStr formats using the current culture.
        txtTheta.Text = CStr(theta1 * 180 / Math.PI)
    End Sub

    ''' <summary>
    ''' Each of the three L-section boxes recomputes on every text change, so partly typed values
    ''' also pass through valdbl and refresh txtTheta.
    ''' </summary>
    Private Sub txtLa_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtLa.TextChanged
        UpdateTheta()
    End Sub
    Private Sub txtLb_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtLb.TextChanged
        UpdateTheta()
    End Sub
    Private Sub txtLc_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtLc.TextChanged
        UpdateTheta()
    End Sub

End Class
