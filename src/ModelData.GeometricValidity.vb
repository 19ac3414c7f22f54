' Rates how much one geometric material property matters to the model, giving a VALID value from a
' single function that works in two stages. An optional section shape is applied first as a
' filter: properties that belong to that shape go on with the marker 0, and any other property
' ends at once as IGNORED. Properties that pass, or every property when no shape is given, are
' then rated by the model's AnalysisType as REQD, USEFUL or IGNORED. Option Strict Off lets
' Integer literals such as -100 and 0 be used as enum values in the parameter default and in the
' assignments to the result.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.FileIO

Partial Friend Class ModelData
    Inherits ModelDataBase

    ''' <summary>
    ''' The rating depends on Prop, the optional Type and Me.AnalysisType, and the function assigns
    ''' nothing but its own result. Example: Type = RectangularTube with Prop = RectThickness passes
    ''' the shape stage with 0 and becomes REQD under Static3D. The same Prop with Type =
    ''' RectangularBar stops at IGNORED before AnalysisType is looked at, because the bar block
    ''' gives RectThickness an empty Case.
    ''' </summary>
    Function ValidityMatPropGeometric(ByVal Prop As MaterialProp, Optional ByVal Type As GeometricPropertiesType = -100) As VALID

        ' The 0 marker is what the test after the shape stage looks for. A call that gives no Type
        ' keeps it untouched and goes straight to the AnalysisType rating.
        ValidityMatPropGeometric = 0 'LOOK OUT FOR A WORKING CASE
        ' -100 is the default for Type, so it means that no shape was given. Any value passed
        ' explicitly enters the filter, including one that matches none of the shapes below.
        If Type <> -100 Then
            ' IGNORED is the filter's default answer, and only a Case that sets 0 lets a property
            ' through. A Type that matches none of the shape Cases therefore leaves every property
            ' IGNORED.
            ValidityMatPropGeometric = VALID.IGNORED
            Select Case Type
                ' A plate passes only FirstGeometric and LastGeometric. Every section dimension,
                ' area, perimeter and stress recovery property is filtered out for it.
                Case GeometricPropertiesType.Plate
                    Select Case Prop
                        Case MaterialProp.FirstGeometric : ValidityMatPropGeometric = 0
                        Case MaterialProp.LastGeometric : ValidityMatPropGeometric = 0
                    End Select

                ' Each section block follows the same rule. The shape's own dimensions, plus
                ' StressRecoveryY and StressRecoveryZ, are set to 0 and continue, and the other
                ' properties it names go to Cases with no body. For a C section, Ca to Cd pass.
                Case GeometricPropertiesType.CSection
                    Select Case Prop
                        Case MaterialProp.Ca : ValidityMatPropGeometric = 0
                        Case MaterialProp.Cb : ValidityMatPropGeometric = 0
                        Case MaterialProp.Cc : ValidityMatPropGeometric = 0
                        Case MaterialProp.Cd : ValidityMatPropGeometric = 0
                        Case MaterialProp.StressRecoveryY : ValidityMatPropGeometric = 0
                        Case MaterialProp.StressRecoveryZ : ValidityMatPropGeometric = 0
                        ' A Case with no body ends the Select without touching the result. These
                        ' properties therefore keep IGNORED, exactly as a property not named at
                        ' all would.
                        Case MaterialProp.Ta
                        Case MaterialProp.Tb
                        Case MaterialProp.Tc
                        Case MaterialProp.Td
                        Case MaterialProp.La
                        Case MaterialProp.Lb
                        Case MaterialProp.Lc
                        Case MaterialProp.Ia
                        Case MaterialProp.Ib
                        Case MaterialProp.Ic
                        Case MaterialProp.Id
                        Case MaterialProp.Recta
                        Case MaterialProp.Rectb
                        Case MaterialProp.RectThickness
                        Case MaterialProp.RoundOD
                        Case MaterialProp.RoundID
                        Case MaterialProp.Iyy
                        Case MaterialProp.Izz
                        Case MaterialProp.TorsionConstant
                        Case MaterialProp.Perimeter
                        Case MaterialProp.Area
                        Case MaterialProp.Area1
                        Case MaterialProp.Area2
                        Case MaterialProp.Perimeter1
                        Case MaterialProp.Perimeter2
                    End Select
                ' A T section passes Ta to Td and the two stress recovery points. The C dimensions
                ' are not named in this block, so they are IGNORED as well.
                Case GeometricPropertiesType.TSection
                    Select Case Prop
                        Case MaterialProp.Ta : ValidityMatPropGeometric = 0
                        Case MaterialProp.Tb : ValidityMatPropGeometric = 0
                        Case MaterialProp.Tc : ValidityMatPropGeometric = 0
                        Case MaterialProp.Td : ValidityMatPropGeometric = 0
                        Case MaterialProp.StressRecoveryY : ValidityMatPropGeometric = 0
                        Case MaterialProp.StressRecoveryZ : ValidityMatPropGeometric = 0
                        Case MaterialProp.La
                        Case MaterialProp.Lb
                        Case MaterialProp.Lc
                        Case MaterialProp.Ia
                        Case MaterialProp.Ib
                        Case MaterialProp.Ic
                        Case MaterialProp.Id
                        Case MaterialProp.Recta
                        Case MaterialProp.Rectb
                        Case MaterialProp.RectThickness
                        Case MaterialProp.RoundOD
                        Case MaterialProp.RoundID
                        Case MaterialProp.Iyy
                        Case MaterialProp.Izz
                        Case MaterialProp.TorsionConstant
                        Case MaterialProp.Perimeter
                        Case MaterialProp.Area
                        Case MaterialProp.Area1
                        Case MaterialProp.Area2
                        Case MaterialProp.Perimeter1
                        Case MaterialProp.Perimeter2
                    End Select
                ' An L section names three dimensions, La to Lc. Example: Prop = La passes here,
                ' but the Static2D rating below names no L dimension, so under Static2D the result
                ' still ends as IGNORED.
                Case GeometricPropertiesType.LSection
                    Select Case Prop
                        Case MaterialProp.La : ValidityMatPropGeometric = 0
                        Case MaterialProp.Lb : ValidityMatPropGeometric = 0
                        Case MaterialProp.Lc : ValidityMatPropGeometric = 0
                        Case MaterialProp.StressRecoveryY : ValidityMatPropGeometric = 0
                        Case MaterialProp.StressRecoveryZ : ValidityMatPropGeometric = 0
                        Case MaterialProp.Ia
                        Case MaterialProp.Ib
                        Case MaterialProp.Ic
                        Case MaterialProp.Id
                        Case MaterialProp.Recta
                        Case MaterialProp.Rectb
                        Case MaterialProp.RectThickness
                        Case MaterialProp.RoundOD
                        Case MaterialProp.RoundID
                        Case MaterialProp.Iyy
                        Case MaterialProp.Izz
                        Case MaterialProp.TorsionConstant
                        Case MaterialProp.Perimeter
                        Case MaterialProp.Area
                        Case MaterialProp.Area1
                        Case MaterialProp.Area2
                        Case MaterialProp.Perimeter1
                        Case MaterialProp.Perimeter2
                    End Select
                Case GeometricPropertiesType.ISection
                    Select Case Prop
                        Case MaterialProp.Ia : ValidityMatPropGeometric = 0
                        Case MaterialProp.Ib : ValidityMatPropGeometric = 0
                        Case MaterialProp.Ic : ValidityMatPropGeometric = 0
                        Case MaterialProp.Id : ValidityMatPropGeometric = 0
                        Case MaterialProp.StressRecoveryY : ValidityMatPropGeometric = 0
                        Case MaterialProp.StressRecoveryZ : ValidityMatPropGeometric = 0
                        Case MaterialProp.Recta
                        Case MaterialProp.Rectb
                        Case MaterialProp.RectThickness
                        Case MaterialProp.RoundOD
                        Case MaterialProp.RoundID
                        Case MaterialProp.Iyy
                        Case MaterialProp.Izz
                        Case MaterialProp.TorsionConstant
                        Case MaterialProp.Perimeter
                        Case MaterialProp.Area
                        Case MaterialProp.Area1
                        Case MaterialProp.Area2
                        Case MaterialProp.Perimeter1
                        Case MaterialProp.Perimeter2
                    End Select
                ' A solid rectangular bar passes only Recta and Rectb. RectThickness goes to an
                ' empty Case, which is what separates the bar from the tube below.
                Case GeometricPropertiesType.RectangularBar
                    Select Case Prop
                        Case MaterialProp.Recta : ValidityMatPropGeometric = 0
                        Case MaterialProp.Rectb : ValidityMatPropGeometric = 0
                        Case MaterialProp.StressRecoveryY : ValidityMatPropGeometric = 0
                        Case MaterialProp.StressRecoveryZ : ValidityMatPropGeometric = 0
                        Case MaterialProp.RectThickness
                        Case MaterialProp.RoundOD
                        Case MaterialProp.RoundID
                        Case MaterialProp.Iyy
                        Case MaterialProp.Izz
                        Case MaterialProp.TorsionConstant
                        Case MaterialProp.Perimeter
                        Case MaterialProp.Area
                        Case MaterialProp.Area1
                        Case MaterialProp.Area2
                        Case MaterialProp.Perimeter1
                        Case MaterialProp.Perimeter2
                    End Select
                ' A rectangular tube passes RectThickness in addition to the bar's Recta and
                ' Rectb.
                Case GeometricPropertiesType.RectangularTube
                    Select Case Prop
                        Case MaterialProp.Recta : ValidityMatPropGeometric = 0
                        Case MaterialProp.Rectb : ValidityMatPropGeometric = 0
                        Case MaterialProp.RectThickness : ValidityMatPropGeometric = 0
                        Case MaterialProp.StressRecoveryY : ValidityMatPropGeometric = 0
                        Case MaterialProp.StressRecoveryZ : ValidityMatPropGeometric = 0
                        Case MaterialProp.RoundOD
                        Case MaterialProp.RoundID
                        Case MaterialProp.Iyy
                        Case MaterialProp.Izz
                        Case MaterialProp.TorsionConstant
                        Case MaterialProp.Perimeter
                        Case MaterialProp.Area
                        Case MaterialProp.Area1
                        Case MaterialProp.Area2
                        Case MaterialProp.Perimeter1
                        Case MaterialProp.Perimeter2
                    End Select
                ' A solid circular bar passes RoundOD only, and RoundID is kept out.
                Case GeometricPropertiesType.CircularBar
                    Select Case Prop
                        Case MaterialProp.RoundOD : ValidityMatPropGeometric = 0
                        Case MaterialProp.StressRecoveryY : ValidityMatPropGeometric = 0
                        Case MaterialProp.StressRecoveryZ : ValidityMatPropGeometric = 0
                        Case MaterialProp.RoundID
                        Case MaterialProp.Iyy
                        Case MaterialProp.Izz
                        Case MaterialProp.TorsionConstant
                        Case MaterialProp.Perimeter
                        Case MaterialProp.Area
                        Case MaterialProp.Area1
                        Case MaterialProp.Area2
                        Case MaterialProp.Perimeter1
                        Case MaterialProp.Perimeter2
                    End Select
                ' A circular tube passes both RoundOD and RoundID.
                Case GeometricPropertiesType.UniformCircularTube
                    Select Case Prop
                        Case MaterialProp.RoundOD : ValidityMatPropGeometric = 0
                        Case MaterialProp.RoundID : ValidityMatPropGeometric = 0
                        Case MaterialProp.StressRecoveryY : ValidityMatPropGeometric = 0
                        Case MaterialProp.StressRecoveryZ : ValidityMatPropGeometric = 0
                        Case MaterialProp.Iyy
                        Case MaterialProp.Izz
                        Case MaterialProp.TorsionConstant
                        Case MaterialProp.Perimeter
                        Case MaterialProp.Area
                        Case MaterialProp.Area1
                        Case MaterialProp.Area2
                        Case MaterialProp.Perimeter1
                        Case MaterialProp.Perimeter2
                    End Select
                ' A uniform general section passes section constants instead of dimensions: Iyy,
                ' Izz, TorsionConstant, Area and Perimeter. Area1, Area2, Perimeter1 and
                ' Perimeter2 are kept out. Example: Prop = Izz passes here and is then USEFUL
                ' under Static2D.
                Case GeometricPropertiesType.UniformGeneralSection
                    Select Case Prop
                        Case MaterialProp.Iyy : ValidityMatPropGeometric = 0
                        Case MaterialProp.Izz : ValidityMatPropGeometric = 0
                        Case MaterialProp.TorsionConstant : ValidityMatPropGeometric = 0
                        Case MaterialProp.Area : ValidityMatPropGeometric = 0
                        Case MaterialProp.Perimeter : ValidityMatPropGeometric = 0
                        Case MaterialProp.StressRecoveryY : ValidityMatPropGeometric = 0
                        Case MaterialProp.StressRecoveryZ : ValidityMatPropGeometric = 0
                        Case MaterialProp.Area1
                        Case MaterialProp.Area2
                        Case MaterialProp.Perimeter1
                        Case MaterialProp.Perimeter2
                    End Select
                ' Only Area1, Area2, Perimeter1 and Perimeter2 continue for a tapered section.
                ' Stress recovery, Area and Perimeter are IGNORED. Example: Prop = Area with this
                ' Type gives IGNORED, while Prop = Area1 reaches the second stage.
                Case GeometricPropertiesType.TaperedGeneralSection
                    Select Case Prop
                        Case MaterialProp.Area1 : ValidityMatPropGeometric = 0
                        Case MaterialProp.Area2 : ValidityMatPropGeometric = 0
                        Case MaterialProp.Perimeter1 : ValidityMatPropGeometric = 0
                        Case MaterialProp.Perimeter2 : ValidityMatPropGeometric = 0
                    End Select
            End Select
        End If

        ' A filtered-out property leaves here with the result of the shape stage, and only the 0
        ' marker falls through. Because the test compares values, it depends on VALID.IGNORED
        ' differing from 0.
        If ValidityMatPropGeometric <> 0 Then Exit Function

        ' The second stage starts again from IGNORED. A property not named for the current
        ' AnalysisType, or an AnalysisType with no Case here, is therefore rated IGNORED.
        ValidityMatPropGeometric = VALID.IGNORED
        ' Every Case but the thermal one uses a chain of separate Ifs, each of which is tested in
        ' turn. If two MaterialProp names share a value, the later If in a chain decides, whereas
        ' in the thermal Select Case the first matching Case decides.
        Select Case Me.AnalysisType
            ' DCCurrent3D requires FirstGeometric, every C, T, L, I, rectangular and round
            ' dimension, and the three area values. Perimeters, Iyy, Izz, TorsionConstant,
            ' LastGeometric and the stress recovery points are not named here, so they stay
            ' IGNORED.
            Case ModelDataBase.AnalysisTypeType.DCCurrent3D
                If Prop = MaterialProp.FirstGeometric Then ValidityMatPropGeometric = VALID.REQD
                If Prop = MaterialProp.Ca Then ValidityMatPropGeometric = VALID.REQD
                If Prop = MaterialProp.Cb Then ValidityMatPropGeometric = VALID.REQD
                If Prop = MaterialProp.Cc Then ValidityMatPropGeometric = VALID.REQD
                If Prop = MaterialProp.Cd Then ValidityMatPropGeometric = VALID.REQD
                If Prop = MaterialProp.Ta Then ValidityMatPropGeometric = VALID.REQD
                If Prop = MaterialProp.Tb Then ValidityMatPropGeometric = VALID.REQD
                If Prop = MaterialProp.Tc Then ValidityMatPropGeometric = VALID.REQD
                If Prop = MaterialProp.Td Then ValidityMatPropGeometric = VALID.REQD
                If Prop = MaterialProp.La Then ValidityMatPropGeometric = VALID.REQD
                If Prop = MaterialProp.Lb Then ValidityMatPropGeometric = VALID.REQD
                If Prop = MaterialProp.Lc Then ValidityMatPropGeometric = VALID.REQD
                If Prop = MaterialProp.Ia Then ValidityMatPropGeometric = VALID.REQD
                If Prop = MaterialProp.Ib Then ValidityMatPropGeometric = VALID.REQD
                If Prop = MaterialProp.Ic Then ValidityMatPropGeometric = VALID.REQD
                If Prop = MaterialProp.Id Then ValidityMatPropGeometric = VALID.REQD
                If Prop = MaterialProp.Recta Then ValidityMatPropGeometric = VALID.REQD
                If Prop = MaterialProp.Rectb Then ValidityMatPropGeometric = VALID.REQD
                If Prop = MaterialProp.RectThickness Then ValidityMatPropGeometric = VALID.REQD
                If Prop = MaterialProp.RoundOD Then ValidityMatPropGeometric = VALID.REQD
                If Prop = MaterialProp.RoundID Then ValidityMatPropGeometric = VALID.REQD
                ' Example: a TaperedGeneralSection under DCCurrent3D gives REQD for Prop = Area1.
                ' For Prop = Perimeter1 it gives IGNORED, even though that property passed the
                ' filter.
                If Prop = MaterialProp.Area Then ValidityMatPropGeometric = VALID.REQD
                If Prop = MaterialProp.Area1 Then ValidityMatPropGeometric = VALID.REQD
                If Prop = MaterialProp.Area2 Then ValidityMatPropGeometric = VALID.REQD
            ' DynResp2D and Static2D are the only analyses that name LastGeometric, and both rate
            ' it USEFUL rather than REQD.
            Case ModelDataBase.AnalysisTypeType.DynResp2D
                If Prop = MaterialProp.FirstGeometric Then ValidityMatPropGeometric = VALID.REQD
                If Prop = MaterialProp.LastGeometric Then ValidityMatPropGeometric = VALID.USEFUL
                If Prop = MaterialProp.Area Then ValidityMatPropGeometric = VALID.REQD
            ' DynResp3D needs Area alone, so even FirstGeometric is IGNORED here.
            Case ModelDataBase.AnalysisTypeType.DynResp3D
                If Prop = MaterialProp.Area Then ValidityMatPropGeometric = VALID.REQD
            ' Eigen2D and Modal2D share one rating, with FirstGeometric and Area REQD.
            Case ModelDataBase.AnalysisTypeType.Eigen2D, ModelDataBase.AnalysisTypeType.Modal2D
                If Prop = MaterialProp.FirstGeometric Then ValidityMatPropGeometric = VALID.REQD
                If Prop = MaterialProp.Area Then ValidityMatPropGeometric = VALID.REQD
            ' Eigen3D3 and Modal3D3 rate Area only, the same as DynResp3D and MaxCode.
            Case ModelDataBase.AnalysisTypeType.Eigen3D3, ModelDataBase.AnalysisTypeType.Modal3D3
                If Prop = MaterialProp.Area Then ValidityMatPropGeometric = VALID.REQD
            ' Eigen3D6 and Modal3D6 require Iyy, Izz and TorsionConstant, which Static3D only
            ' marks USEFUL. They also require FirstGeometric, Area and every C, T, L, I,
            ' rectangular and round dimension. The stress recovery points stay IGNORED. Example:
            ' UniformGeneralSection with Prop = Iyy passes the filter and is REQD here.
            Case ModelDataBase.AnalysisTypeType.Eigen3D6, ModelDataBase.AnalysisTypeType.Modal3D6
                If Prop = MaterialProp.FirstGeometric Then ValidityMatPropGeometric = VALID.REQD
                If Prop = MaterialProp.Iyy Then ValidityMatPropGeometric = VALID.REQD
                If Prop = MaterialProp.Izz Then ValidityMatPropGeometric = VALID.REQD
                If Prop = MaterialProp.TorsionConstant Then ValidityMatPropGeometric = VALID.REQD
                If Prop = MaterialProp.Area Then ValidityMatPropGeometric = VALID.REQD
                If Prop = MaterialProp.Ca Then ValidityMatPropGeometric = VALID.REQD
                If Prop = MaterialProp.Cb Then ValidityMatPropGeometric = VALID.REQD
                If Prop = MaterialProp.Cc Then ValidityMatPropGeometric = VALID.REQD
                If Prop = MaterialProp.Cd Then ValidityMatPropGeometric = VALID.REQD
                If Prop = MaterialProp.Ta Then ValidityMatPropGeometric = VALID.REQD
                If Prop = MaterialProp.Tb Then ValidityMatPropGeometric = VALID.REQD
                If Prop = MaterialProp.Tc Then ValidityMatPropGeometric = VALID.REQD
                If Prop = MaterialProp.Td Then ValidityMatPropGeometric = VALID.REQD
                If Prop = MaterialProp.La Then ValidityMatPropGeometric = VALID.REQD
                If Prop = MaterialProp.Lb Then ValidityMatPropGeometric = VALID.REQD
                If Prop = MaterialProp.Lc Then ValidityMatPropGeometric = VALID.REQD
                If Prop = MaterialProp.Ia Then ValidityMatPropGeometric = VALID.REQD
                If Prop = MaterialProp.Ib Then ValidityMatPropGeometric = VALID.REQD
                If Prop = MaterialProp.Ic Then ValidityMatPropGeometric = VALID.REQD
                If Prop = MaterialProp.Id Then ValidityMatPropGeometric = VALID.REQD
                If Prop = MaterialProp.Recta Then ValidityMatPropGeometric = VALID.REQD
                If Prop = MaterialProp.Rectb Then ValidityMatPropGeometric = VALID.REQD
                If Prop = MaterialProp.RectThickness Then ValidityMatPropGeometric = VALID.REQD
                If Prop = MaterialProp.RoundOD Then ValidityMatPropGeometric = VALID.REQD
                If Prop = MaterialProp.RoundID Then ValidityMatPropGeometric = VALID.REQD
            ' The beam eigen and modal cases rate Izz and Area as REQD. Iyy is not named, so it
            ' stays IGNORED, as in BucklingBeam2D.
            Case ModelDataBase.AnalysisTypeType.EigenBeam2D, ModelDataBase.AnalysisTypeType.ModalBeam2D
                If Prop = MaterialProp.Izz Then ValidityMatPropGeometric = VALID.REQD
                If Prop = MaterialProp.Area Then ValidityMatPropGeometric = VALID.REQD
            ' HelmholtzMembrane rates FirstGeometric alone, so even Area is IGNORED.
            ' ElectroStatic2D and PotentialFlow2D below do the same.
            Case ModelDataBase.AnalysisTypeType.HelmholtzMembrane
                If Prop = MaterialProp.FirstGeometric Then ValidityMatPropGeometric = VALID.REQD
            Case ModelDataBase.AnalysisTypeType.Static2D
                If Prop = MaterialProp.FirstGeometric Then ValidityMatPropGeometric = VALID.REQD
                If Prop = MaterialProp.LastGeometric Then ValidityMatPropGeometric = VALID.USEFUL
                If Prop = MaterialProp.Ca Then ValidityMatPropGeometric = VALID.REQD
                If Prop = MaterialProp.Cb Then ValidityMatPropGeometric = VALID.REQD
                If Prop = MaterialProp.Cc Then ValidityMatPropGeometric = VALID.REQD
                If Prop = MaterialProp.Cd Then ValidityMatPropGeometric = VALID.REQD
                If Prop = MaterialProp.Ta Then ValidityMatPropGeometric = VALID.REQD
                If Prop = MaterialProp.Tb Then ValidityMatPropGeometric = VALID.REQD
                If Prop = MaterialProp.Tc Then ValidityMatPropGeometric = VALID.REQD
                If Prop = MaterialProp.Td Then ValidityMatPropGeometric = VALID.REQD
                If Prop = MaterialProp.Ia Then ValidityMatPropGeometric = VALID.REQD
                If Prop = MaterialProp.Ib Then ValidityMatPropGeometric = VALID.REQD
                If Prop = MaterialProp.Ic Then ValidityMatPropGeometric = VALID.REQD
                If Prop = MaterialProp.Id Then ValidityMatPropGeometric = VALID.REQD
                If Prop = MaterialProp.Recta Then ValidityMatPropGeometric = VALID.REQD
                If Prop = MaterialProp.Rectb Then ValidityMatPropGeometric = VALID.REQD
                If Prop = MaterialProp.RectThickness Then ValidityMatPropGeometric = VALID.REQD
                If Prop = MaterialProp.RoundOD Then ValidityMatPropGeometric = VALID.REQD
                If Prop = MaterialProp.RoundID Then ValidityMatPropGeometric = VALID.REQD
                ' In Static2D, Izz and StressRecoveryY are only USEFUL, and Iyy, TorsionConstant
                ' and StressRecoveryZ are not named at all. Example: UniformGeneralSection gives
                ' USEFUL for Prop = Izz and IGNORED for Prop = Iyy.
                If Prop = MaterialProp.Izz Then ValidityMatPropGeometric = VALID.USEFUL
                If Prop = MaterialProp.Area Then ValidityMatPropGeometric = VALID.REQD
                If Prop = MaterialProp.StressRecoveryY Then ValidityMatPropGeometric = VALID.USEFUL
            ' Static3D requires FirstGeometric, Area and every C, T, L, I, rectangular and round
            ' dimension.
            Case ModelDataBase.AnalysisTypeType.Static3D
                If Prop = MaterialProp.FirstGeometric Then ValidityMatPropGeometric = VALID.REQD
                If Prop = MaterialProp.Ca Then ValidityMatPropGeometric = VALID.REQD
                If Prop = MaterialProp.Cb Then ValidityMatPropGeometric = VALID.REQD
                If Prop = MaterialProp.Cc Then ValidityMatPropGeometric = VALID.REQD
                If Prop = MaterialProp.Cd Then ValidityMatPropGeometric = VALID.REQD
                If Prop = MaterialProp.Ta Then ValidityMatPropGeometric = VALID.REQD
                If Prop = MaterialProp.Tb Then ValidityMatPropGeometric = VALID.REQD
                If Prop = MaterialProp.Tc Then ValidityMatPropGeometric = VALID.REQD
                If Prop = MaterialProp.Td Then ValidityMatPropGeometric = VALID.REQD
                If Prop = MaterialProp.La Then ValidityMatPropGeometric = VALID.REQD
                If Prop = MaterialProp.Lb Then ValidityMatPropGeometric = VALID.REQD
                If Prop = MaterialProp.Lc Then ValidityMatPropGeometric = VALID.REQD
                If Prop = MaterialProp.Ia Then ValidityMatPropGeometric = VALID.REQD
                If Prop = MaterialProp.Ib Then ValidityMatPropGeometric = VALID.REQD
                If Prop = MaterialProp.Ic Then ValidityMatPropGeometric = VALID.REQD
                If Prop = MaterialProp.Id Then ValidityMatPropGeometric = VALID.REQD
                If Prop = MaterialProp.Recta Then ValidityMatPropGeometric = VALID.REQD
                If Prop = MaterialProp.Rectb Then ValidityMatPropGeometric = VALID.REQD
                If Prop = MaterialProp.RectThickness Then ValidityMatPropGeometric = VALID.REQD
                If Prop = MaterialProp.RoundOD Then ValidityMatPropGeometric = VALID.REQD
                If Prop = MaterialProp.RoundID Then ValidityMatPropGeometric = VALID.REQD
                ' In Static3D, the three section constants and both stress recovery points are
                ' USEFUL rather than REQD. LastGeometric, the perimeters, Area1 and Area2 are not
                ' named, so they stay IGNORED.
                If Prop = MaterialProp.Iyy Then ValidityMatPropGeometric = VALID.USEFUL
                If Prop = MaterialProp.Izz Then ValidityMatPropGeometric = VALID.USEFUL
                If Prop = MaterialProp.TorsionConstant Then ValidityMatPropGeometric = VALID.USEFUL
                If Prop = MaterialProp.Area Then ValidityMatPropGeometric = VALID.REQD
                If Prop = MaterialProp.StressRecoveryY Then ValidityMatPropGeometric = VALID.USEFUL
                If Prop = MaterialProp.StressRecoveryZ Then ValidityMatPropGeometric = VALID.USEFUL
            ' The two thermal analyses use one Select Case. They are the only analyses that rate
            ' Perimeter, Perimeter1 and Perimeter2, all as REQD, and they also require every
            ' dimension and all three area values.
            Case ModelDataBase.AnalysisTypeType.ThermalSteady3D, ModelDataBase.AnalysisTypeType.ThermalTransient3D
                Select Case Prop
                    Case MaterialProp.FirstGeometric : ValidityMatPropGeometric = VALID.REQD
                    Case MaterialProp.Ca : ValidityMatPropGeometric = VALID.REQD
                    Case MaterialProp.Cb : ValidityMatPropGeometric = VALID.REQD
                    Case MaterialProp.Cc : ValidityMatPropGeometric = VALID.REQD
                    Case MaterialProp.Cd : ValidityMatPropGeometric = VALID.REQD
                    Case MaterialProp.Ta : ValidityMatPropGeometric = VALID.REQD
                    Case MaterialProp.Tb : ValidityMatPropGeometric = VALID.REQD
                    Case MaterialProp.Tc : ValidityMatPropGeometric = VALID.REQD
                    Case MaterialProp.Td : ValidityMatPropGeometric = VALID.REQD
                    Case MaterialProp.La : ValidityMatPropGeometric = VALID.REQD
                    Case MaterialProp.Lb : ValidityMatPropGeometric = VALID.REQD
                    Case MaterialProp.Lc : ValidityMatPropGeometric = VALID.REQD
                    Case MaterialProp.Ia : ValidityMatPropGeometric = VALID.REQD
                    Case MaterialProp.Ib : ValidityMatPropGeometric = VALID.REQD
                    Case MaterialProp.Ic : ValidityMatPropGeometric = VALID.REQD
                    Case MaterialProp.Id : ValidityMatPropGeometric = VALID.REQD
                    Case MaterialProp.Recta : ValidityMatPropGeometric = VALID.REQD
                    Case MaterialProp.Rectb : ValidityMatPropGeometric = VALID.REQD
                    Case MaterialProp.RectThickness : ValidityMatPropGeometric = VALID.REQD
                    Case MaterialProp.RoundOD : ValidityMatPropGeometric = VALID.REQD
                    Case MaterialProp.RoundID : ValidityMatPropGeometric = VALID.REQD
                    ' These three Cases have no body, so Iyy, Izz and TorsionConstant keep
                    ' IGNORED. The stress recovery points and LastGeometric are not named here,
                    ' and they end the same way.
                    Case MaterialProp.Iyy
                    Case MaterialProp.Izz
                    Case MaterialProp.TorsionConstant
                    ' Example: a TaperedGeneralSection with Prop = Perimeter1 passes the filter
                    ' and is REQD under ThermalTransient3D. The same property is IGNORED under
                    ' Static3D.
                    Case MaterialProp.Area : ValidityMatPropGeometric = VALID.REQD
                    Case MaterialProp.Perimeter : ValidityMatPropGeometric = VALID.REQD
                    Case MaterialProp.Area1 : ValidityMatPropGeometric = VALID.REQD
                    Case MaterialProp.Area2 : ValidityMatPropGeometric = VALID.REQD
                    Case MaterialProp.Perimeter1 : ValidityMatPropGeometric = VALID.REQD
                    Case MaterialProp.Perimeter2 : ValidityMatPropGeometric = VALID.REQD
                End Select
            ' BucklingBeam2D is rated like the beam eigen cases, with Izz and Area REQD.
            Case ModelDataBase.AnalysisTypeType.BucklingBeam2D
                If Prop = MaterialProp.Izz Then ValidityMatPropGeometric = VALID.REQD
                If Prop = MaterialProp.Area Then ValidityMatPropGeometric = VALID.REQD
            ' MaxCode rates Area as REQD and nothing else.
            Case ModelDataBase.AnalysisTypeType.MaxCode
                If Prop = MaterialProp.Area Then ValidityMatPropGeometric = VALID.REQD
            ' ElectroStatic2D rates only FirstGeometric, as REQD.
            Case ModelDataBase.AnalysisTypeType.ElectroStatic2D
                If Prop = MaterialProp.FirstGeometric Then ValidityMatPropGeometric = VALID.REQD
            ' PotentialFlow2D is rated the same as ElectroStatic2D and HelmholtzMembrane, with
            ' FirstGeometric REQD and everything else IGNORED.
            Case ModelDataBase.AnalysisTypeType.PotentialFlow2D
                If Prop = MaterialProp.FirstGeometric Then ValidityMatPropGeometric = VALID.REQD
        End Select


    End Function


End Class
