''' <summary>
''' Writes a fixed-column text report of solved finite element results to a file, choosing one
''' writer family from the model's analysis type in Write. Each family gets a file number from
''' FreeFile, opens the file in Output mode, prints a banner header, then walks nodes, elements,
''' load cases, time steps or modes, reading values from ModelData. The static and dynamic stress
''' writers share one nodal smoothing scheme: values at each element's local nodes are summed per
''' global node and divided by how many elements touch that node. Most numbers are rounded half up
''' to seven or six decimals before printing. The file number is passed to every helper, so the
''' helpers must run after the open and before the close.
''' </summary>
Friend Class OutFileWriter
	' This class has routines for writing ANSYS like output

    Public Shared Sub Write(ByVal model As ModelData, ByVal outFileName As String)
        'When in the beginning LisaFEM only could write Displacements and Stresses
        'it was ok. But to find error in the code, also make use of the code more
        'comfortable the form of this file should be unified to  a nice master file
        'from wich the rest of the code is separated.
        'These files will be stored in the FileManager directory as .out file,
        'with a TextBox to view them, they will be able to convert to ANSYS
        'format (1 integration point)...
        'This subroutine may be separated in a master subroutine with the main
        'results and some subroutines to give detailed analysistype specific
        'results, in this master file.

        Select Case model.AnalysisType
            ' Dispatch on the analysis type; each branch opens, fills and closes the output file
            ' itself. An analysis type not listed in any Case, such as BucklingBeam2D, matches
            ' nothing, so no file is opened or written at all.
            Case ModelDataBase.AnalysisTypeType.Static2D, ModelDataBase.AnalysisTypeType.Static3D, ModelDataBase.AnalysisTypeType.StaticAxi
                WriteStatic(model, outFileName)
            Case ModelDataBase.AnalysisTypeType.EigenBeam2D,
            ModelDataBase.AnalysisTypeType.Eigen2D,
            ModelDataBase.AnalysisTypeType.Eigen3D3,
            ModelDataBase.AnalysisTypeType.Eigen3D6,
            ModelDataBase.AnalysisTypeType.HelmholtzMembrane,
            ModelDataBase.AnalysisTypeType.HelmholtzAcoustic2D, ModelDataBase.AnalysisTypeType.HelmholtzAcoustic3D
                WriteModalVibration(model, outFileName)
            Case ModelDataBase.AnalysisTypeType.ModalBeam2D,
            ModelDataBase.AnalysisTypeType.Modal2D,
            ModelDataBase.AnalysisTypeType.Modal3D3,
            ModelDataBase.AnalysisTypeType.Modal3D6
                WriteModalResponse(model, outFileName)
            Case ModelDataBase.AnalysisTypeType.DynResp2D,
            ModelDataBase.AnalysisTypeType.DynResp3D,
            ModelDataBase.AnalysisTypeType.DynRespAxi
                WriteDynamicResponse(model, outFileName)
            Case ModelDataBase.AnalysisTypeType.NavierStokes2D, ModelDataBase.AnalysisTypeType.NavierStokesAxi
                WriteNavierStokes(model, outFileName)
            Case ModelDataBase.AnalysisTypeType.NonNewtonianVelocity,
            ModelDataBase.AnalysisTypeType.PotentialFlow2D,
            ModelDataBase.AnalysisTypeType.PotentialFlow3D,
            ModelDataBase.AnalysisTypeType.ThermalTransient3D,
            ModelDataBase.AnalysisTypeType.ThermalSteady3D,
            ModelDataBase.AnalysisTypeType.DCCurrent3D,
            ModelDataBase.AnalysisTypeType.ElectroStatic2D, ModelDataBase.AnalysisTypeType.ElectroStatic3D, ModelDataBase.AnalysisTypeType.MagnetoStatic2D
                WriteOneDof(model, outFileName)
        End Select


    End Sub

    ''' <summary>
    ''' Writes the transient dynamic response report. The equation count printed in the header is
    ''' DOFs per node times the global node count, for example 2 DOFs times 150 nodes gives 300.
    ''' </summary>
    Private Shared Sub WriteDynamicResponse(ByVal model As ModelData, ByVal OutFileName As String)
        'Open the Outfile...
        Dim GESDOF As Integer = model.GetDOFsPerNode * model.NNGESGlobal
        Dim OutFileNumber As Integer
        ' FreeFile returns an unused file number; OpenMode.Output creates the file or truncates an
        ' existing one, so any earlier report at this path is replaced.
        OutFileNumber = FreeFile()
        FileOpen(OutFileNumber, OutFileName, OpenMode.Output)
        Dim Istep As Integer
        DynamicResponseHeader(model, GESDOF, "", OutFileNumber)
        ' ExistingTimeSteps decides which steps appear and in what order. Step 0 is skipped by the
        ' test below, so a run that stored only step 0 produces a header and the CPU time line
        ' with no result blocks.
        For Each Istep In model.TimeSteps.ExistingTimeSteps
            If Istep > 0 Then
                ' Central difference output omits the acceleration and velocity tables; Newmark
                ' output prints all four nodal tables plus stresses. Within one step the reaction
                ' forces come first in both cases.
                If model.CentralDifference Then
                    DynamicResponseReactionForces(model, Istep, OutFileNumber)
                    DynamicResponseDisplacements(model, Istep, OutFileNumber)
                    DynamicResponseStresses(model, Istep, OutFileNumber)
                Else
                    DynamicResponseReactionForces(model, Istep, OutFileNumber)
                    DynamicResponseAccelerations(model, Istep, OutFileNumber)
                    DynamicResponseVelocities(model, Istep, OutFileNumber)
                    DynamicResponseDisplacements(model, Istep, OutFileNumber)
                    DynamicResponseStresses(model, Istep, OutFileNumber)
                End If
            End If
        Next Istep
        PrintLine(OutFileNumber, "")
        ' CPU time is the difference between the solver's recorded end and start times, printed in
        ' seconds as a Double, for example 2.5 for two and a half seconds.
        PrintLine(OutFileNumber, "CPU-time = " & model.SolveStats.EndTime.Subtract(model.SolveStats.StartTime).TotalSeconds)
        FileClose(OutFileNumber)
    End Sub

    ''' <summary>
    ''' Prints the banner for the dynamic report. TITLE is printed as given and the caller passes an
    ''' empty string, so that line stays blank; the file name line is written without a name. The
    ''' solver line reflects the CentralDifference flag on the model.
    ''' </summary>
    Private Shared Sub DynamicResponseHeader(ByVal Model As ModelData, ByRef GESDOF As Integer, ByRef TITLE As String, ByVal OutFileNumber As Integer)
        PrintLine(OutFileNumber, "*****************************************************************")
        PrintLine(OutFileNumber, "*                                                               *")
        PrintLine(OutFileNumber, "*                 L I S A   DYNA (linear)                       *")
        PrintLine(OutFileNumber, "*                                                               *")
        PrintLine(OutFileNumber, "*              Linear Static Analysis System                    *")
        PrintLine(OutFileNumber, "*                                                               *")
        PrintLine(OutFileNumber, "*           > >      Analysis-results        < <                *")
        PrintLine(OutFileNumber, "*                                                               *")
        PrintLine(OutFileNumber, "*****************************************************************")
        PrintLine(OutFileNumber, "* FEM-Analysis-software                                         *")
        PrintLine(OutFileNumber, "*****************************************************************")
        PrintLine(OutFileNumber, "")
        PrintLine(OutFileNumber, TITLE)
        PrintLine(OutFileNumber, "")
        PrintLine(OutFileNumber, "Name of file:   ")
        PrintLine(OutFileNumber, "Date:           " & DateString)
        PrintLine(OutFileNumber, "Time:           " & TimeString)
        PrintLine(OutFileNumber, "Solver:")
        If Model.CentralDifference Then
            PrintLine(OutFileNumber, "            * Central difference method")
        Else
            PrintLine(OutFileNumber, "            * Newmark")
        End If
        ' GESDOF is only read here; it is taken ByRef but never changed.
        PrintLine(OutFileNumber, "Number of equations        :" & CStr(GESDOF))

        PrintLine(OutFileNumber, "Bandwidth                  : 0")
        PrintLine(OutFileNumber, "")
    End Sub

    ''' <summary>
    ''' Writes one time step's nodal accelerations as a table: the node number, then the X and Y
    ''' components at columns 17 and 34, plus Z at column 51 for 3D. Only the three DynResp types
    ''' reach this method, so header is set by one of the Cases.
    ''' </summary>
    Private Shared Sub DynamicResponseAccelerations(ByVal Model As ModelData, ByRef incrnumb As Integer, ByVal OutFileNumber As Integer)
        Dim header As String
        PrintLine(OutFileNumber, "Time Step: " & incrnumb)
        PrintLine(OutFileNumber, "")
        PrintLine(OutFileNumber, "Nodal Accelerations:")
        PrintLine(OutFileNumber, "")
        Select Case Model.AnalysisType
            Case ModelDataBase.AnalysisTypeType.DynResp2D
                'Write the header lines.....
                header = "Node           x-dir             y-dir"
            Case ModelDataBase.AnalysisTypeType.DynResp3D
                header = "Node           x-dir             y-dir           z-dir"
            Case ModelDataBase.AnalysisTypeType.DynRespAxi
                header = "Node           x-dir             y-dir"
        End Select
        PrintLine(OutFileNumber, header)
        PrintLine(OutFileNumber, "")
        Dim NodeIndex As Integer
        For NodeIndex = 1 To Model.NNGESGlobal
            ' Print without a trailing separator keeps the cursor on the same line, so the
            ' following TAB calls position the components on the node's row; PrintLine with an
            ' empty string then ends the row.
            Print(OutFileNumber, NodeIndex)
            'Write the acceleration components of the nodes
            Select Case Model.AnalysisType
                Case ModelDataBase.AnalysisTypeType.DynResp2D, ModelDataBase.AnalysisTypeType.DynRespAxi

                    ' Rounds half up to seven decimals: 0.123456789 times 1e7 is 1234567.89, plus
                    ' 0.5 is 1234568.39, Int gives 1234568, divided back gives 0.1234568. Int
                    ' floors toward negative infinity, so -0.00000004 becomes -0.4 plus 0.5, Int
                    ' 0, printed as 0. Str adds a leading space for non-negative values.
                    Print(OutFileNumber, TAB(17), Str(Int(Model.TimeSteps(incrnumb, FieldValueType.AccelerationX, NodeIndex) * 10000000.0# + 0.5) / 10000000.0#))
                    Print(OutFileNumber, TAB(34), Str(Int(Model.TimeSteps(incrnumb, FieldValueType.AccelerationY, NodeIndex) * 10000000.0# + 0.5) / 10000000.0#))
                Case ModelDataBase.AnalysisTypeType.DynResp3D

                    Print(OutFileNumber, TAB(17), Str(Int(Model.TimeSteps(incrnumb, FieldValueType.AccelerationX, NodeIndex) * 10000000.0# + 0.5) / 10000000.0#))
                    Print(OutFileNumber, TAB(34), Str(Int(Model.TimeSteps(incrnumb, FieldValueType.AccelerationY, NodeIndex) * 10000000.0# + 0.5) / 10000000.0#))
                    Print(OutFileNumber, TAB(51), Str(Int(Model.TimeSteps(incrnumb, FieldValueType.AccelerationZ, NodeIndex) * 10000000.0# + 0.5) / 10000000.0#))
            End Select
            PrintLine(OutFileNumber, "")
        Next NodeIndex
        PrintLine(OutFileNumber, "")
    End Sub

    ''' <summary>
    ''' Writes one time step's nodal displacements in the same column layout and rounding as the
    ''' acceleration table. It runs for both solver choices, after accelerations and velocities when
    ''' Newmark is used.
    ''' </summary>
    Private Shared Sub DynamicResponseDisplacements(ByVal Model As ModelData, ByRef incrnumb As Integer, ByVal OutFileNumber As Integer)

        Dim header As String
        PrintLine(OutFileNumber, "Time Step: " & incrnumb)
        PrintLine(OutFileNumber, "")

        PrintLine(OutFileNumber, "Nodal Displacements:")

        PrintLine(OutFileNumber, "")
        Select Case Model.AnalysisType
            Case ModelDataBase.AnalysisTypeType.DynResp2D
                header = "Node           x-dir             y-dir"
            Case ModelDataBase.AnalysisTypeType.DynResp3D
                header = "Node           x-dir             y-dir           z-dir"
            Case ModelDataBase.AnalysisTypeType.DynRespAxi
                header = "Node           x-dir             y-dir"
        End Select
        PrintLine(OutFileNumber, header)
        PrintLine(OutFileNumber, "")
        Dim NodeIndex As Integer
        ' Node numbers run from 1 to NNGESGlobal; TimeSteps is indexed by step, field kind and
        ' node, so a step missing from storage depends on TimeSteps' own behaviour.
        For NodeIndex = 1 To Model.NNGESGlobal
            Print(OutFileNumber, NodeIndex)
            Select Case Model.AnalysisType
                Case ModelDataBase.AnalysisTypeType.DynResp2D, ModelDataBase.AnalysisTypeType.DynRespAxi

                    Print(OutFileNumber, TAB(17), Str(Int(Model.TimeSteps(incrnumb, FieldValueType.DisplacementX, NodeIndex) * 10000000.0# + 0.5) / 10000000.0#))
                    Print(OutFileNumber, TAB(34), Str(Int(Model.TimeSteps(incrnumb, FieldValueType.DisplacementY, NodeIndex) * 10000000.0# + 0.5) / 10000000.0#))
                Case ModelDataBase.AnalysisTypeType.DynResp3D

                    Print(OutFileNumber, TAB(17), Str(Int(Model.TimeSteps(incrnumb, FieldValueType.DisplacementX, NodeIndex) * 10000000.0# + 0.5) / 10000000.0#))
                    Print(OutFileNumber, TAB(34), Str(Int(Model.TimeSteps(incrnumb, FieldValueType.DisplacementY, NodeIndex) * 10000000.0# + 0.5) / 10000000.0#))
                    Print(OutFileNumber, TAB(51), Str(Int(Model.TimeSteps(incrnumb, FieldValueType.DisplacementZ, NodeIndex) * 10000000.0# + 0.5) / 10000000.0#))

            End Select
            PrintLine(OutFileNumber, "")
        Next NodeIndex
        PrintLine(OutFileNumber, "")
    End Sub

    ''' <summary>
    ''' Lists the nonzero reaction components of one time step. DOF column 1, 2 and 3 are the X, Y
    ''' and Z forces; a component exactly equal to 0 is not printed, so free nodes leave no rows.
    ''' </summary>
    Private Shared Sub DynamicResponseReactionForces(ByVal Model As ModelData, ByRef ISTEP As Integer, ByVal OutFileNumber As Integer)

        PrintLine(OutFileNumber, "")
        PrintLine(OutFileNumber, "Load Reactions for Timestep " & ISTEP)
        PrintLine(OutFileNumber, "")
        PrintLine(OutFileNumber, "       NODE          DOF          FORCE")
        Dim FORCE As Double
        Dim NodeIndex As Integer
        For NodeIndex = 1 To Model.NNGESGlobal
            FORCE = Model.TimeSteps.ReactionForce(ISTEP, NodeIndex, PointLoadType.ForceX)
            ' TAB(7), TAB(21) and TAB(34) put the node, DOF number and force at fixed columns; Str
            ' prints the force unrounded.
            If FORCE <> 0 Then PrintLine(OutFileNumber, TAB(7), NodeIndex, TAB(21), "1", TAB(34), Str(FORCE))
            FORCE = Model.TimeSteps.ReactionForce(ISTEP, NodeIndex, PointLoadType.ForceY)
            If FORCE <> 0 Then PrintLine(OutFileNumber, TAB(7), NodeIndex, TAB(21), "2", TAB(34), Str(FORCE))
            FORCE = Model.TimeSteps.ReactionForce(ISTEP, NodeIndex, PointLoadType.ForceZ)
            If FORCE <> 0 Then PrintLine(OutFileNumber, TAB(7), NodeIndex, TAB(21), "3", TAB(34), Str(FORCE))
        Next NodeIndex
        PrintLine(OutFileNumber, "")
    End Sub

    ''' <summary>
    ''' Writes bar forces for two-node non-spring elements, then nodal stresses smoothed over the
    ''' elements that share each node. ELEMENTNT holds one row per global node and up to seven
    ''' stress columns; SIGMAP counts how many element corners land on each node and serves as the
    ''' divisor.
    ''' </summary>
    Private Shared Sub DynamicResponseStresses(ByVal Model As ModelData, ByRef incrnumb As Integer, ByVal OutFileNumber As Integer)
        Dim ELEMENTNT(Model.NNGESGlobal, 7) As Double

        Dim SIGMAAP As String
        Dim KMAX As Integer
        Dim SIGMA As String
        Dim SIGMAP(Model.NNGESGlobal) As Integer
        ' FieldArray maps each output column, from 1 to KMAX, to the field kind read from the
        ' elements; a 0 entry makes that column print zeros.
        Dim FieldArray(7) As FieldValueType

        Dim SIGTMP As Double

        'Write the Bar-stresses
        For IE = 1 To Model.NEGESGlobal
            ' EType is used throughout as the number of local nodes of an element, so a value of 2
            ' selects two-node bar elements here.
            Dim element As ElementWrapper = Model.element(IE)
            Dim material As MaterialWrapper = element.Material
            If element.EType = 2 And material.MechanicalType <> MechanicalPropertiesType.Spring Then
                Select Case Model.AnalysisType
                    Case ModelDataBase.AnalysisTypeType.DynResp2D
                        PrintLine(OutFileNumber, "Element :   " & CStr(IE))
                        ' The tensile force is the longitudinal stress at local node 1 times the
                        ' section area from CalcArea1, for example 50 times an area of 0.02 gives
                        ' 1.
                        PrintLine(OutFileNumber, "Tensile force  =  " & Model.TimeSteps.ElementFieldValue(incrnumb, FieldValueType.StressLongitudinalUserDefined, IE, 1) * material.CalcArea1)
                        PrintLine(OutFileNumber, "Tensile stress =  " & Str(Model.TimeSteps.ElementFieldValue(incrnumb, FieldValueType.StressLongitudinalUserDefined, IE, 1)))
                        PrintLine(OutFileNumber, " ")
                    Case ModelDataBase.AnalysisTypeType.DynResp3D
                        PrintLine(OutFileNumber, "Element :   " & (IE))
                        ' The 3D path converts the stress to text and back to Double before
                        ' multiplying; the printed stress is not rounded in either branch.
                        PrintLine(OutFileNumber, "     Tensile force  =  " & CStr(CDbl(CStr(Model.TimeSteps.ElementFieldValue(incrnumb, FieldValueType.StressLongitudinalUserDefined, IE, 1))) * material.CalcArea1))
                        PrintLine(OutFileNumber, "     Tensile stress =  " & CStr(Model.TimeSteps.ElementFieldValue(incrnumb, FieldValueType.StressLongitudinalUserDefined, IE, 1)))
                        PrintLine(OutFileNumber, " ")
                End Select
            End If
        Next IE
        PrintLine(OutFileNumber, "")
        PrintLine(OutFileNumber, "Nodal stresses")
        PrintLine(OutFileNumber, "")
        Select Case Model.AnalysisType
            Case ModelDataBase.AnalysisTypeType.DynResp2D
                SIGMA = "Node           Stress-XX         Stress-YY       Stress-XY       Normal         Tresca         v.Mises"
                KMAX = 6
                FieldArray(1) = FieldValueType.StressXX
                FieldArray(2) = FieldValueType.StressYY
                FieldArray(3) = FieldValueType.StressXY
                ' Column 4, headed Normal, has no field kind for DynResp2D, so the averaging loop
                ' adds 0.0 for it and the column prints 0.
                FieldArray(4) = 0
                FieldArray(5) = FieldValueType.StressTresca
                FieldArray(6) = FieldValueType.StressVonMises
            Case ModelDataBase.AnalysisTypeType.DynRespAxi
                ' For the axisymmetric layout the XX, YY and XY fields are printed under the RR,
                ' ZZ and RZ headings, and StressZZ fills the S-NN column.
                SIGMA = "Node               S-RR           S-ZZ          S-RZ           S-NN           Angle         v.Mises"
                KMAX = 6
                FieldArray(1) = FieldValueType.StressXX
                FieldArray(2) = FieldValueType.StressYY
                FieldArray(3) = FieldValueType.StressXY
                FieldArray(4) = FieldValueType.StressZZ
                FieldArray(5) = FieldValueType.Angle
                FieldArray(6) = FieldValueType.StressVonMises
            Case ModelDataBase.AnalysisTypeType.DynResp3D
                SIGMA = "Node           Stress-XX         Stress-YY       Stress-ZZ       Stress-XY      Stress-YZ      Stress-ZX         v.Mises"
                KMAX = 7
                FieldArray(1) = FieldValueType.StressXX
                FieldArray(2) = FieldValueType.StressYY
                FieldArray(3) = FieldValueType.StressZZ
                FieldArray(4) = FieldValueType.StressXY
                FieldArray(5) = FieldValueType.StressYZ
                FieldArray(6) = FieldValueType.StressZX
                FieldArray(7) = FieldValueType.StressVonMises
        End Select

        ' Counts element incidences per global node: a node shared by four quadrilaterals ends
        ' with SIGMAP equal to 4. A node referenced by no element keeps 0 and is not divided
        ' later.
        For j = 1 To Model.NEGESGlobal
            Dim element As ElementWrapper = Model.element(j)
            For jj = 1 To element.EType
                SIGMAP(element(jj)) = SIGMAP(element(jj)) + 1
            Next jj
        Next j


        'loop over nodal values
        For I = 1 To KMAX 'the number of nodal values X
            ' For one output column, adds each element's value at each of its local nodes into the
            ' global node row given by element(jj).
            For j = 1 To Model.NEGESGlobal
                Dim element As ElementWrapper = Model.element(j)
                For jj = 1 To element.EType

                    If FieldArray(I) <> 0 Then

                        SIGTMP = Model.TimeSteps.ElementFieldValue(incrnumb, FieldArray(I), j, jj)
                    Else
                        SIGTMP = 0.0#
                    End If
                    ' Values equal to this exact constant are not added to the sum; the count in
                    ' SIGMAP is not reduced for them.
                    If SIGTMP <> 1.0633823966279327E+37 Then
                        ELEMENTNT(element(jj), I) = ELEMENTNT(element(jj), I) + SIGTMP
                    End If
                Next jj
            Next j
            ' Turns the sums into averages: two elements giving 10 and 20 at a shared node produce
            ' 30 divided by 2, which is 15.
            For j = 1 To Model.NNGESGlobal
                If SIGMAP(j) > 0 Then
                    ELEMENTNT(j, I) = ELEMENTNT(j, I) / SIGMAP(j)
                End If
            Next j
        Next I

        PrintLine(OutFileNumber, SIGMA)
        For I = 1 To Model.NNGESGlobal
            ' SPC pads so the first value starts at a fixed position; Str(I) includes a leading
            ' space, so node 5 has length 2 and gets 12 spaces.
            Print(OutFileNumber, I, SPC(14 - Len(Str(I))))
            For k = 1 To KMAX
                ' Rounds half up to six decimals, one fewer than the displacement tables; each
                ' value is then right-aligned in a field by padding with 15 minus its text length
                ' spaces.
                SIGTMP = Int(ELEMENTNT(I, k) * 1000000.0# + 0.5) / 1000000.0#
                SIGMAAP = Str(SIGTMP)
                Print(OutFileNumber, SPC(14 - Len(SIGMAAP) + 1), SIGMAAP)
            Next k
            PrintLine(OutFileNumber, "")
        Next I

    End Sub

    ''' <summary>
    ''' Writes one time step's nodal velocities, same layout and rounding as the acceleration and
    ''' displacement tables; only the Newmark branch calls it.
    ''' </summary>
    Private Shared Sub DynamicResponseVelocities(ByVal Model As ModelData, ByRef incrnumb As Integer, ByVal OutFileNumber As Integer)

        Dim header As String
        PrintLine(OutFileNumber, "Time Step: " & incrnumb)
        PrintLine(OutFileNumber, "")
        PrintLine(OutFileNumber, "Nodal Velocities:")

        PrintLine(OutFileNumber, "")

        Select Case Model.AnalysisType
            Case ModelDataBase.AnalysisTypeType.DynResp2D
                header = "Node           x-dir             y-dir"
            Case ModelDataBase.AnalysisTypeType.DynResp3D
                header = "Node           x-dir             y-dir           z-dir"
            Case ModelDataBase.AnalysisTypeType.DynRespAxi
                header = "Node           x-dir             y-dir"
        End Select
        PrintLine(OutFileNumber, header)
        PrintLine(OutFileNumber, "")
        Dim NodeIndex As Integer
        For NodeIndex = 1 To Model.NNGESGlobal
            Print(OutFileNumber, NodeIndex)
            Select Case Model.AnalysisType
                Case ModelDataBase.AnalysisTypeType.DynResp2D, ModelDataBase.AnalysisTypeType.DynRespAxi

                    Print(OutFileNumber, TAB(17), Str(Int(Model.TimeSteps(incrnumb, FieldValueType.VelocityX, NodeIndex) * 10000000.0# + 0.5) / 10000000.0#))
                    Print(OutFileNumber, TAB(34), Str(Int(Model.TimeSteps(incrnumb, FieldValueType.VelocityY, NodeIndex) * 10000000.0# + 0.5) / 10000000.0#))
                Case ModelDataBase.AnalysisTypeType.DynResp3D

                    Print(OutFileNumber, TAB(17), Str(Int(Model.TimeSteps(incrnumb, FieldValueType.VelocityX, NodeIndex) * 10000000.0# + 0.5) / 10000000.0#))
                    Print(OutFileNumber, TAB(34), Str(Int(Model.TimeSteps(incrnumb, FieldValueType.VelocityY, NodeIndex) * 10000000.0# + 0.5) / 10000000.0#))
                    Print(OutFileNumber, TAB(51), Str(Int(Model.TimeSteps(incrnumb, FieldValueType.VelocityZ, NodeIndex) * 10000000.0# + 0.5) / 10000000.0#))

            End Select
            PrintLine(OutFileNumber, "")
        Next NodeIndex
        PrintLine(OutFileNumber, "")
    End Sub

    ''' <summary>
    ''' Writes the static report: header and material data, total volume, reaction forces for all
    ''' load cases, then for each load case the displacements, element results and averaged nodal
    ''' stresses, then the CPU time, and closes the file.
    ''' </summary>
    Private Shared Sub WriteStatic(ByVal model As ModelData, ByVal outFileName As String)

        Dim LCname As String
        'LCname the name of the ith loadcase
        Dim outFileNum As Integer
        Dim displ As String

        ' StaticStartOutFile opens the file and returns its number in outFileNum, and fills displ
        ' with the displacement table heading; both are ByRef, so nothing can be written before
        ' this call.
        StaticStartOutFile(model, outFileNum, outFileName, model.GetDOFsPerNode, displ)

        '--------------------------------------------------------
        Dim volTot As Double = 0.0#
        ' Total model volume is the plain sum of ElementVolume over elements 1 to NEGESGlobal,
        ' including springs and bars.
        For j = 1 To model.NEGESGlobal
            volTot = volTot + model.ElementVolume(j)
        Next j
        PrintLine(outFileNum, "Volume                     :" & Str(volTot))

        PrintLine(outFileNum, "")

        ' Reaction forces for every load case are printed once here, before any per-load-case
        ' block.
        StaticReactionForces(model, outFileNum)

        '*********************************
        Dim JSTEP As Integer
        ' NSTEPGlobal can exceed the number of named load cases; such steps get an empty name, and
        ' an empty name makes the helpers read the model's current field values instead of a
        ' stored load case.
        For JSTEP = 1 To model.NSTEPGlobal
            'write number of loadcase

            If JSTEP > model.LoadCases.Count Then
                LCname = ""
            Else
                LCname = model.LoadCases.NameFromNumber(JSTEP)
            End If

            ' Displacements come first in each load case block, then element results, then the
            ' nodal stress table.
            StaticDisplacements(model, outFileNum, LCname, JSTEP, displ)
            'PRINT THE ELEMENT STRESSES
            Dim NelemIndex As Integer
            For NelemIndex = 1 To model.NEGESGlobal
                ' The empty-name test picks the reader that uses model.FieldValues; otherwise
                ' values come from LoadCases under that name.
                If LCname = "" Then
                    StaticElementStressNoLC(model, NelemIndex, outFileNum, model.element(NelemIndex).Material)
                Else
                    StaticElementStress(model, NelemIndex, outFileNum, LCname, model.element(NelemIndex).Material)
                End If
            Next NelemIndex


            StaticStress(model, outFileNum, LCname)

            PrintLine(outFileNum, "")
        Next JSTEP
        ' The CPU time line follows the last load case block, after which the handle opened in
        ' StaticStartOutFile is closed.
        PrintLine(outFileNum, "CPU-time = " & model.SolveStats.EndTime.Subtract(model.SolveStats.StartTime).TotalSeconds)
        FileClose(outFileNum)
        '-----------------------------------------------------------------------------------------------------------
    End Sub

    ''' <summary>
    ''' Opens the static output file, writes laminate material data for each element, builds the
    ''' displacement heading and prints the banner. Material documentation is written before the
    ''' banner, so laminate data appears at the very top of the file.
    ''' </summary>
    Private Shared Sub StaticStartOutFile(ByVal Model As ModelData, ByRef OutFileNum As Integer, ByVal OutFileName As String, ByVal NDFN As Integer, ByRef DISPL As String)
        'NDFN = number of degrees of freedom for each node
        Dim INB As Integer
        'INB = Count of index for the local array DISPL

        'START TO TEXT FILE
        OutFileNum = FreeFile()
        FileOpen(OutFileNum, OutFileName, OpenMode.Output)
        'Write the material documentation of each element
        For IE = 1 To Model.NEGESGlobal
            ' StaticHooke writes nothing for non-laminate materials, so for those elements this
            ' loop adds no lines.
            StaticHooke(Model.element(IE), IE, OutFileNum, Model.element(IE).Material)
        Next IE



        'write VERTKOPJE
        DISPL = "Node           "
        ' Each DOF label is 18 characters wide, so the heading lines up with TAB(17), TAB(34) and
        ' so on in StaticDisplacements; for Static3D with 6 DOFs the heading holds six labels.
        For INB = 1 To NDFN
            DISPL = DISPL & StaticGetDisplName(Model, INB)
        Next INB
        PrintLine(OutFileNum, "*****************************************************************")
        PrintLine(OutFileNum, "*                                                               *")
        PrintLine(OutFileNum, "*                         L I S A                               *")
        PrintLine(OutFileNum, "*                                                               *")
        PrintLine(OutFileNum, "*              Linear Static Analysis System                    *")
        PrintLine(OutFileNum, "*                                                               *")
        PrintLine(OutFileNum, "*           > >      Analysis-results        < <                *")
        PrintLine(OutFileNum, "*                                                               *")
        PrintLine(OutFileNum, "*****************************************************************")
        PrintLine(OutFileNum, "* FEM-Analysis-software                                         *")
        PrintLine(OutFileNum, "*****************************************************************")
        PrintLine(OutFileNum, "")
        PrintLine(OutFileNum, "")
        PrintLine(OutFileNum, "")

        ' The file name comes from the project's save file name rather than from OutFileName.
        PrintLine(OutFileNum, "Name of file:  " & CommonCode.Project.SaveFileName)
        PrintLine(OutFileNum, "Date:          " & DateString)
        PrintLine(OutFileNum, "time:          " & TimeString)
        PrintLine(OutFileNum, "Solver:")
        PrintLine(OutFileNum, "            * PARDISO")
        ' Equation count is DOFs per node times nodes: 3 DOFs on 200 nodes prints 600.
        PrintLine(OutFileNum, "Number of equations        :" & CStr(NDFN * Model.NNGESGlobal))
        PrintLine(OutFileNum, "Bandwidth                  :")
        PrintLine(OutFileNum, "Number of loadcases        :" & CStr(Model.NSTEPGlobal))
        PrintLine(OutFileNum, "Number of increments       : 0")
    End Sub

    ''' <summary>
    ''' Maps a DOF index to its 18-character column label. Static2D and StaticAxi share one set of
    ''' labels and Static3D has six; an index outside the known range, or another analysis type,
    ''' returns an empty string.
    ''' </summary>
    Private Shared Function StaticGetDisplName(ByRef Model As ModelData, ByRef DisplNum As Integer) As String
        Dim s As String = ""
        Select Case Model.AnalysisType
            Case ModelDataBase.AnalysisTypeType.Static2D, ModelDataBase.AnalysisTypeType.StaticAxi
                If DisplNum = 1 Then s = "Displ in X        "
                If DisplNum = 2 Then s = "Displ in Y        "
                If DisplNum = 3 Then s = "Z-Rotation        "
            Case ModelDataBase.AnalysisTypeType.Static3D
                If DisplNum = 1 Then s = "Displ in X        "
                If DisplNum = 2 Then s = "Displ in Y        "
                If DisplNum = 3 Then s = "Displ in Z        "
                If DisplNum = 4 Then s = "X-Rotation        "
                If DisplNum = 5 Then s = "Y-Rotation        "
                If DisplNum = 6 Then s = "Z-Rotation        "
        End Select
        Return s
    End Function

    ''' <summary>
    ''' Writes one load case's nodal displacement table. The empty-name branch reads the model's
    ''' current nodal values; the other reads the named load case. ConvertDOFToFieldValue turns the
    ''' DOF index into the field kind to read.
    ''' </summary>
    Private Shared Sub StaticDisplacements(ByVal model As ModelData, ByVal outFileNum As Integer, ByVal loadCaseName As String, ByVal loadCaseNo As Integer, ByVal DISPL As String)
        PrintLine(outFileNum, "Loadcase: " & loadCaseNo)
        PrintLine(outFileNum, "")
        PrintLine(outFileNum, DISPL)
        PrintLine(outFileNum, "")
        Dim INODE As Integer
        Dim INDF As Integer
        For INODE = 1 To model.NNGESGlobal

            Print(outFileNum, INODE)

            For INDF = 1 To model.GetDOFsPerNode
                If loadCaseName = "" Then
                    ' TAB(INDF * 17) places DOF 1 at column 17, DOF 2 at 34, DOF 3 at 51, up to
                    ' column 102 for DOF 6, matching the 18-character heading labels.
                    Print(outFileNum, TAB(INDF * 17), Str(Int(model.NodeFieldValue(model.ConvertDOFToFieldValue(INDF), INODE) * 10000000.0# + 0.5) / 10000000.0#))
                Else
                    Print(outFileNum, TAB(INDF * 17), Str(Int(model.LoadCases.NodeFieldValue(loadCaseName, model.ConvertDOFToFieldValue(INDF), INODE) * 10000000.0# + 0.5) / 10000000.0#))
                End If

            Next INDF
            PrintLine(outFileNum, "")
        Next INODE
        PrintLine(outFileNum, "")
    End Sub

    ''' <summary>
    ''' Writes per-element results for a named load case. In 2D and axisymmetric models, non-spring
    ''' two-node elements are printed as trusses or beams and flat elements print nothing; in 3D,
    ''' volume elements print principal stress data per local node, and the other elements follow
    ''' the same truss and beam rules except TRI3.
    ''' </summary>
    Private Shared Sub StaticElementStress(ByRef Model As ModelData, ByRef elemID As Integer, ByVal OutFileNum As Integer, ByVal LCname As String, ByVal material As MaterialWrapper)
        Dim element As ElementWrapper = Model.element(elemID)
        Dim SIGXX, SIGYY, SIGZZ, SIGXY, SIGXZ, SIGYZ, PSTR1, PSTR2, PSTR3, NRX1, NRY1, NRZ1, NRX2, NRY2, NRZ2, NRX3, NRY3, NRZ3, SIJ3, J2, J3 As Double
        Dim IE As Integer
        'THE ELEMENT STRESSES
        Select Case Model.AnalysisType
            Case ModelDataBase.AnalysisTypeType.Static2D, ModelDataBase.AnalysisTypeType.StaticAxi
                'Put the elementstresses in the outputfile

                If material.MechanicalType <> MechanicalPropertiesType.Spring Then
                    ' Flat elements take this empty branch, so they appear only in the averaged
                    ' nodal stress table.
                    If element.IsFlat Then
                        'Nothing is written for flat elements
                    ElseIf element.Shape = ShapeType.LINE2 Then
                        ' Trusses print one force and one stress, both read at local node 1 and
                        ' not rounded.
                        If element.Truss = True Then
                            PrintLine(OutFileNum, "Element :   " & elemID)
                            PrintLine(OutFileNum, "     Longitudinal force  =  " & Str(Model.LoadCases.ElementFieldValue(LCname, FieldValueType.ForceTensile, elemID, 1)))
                            PrintLine(OutFileNum, "     Longitudinal stress =  " & Str(Model.LoadCases.ElementFieldValue(LCname, FieldValueType.StressLongitudinalUserDefined, elemID, 1)))
                            PrintLine(OutFileNum, " ")
                        Else 'We have a beam element


                            PrintLine(OutFileNum, "")
                            PrintLine(OutFileNum, "Local element loads:  " & elemID)
                            PrintLine(OutFileNum, "")

                            'First node
                            PrintLine(OutFileNum, "local node 1:      Longitudinal force     = " & Str(Int(-Model.LoadCases.ElementFieldValue(LCname, FieldValueType.ForceTensile, elemID, 1) * 10000000.0# + 0.5) / 10000000.0#))
                            ' At local node 1 the axial and shear forces are printed with their
                            ' sign flipped while the bending moment keeps its sign; at node 2 it
                            ' is the reverse for the moment. A stored node-1 axial force of -12 is
                            ' printed as 12.
                            PrintLine(OutFileNum, "                   Shear force            = " & Str(Int(-Model.LoadCases.ElementFieldValue(LCname, FieldValueType.ForceShearLocalY, elemID, 1) * 10000000.0# + 0.5) / 10000000.0#))
                            PrintLine(OutFileNum, "                   Bending moment MBz     = " & Str(Int(Model.LoadCases.ElementFieldValue(LCname, FieldValueType.BendingMomentLocalZ, elemID, 1) * 10000000.0# + 0.5) / 10000000.0#))
                            ' A uniform general section prints only the user-defined stress point;
                            ' other sections also print points 1 and 2 before it.
                            Select Case element.Material.GeometricType
                                Case GeometricPropertiesType.UniformGeneralSection
                                    PrintLine(OutFileNum, " Normal Stress:    User defined point     = " & Str(Int(Model.LoadCases.ElementFieldValue(LCname, FieldValueType.StressLongitudinalUserDefined, elemID, 1) * 10000000.0# + 0.5) / 10000000.0#))

                                Case Else
                                    PrintLine(OutFileNum, " Normal Stress:    Point 1                = " & Str(Int(Model.LoadCases.ElementFieldValue(LCname, FieldValueType.StressLongitudinalPoint1, elemID, 1) * 10000000.0# + 0.5) / 10000000.0#))
                                    PrintLine(OutFileNum, "                   Point 2                = " & Str(Int(Model.LoadCases.ElementFieldValue(LCname, FieldValueType.StressLongitudinalPoint2, elemID, 1) * 10000000.0# + 0.5) / 10000000.0#))
                                    PrintLine(OutFileNum, "                   User defined point     = " & Str(Int(Model.LoadCases.ElementFieldValue(LCname, FieldValueType.StressLongitudinalUserDefined, elemID, 1) * 10000000.0# + 0.5) / 10000000.0#))
                            End Select

                            PrintLine(OutFileNum, "")
                            'Second node
                            PrintLine(OutFileNum, "local node 2:      Longitudinal force     = " & Str(Int(Model.LoadCases.ElementFieldValue(LCname, FieldValueType.ForceTensile, elemID, 2) * 10000000.0# + 0.5) / 10000000.0#))
                            PrintLine(OutFileNum, "                   Shear force            = " & Str(Int(Model.LoadCases.ElementFieldValue(LCname, FieldValueType.ForceShearLocalY, elemID, 2) * 10000000.0# + 0.5) / 10000000.0#))
                            ' The node-2 bending moment is negated, the opposite of node 1, so
                            ' both ends print in one sign convention.
                            PrintLine(OutFileNum, "                   Bending moment MBz     = " & Str(Int(-Model.LoadCases.ElementFieldValue(LCname, FieldValueType.BendingMomentLocalZ, elemID, 2) * 10000000.0# + 0.5) / 10000000.0#))

                            Select Case element.Material.GeometricType
                                Case GeometricPropertiesType.UniformGeneralSection
                                    PrintLine(OutFileNum, " Normal Stress:    User defined point     = " & Str(Int(Model.LoadCases.ElementFieldValue(LCname, FieldValueType.StressLongitudinalUserDefined, elemID, 2) * 10000000.0# + 0.5) / 10000000.0#))
                                Case Else

                                    PrintLine(OutFileNum, " Normal Stress:    Point 1                = " & Str(Int(Model.LoadCases.ElementFieldValue(LCname, FieldValueType.StressLongitudinalPoint1, elemID, 2) * 10000000.0# + 0.5) / 10000000.0#))
                                    PrintLine(OutFileNum, "                   Point 2                = " & Str(Int(Model.LoadCases.ElementFieldValue(LCname, FieldValueType.StressLongitudinalPoint2, elemID, 2) * 10000000.0# + 0.5) / 10000000.0#))
                                    PrintLine(OutFileNum, "                   User defined point     = " & Str(Int(Model.LoadCases.ElementFieldValue(LCname, FieldValueType.StressLongitudinalUserDefined, elemID, 2) * 10000000.0# + 0.5) / 10000000.0#))
                            End Select

                            PrintLine(OutFileNum, "")

                        End If
                    End If
                End If

            Case ModelDataBase.AnalysisTypeType.Static3D
                ' For volume elements every local node, 1 to EType, gets its own principal stress
                ' block; an eight-node brick prints eight blocks.
                If element.IsVolume = True Then
                    For IE = 1 To element.EType
                        SIGXX = Model.LoadCases.ElementFieldValue(LCname, FieldValueType.StressXX, elemID, IE)
                        SIGYY = Model.LoadCases.ElementFieldValue(LCname, FieldValueType.StressYY, elemID, IE)
                        SIGZZ = Model.LoadCases.ElementFieldValue(LCname, FieldValueType.StressZZ, elemID, IE)
                        SIGXY = Model.LoadCases.ElementFieldValue(LCname, FieldValueType.StressXY, elemID, IE)
                        SIGYZ = Model.LoadCases.ElementFieldValue(LCname, FieldValueType.StressYZ, elemID, IE)
                        SIGXZ = Model.LoadCases.ElementFieldValue(LCname, FieldValueType.StressZX, elemID, IE)

                        ' The six stress components are passed as XX, YY, ZZ, then XZ, XY, YZ to
                        ' match the parameter order of StaticPrincStress3D. Only the invariants
                        ' and the direction vectors are printed below.
                        StaticPrincStress3D(SIGXX, SIGYY, SIGZZ, SIGXZ, SIGXY, SIGYZ, PSTR1, PSTR2, PSTR3, NRX1, NRY1, NRZ1, NRX2, NRY2, NRZ2, NRX3, NRY3, NRZ3, SIJ3, J2, J3)
                        PrintLine(OutFileNum, "")
                        PrintLine(OutFileNum, "Principal stresses in element " & elemID & " local node " & IE)
                        ' SIJ3 receives the first invariant, the trace of the stress tensor, and
                        ' is printed under the J1 label.
                        PrintLine(OutFileNum, ("Stress invariants: J1=" & Str(SIJ3) & " J2=" & Str(J2) & " J3 =" & Str(J3)))
                        PrintLine(OutFileNum, ("Vector components: NX1=" & Str(NRX1) & " NY1=" & Str(NRY1) & " NZ1=" & Str(NRZ1)))
                        PrintLine(OutFileNum, ("Vector components: NX2=" & Str(NRX2) & " NY2=" & Str(NRY2) & " NZ2=" & Str(NRZ2)))
                        PrintLine(OutFileNum, ("Vector components: NX3=" & Str(NRX3) & " NY3=" & Str(NRY3) & " NZ3=" & Str(NRZ3)))
                        PrintLine(OutFileNum, "")

                    Next IE
                Else
                    If material.MechanicalType <> MechanicalPropertiesType.Spring Then
                        'At this moment spring could contain dashpots to
                        If element.Shape <> ShapeType.TRI3 Then

                            ' Inside this branch TRI3 elements are already excluded, so a 3D
                            ' non-volume element prints nothing when it is flat or TRI3.
                            If element.IsFlat Then
                                'Nothing is written for flat elements
                            ElseIf element.Shape = ShapeType.LINE2 Then
                                If element.Truss = True Then
                                    PrintLine(OutFileNum, "Element :   " & CStr(elemID))
                                    PrintLine(OutFileNum, "     Longitudinal force  =  " & Str(Model.LoadCases.ElementFieldValue(LCname, FieldValueType.ForceTensile, elemID, 1)))
                                    PrintLine(OutFileNum, "     Longitudinal stress =  " & Str(Model.LoadCases.ElementFieldValue(LCname, FieldValueType.StressLongitudinalUserDefined, elemID, 1)))
                                    PrintLine(OutFileNum, " ")
                                Else 'We have a beam element


                                    PrintLine(OutFileNum, "")
                                    PrintLine(OutFileNum, "Local element nodes:  " & elemID)
                                    PrintLine(OutFileNum, "")

                                    'First node
                                    PrintLine(OutFileNum, "Local node 1:      Longitudinal force     = " & Str(Int(-Model.LoadCases.ElementFieldValue(LCname, FieldValueType.ForceTensile, elemID, 1) * 10000000.0# + 0.5) / 10000000.0#))
                                    ' The 3D beam adds the local Z shear force and torsion to the
                                    ' 2D set; as in 2D, node 1 forces and torsion are negated
                                    ' while its bending moments keep their sign.
                                    PrintLine(OutFileNum, "                   Shear force in y       = " & Str(Int(-Model.LoadCases.ElementFieldValue(LCname, FieldValueType.ForceShearLocalY, elemID, 1) * 10000000.0# + 0.5) / 10000000.0#))
                                    PrintLine(OutFileNum, "                   Shear force in z       = " & Str(Int(-Model.LoadCases.ElementFieldValue(LCname, FieldValueType.ForceShearLocalZ, elemID, 1) * 10000000.0# + 0.5) / 10000000.0#))
                                    PrintLine(OutFileNum, "                   Torsion moment         = " & Str(Int(-Model.LoadCases.ElementFieldValue(LCname, FieldValueType.Torsion, elemID, 1) * 10000000.0# + 0.5) / 10000000.0#))
                                    PrintLine(OutFileNum, " Bending moments:  MBy                    = " & Str(Int(Model.LoadCases.ElementFieldValue(LCname, FieldValueType.BendingMomentLocalY, elemID, 1) * 10000000.0# + 0.5) / 10000000.0#))
                                    PrintLine(OutFileNum, "                   MBz                    = " & Str(Int(Model.LoadCases.ElementFieldValue(LCname, FieldValueType.BendingMomentLocalZ, elemID, 1) * 10000000.0# + 0.5) / 10000000.0#))

                                    Select Case material.GeometricType
                                        Case GeometricPropertiesType.UniformGeneralSection
                                            PrintLine(OutFileNum, " Normal Stress:    User defined point     = " & Str(Int(Model.LoadCases.ElementFieldValue(LCname, FieldValueType.StressLongitudinalUserDefined, elemID, 1) * 10000000.0# + 0.5) / 10000000.0#))
                                        Case Else
                                            PrintLine(OutFileNum, " Normal Stress:    Point 1                = " & Str(Int(Model.LoadCases.ElementFieldValue(LCname, FieldValueType.StressLongitudinalPoint1, elemID, 1) * 10000000.0# + 0.5) / 10000000.0#))
                                            PrintLine(OutFileNum, "                   Point 2                = " & Str(Int(Model.LoadCases.ElementFieldValue(LCname, FieldValueType.StressLongitudinalPoint2, elemID, 1) * 10000000.0# + 0.5) / 10000000.0#))
                                            PrintLine(OutFileNum, "                   Point 3                = " & Str(Int(Model.LoadCases.ElementFieldValue(LCname, FieldValueType.StressLongitudinalPoint3, elemID, 1) * 10000000.0# + 0.5) / 10000000.0#))
                                            PrintLine(OutFileNum, "                   Point 4                = " & Str(Int(Model.LoadCases.ElementFieldValue(LCname, FieldValueType.StressLongitudinalPoint4, elemID, 1) * 10000000.0# + 0.5) / 10000000.0#))
                                            PrintLine(OutFileNum, "                   User defined point     = " & Str(Int(Model.LoadCases.ElementFieldValue(LCname, FieldValueType.StressLongitudinalUserDefined, elemID, 1) * 10000000.0# + 0.5) / 10000000.0#))
                                    End Select


                                    PrintLine(OutFileNum, "")
                                    'Second node
                                    PrintLine(OutFileNum, "Local node 2:      Longitudinal force     = " & Str(Int(Model.LoadCases.ElementFieldValue(LCname, FieldValueType.ForceTensile, elemID, 2) * 10000000.0# + 0.5) / 10000000.0#))
                                    PrintLine(OutFileNum, "                   Shear force in y       = " & Str(Int(Model.LoadCases.ElementFieldValue(LCname, FieldValueType.ForceShearLocalY, elemID, 2) * 10000000.0# + 0.5) / 10000000.0#))
                                    PrintLine(OutFileNum, "                   Shear force in z       = " & Str(Int(Model.LoadCases.ElementFieldValue(LCname, FieldValueType.ForceShearLocalZ, elemID, 2) * 10000000.0# + 0.5) / 10000000.0#))
                                    PrintLine(OutFileNum, "                   Torsion moment         = " & Str(Int(Model.LoadCases.ElementFieldValue(LCname, FieldValueType.Torsion, elemID, 2) * 10000000.0# + 0.5) / 10000000.0#))

                                    ' At node 2 the bending moments are negated and the forces and
                                    ' torsion keep their sign.
                                    PrintLine(OutFileNum, " Bending moments:  MBy                    = " & Str(Int(-Model.LoadCases.ElementFieldValue(LCname, FieldValueType.BendingMomentLocalY, elemID, 2) * 10000000.0# + 0.5) / 10000000.0#))
                                    PrintLine(OutFileNum, "                   MBz                    = " & Str(Int(-Model.LoadCases.ElementFieldValue(LCname, FieldValueType.BendingMomentLocalZ, elemID, 2) * 10000000.0# + 0.5) / 10000000.0#))

                                    ' This If mirrors the Select Case used for node 1: five stress
                                    ' points for standard sections, the user-defined point only
                                    ' for a uniform general section.
                                    If material.GeometricType <> GeometricPropertiesType.UniformGeneralSection Then
                                        PrintLine(OutFileNum, " Normal Stress:    Point 1                = " & Str(Int(Model.LoadCases.ElementFieldValue(LCname, FieldValueType.StressLongitudinalPoint1, elemID, 2) * 10000000.0# + 0.5) / 10000000.0#))
                                        PrintLine(OutFileNum, "                   Point 2                = " & Str(Int(Model.LoadCases.ElementFieldValue(LCname, FieldValueType.StressLongitudinalPoint2, elemID, 2) * 10000000.0# + 0.5) / 10000000.0#))
                                        PrintLine(OutFileNum, "                   Point 3                = " & Str(Int(Model.LoadCases.ElementFieldValue(LCname, FieldValueType.StressLongitudinalPoint3, elemID, 2) * 10000000.0# + 0.5) / 10000000.0#))
                                        PrintLine(OutFileNum, "                   Point 4                = " & Str(Int(Model.LoadCases.ElementFieldValue(LCname, FieldValueType.StressLongitudinalPoint4, elemID, 2) * 10000000.0# + 0.5) / 10000000.0#))
                                        PrintLine(OutFileNum, "                   User defined point     = " & Str(Int(Model.LoadCases.ElementFieldValue(LCname, FieldValueType.StressLongitudinalUserDefined, elemID, 2) * 10000000.0# + 0.5) / 10000000.0#))
                                    Else
                                        PrintLine(OutFileNum, " Normal Stress:    User defined point     = " & Str(Int(Model.LoadCases.ElementFieldValue(LCname, FieldValueType.StressLongitudinalUserDefined, elemID, 2) * 10000000.0# + 0.5) / 10000000.0#))
                                    End If
                                    PrintLine(OutFileNum, "")

                                End If
                            End If
                        End If
                    End If
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Same output as StaticElementStress, but every value is read from model.FieldValues for the
    ''' current solution; WriteStatic uses it for load case steps that have no stored name.
    ''' </summary>
    Private Shared Sub StaticElementStressNoLC(ByRef Model As ModelData, ByRef elemID As Integer, ByVal OutFileNum As Integer, ByVal material As MaterialWrapper)
        Dim element As ElementWrapper = Model.element(elemID)
        Dim SIGXX, SIGYY, SIGZZ, SIGXY, SIGXZ, SIGYZ, PSTR1, PSTR2, PSTR3, NRX1, NRY1, NRZ1, NRX2, NRY2, NRZ2, NRX3, NRY3, NRZ3, SIJ3, J2, J3 As Double
        Dim IE As Integer
        'THE ELEMENT STRESSES
        Select Case Model.AnalysisType
            Case ModelDataBase.AnalysisTypeType.Static2D, ModelDataBase.AnalysisTypeType.StaticAxi
                'Put the elementstresses in the outputfile

                If material.MechanicalType <> MechanicalPropertiesType.Spring Then
                    ' Flat elements print nothing here either, in both 2D and 3D branches.
                    If element.IsFlat Then
                        'Nothing is written for flat elements
                    ElseIf element.Shape = ShapeType.LINE2 Then
                        If element.Truss = True Then
                            PrintLine(OutFileNum, "Element :   " & CStr(elemID))
                            PrintLine(OutFileNum, "     Longitudinal force  =  " & Str(Model.FieldValues.ElementValue(FieldValueType.ForceTensile, elemID, 1)))
                            PrintLine(OutFileNum, "     Longitudinal stress =  " & Str(Model.FieldValues.ElementValue(FieldValueType.StressLongitudinalUserDefined, elemID, 1)))
                            PrintLine(OutFileNum, " ")
                        Else 'We have a beam element


                            PrintLine(OutFileNum, "")
                            PrintLine(OutFileNum, "Local element loads:  " & elemID)
                            PrintLine(OutFileNum, "")

                            'First node
                            PrintLine(OutFileNum, "local node 1:      Longitudinal force     = " & Str(Int(-Model.FieldValues.ElementValue(FieldValueType.ForceTensile, elemID, 1) * 10000000.0# + 0.5) / 10000000.0#))
                            ' Sign handling matches the named load case version: node 1 forces
                            ' negated, node 2 moments negated.
                            PrintLine(OutFileNum, "                   Shear force            = " & Str(Int(-Model.FieldValues.ElementValue(FieldValueType.ForceShearLocalY, elemID, 1) * 10000000.0# + 0.5) / 10000000.0#))
                            PrintLine(OutFileNum, "                   Bending moment MBz     = " & Str(Int(Model.FieldValues.ElementValue(FieldValueType.BendingMomentLocalZ, elemID, 1) * 10000000.0# + 0.5) / 10000000.0#))
                            Select Case element.Material.GeometricType
                                Case GeometricPropertiesType.UniformGeneralSection
                                    PrintLine(OutFileNum, " Normal Stress:    User defined point     = " & Str(Int(Model.FieldValues.ElementValue(FieldValueType.StressLongitudinalUserDefined, elemID, 1) * 10000000.0# + 0.5) / 10000000.0#))

                                Case Else
                                    PrintLine(OutFileNum, " Normal Stress:    Point 1                = " & Str(Int(Model.FieldValues.ElementValue(FieldValueType.StressLongitudinalPoint1, elemID, 1) * 10000000.0# + 0.5) / 10000000.0#))
                                    PrintLine(OutFileNum, "                   Point 2                = " & Str(Int(Model.FieldValues.ElementValue(FieldValueType.StressLongitudinalPoint2, elemID, 1) * 10000000.0# + 0.5) / 10000000.0#))
                                    PrintLine(OutFileNum, "                   User defined point     = " & Str(Int(Model.FieldValues.ElementValue(FieldValueType.StressLongitudinalUserDefined, elemID, 1) * 10000000.0# + 0.5) / 10000000.0#))
                            End Select

                            PrintLine(OutFileNum, "")
                            'Second node
                            PrintLine(OutFileNum, "local node 2:      Longitudinal force     = " & Str(Int(Model.FieldValues.ElementValue(FieldValueType.ForceTensile, elemID, 2) * 10000000.0# + 0.5) / 10000000.0#))
                            PrintLine(OutFileNum, "                   Shear force            = " & Str(Int(Model.FieldValues.ElementValue(FieldValueType.ForceShearLocalY, elemID, 2) * 10000000.0# + 0.5) / 10000000.0#))
                            PrintLine(OutFileNum, "                   Bending moment MBz     = " & Str(Int(-Model.FieldValues.ElementValue(FieldValueType.BendingMomentLocalZ, elemID, 2) * 10000000.0# + 0.5) / 10000000.0#))

                            Select Case element.Material.GeometricType
                                Case GeometricPropertiesType.UniformGeneralSection
                                    PrintLine(OutFileNum, " Normal Stress:    User defined point     = " & Str(Int(Model.FieldValues.ElementValue(FieldValueType.StressLongitudinalUserDefined, elemID, 2) * 10000000.0# + 0.5) / 10000000.0#))
                                Case Else

                                    PrintLine(OutFileNum, " Normal Stress:    Point 1                = " & Str(Int(Model.FieldValues.ElementValue(FieldValueType.StressLongitudinalPoint1, elemID, 2) * 10000000.0# + 0.5) / 10000000.0#))
                                    PrintLine(OutFileNum, "                   Point 2                = " & Str(Int(Model.FieldValues.ElementValue(FieldValueType.StressLongitudinalPoint2, elemID, 2) * 10000000.0# + 0.5) / 10000000.0#))
                                    PrintLine(OutFileNum, "                   User defined point     = " & Str(Int(Model.FieldValues.ElementValue(FieldValueType.StressLongitudinalUserDefined, elemID, 2) * 10000000.0# + 0.5) / 10000000.0#))
                            End Select

                            PrintLine(OutFileNum, "")

                        End If
                    End If
                End If

            Case ModelDataBase.AnalysisTypeType.Static3D
                ' Volume elements get one principal stress block per local node, computed from the
                ' six current stress components.
                If element.IsVolume = True Then
                    For IE = 1 To element.EType
                        SIGXX = Model.FieldValues.ElementValue(FieldValueType.StressXX, elemID, IE)
                        SIGYY = Model.FieldValues.ElementValue(FieldValueType.StressYY, elemID, IE)
                        SIGZZ = Model.FieldValues.ElementValue(FieldValueType.StressZZ, elemID, IE)
                        SIGXY = Model.FieldValues.ElementValue(FieldValueType.StressXY, elemID, IE)
                        SIGYZ = Model.FieldValues.ElementValue(FieldValueType.StressYZ, elemID, IE)
                        SIGXZ = Model.FieldValues.ElementValue(FieldValueType.StressZX, elemID, IE)

                        ' Argument order mirrors the load case version, with the XZ component
                        ' third among the shear terms.
                        StaticPrincStress3D(SIGXX, SIGYY, SIGZZ, SIGXZ, SIGXY, SIGYZ, PSTR1, PSTR2, PSTR3, NRX1, NRY1, NRZ1, NRX2, NRY2, NRZ2, NRX3, NRY3, NRZ3, SIJ3, J2, J3)
                        PrintLine(OutFileNum, "")
                        PrintLine(OutFileNum, "Principal stresses in element " & elemID & " local node " & IE)
                        PrintLine(OutFileNum, ("Stress invariants: J1=" & Str(SIJ3) & " J2=" & Str(J2) & " J3 =" & Str(J3)))
                        PrintLine(OutFileNum, ("Vector components: NX1=" & Str(NRX1) & " NY1=" & Str(NRY1) & " NZ1=" & Str(NRZ1)))
                        PrintLine(OutFileNum, ("Vector components: NX2=" & Str(NRX2) & " NY2=" & Str(NRY2) & " NZ2=" & Str(NRZ2)))
                        PrintLine(OutFileNum, ("Vector components: NX3=" & Str(NRX3) & " NY3=" & Str(NRY3) & " NZ3=" & Str(NRZ3)))
                        PrintLine(OutFileNum, "")

                    Next IE
                Else
                    If material.MechanicalType <> MechanicalPropertiesType.Spring Then
                        'At this moment spring could contain dashpots to
                        If element.Shape <> ShapeType.TRI3 Then

                            If element.IsFlat Then
                                'Nothing is written for flat elements
                            ElseIf element.Shape = ShapeType.LINE2 Then
                                If element.Truss = True Then
                                    PrintLine(OutFileNum, "Element :   " & CStr(elemID))
                                    PrintLine(OutFileNum, "     Longitudinal force  =  " & Str(Model.FieldValues.ElementValue(FieldValueType.ForceTensile, elemID, 1)))
                                    ' The truss stress printed is the user-defined longitudinal
                                    ' stress at local node 1, unrounded.
                                    PrintLine(OutFileNum, "     Longitudinal stress =  " & Str(Model.FieldValues.ElementValue(FieldValueType.StressLongitudinalUserDefined, elemID, 1)))
                                    PrintLine(OutFileNum, " ")
                                Else 'We have a beam element


                                    PrintLine(OutFileNum, "")
                                    PrintLine(OutFileNum, "Local element nodes:  " & elemID)
                                    PrintLine(OutFileNum, "")

                                    'First node
                                    PrintLine(OutFileNum, "Local node 1:      Longitudinal force     = " & Str(Int(-Model.FieldValues.ElementValue(FieldValueType.ForceTensile, elemID, 1) * 10000000.0# + 0.5) / 10000000.0#))
                                    PrintLine(OutFileNum, "                   Shear force in y       = " & Str(Int(-Model.FieldValues.ElementValue(FieldValueType.ForceShearLocalY, elemID, 1) * 10000000.0# + 0.5) / 10000000.0#))
                                    PrintLine(OutFileNum, "                   Shear force in z       = " & Str(Int(-Model.FieldValues.ElementValue(FieldValueType.ForceShearLocalZ, elemID, 1) * 10000000.0# + 0.5) / 10000000.0#))
                                    PrintLine(OutFileNum, "                   Torsion moment         = " & Str(Int(-Model.FieldValues.ElementValue(FieldValueType.Torsion, elemID, 1) * 10000000.0# + 0.5) / 10000000.0#))
                                    PrintLine(OutFileNum, " Bending moments:  MBy                    = " & Str(Int(Model.FieldValues.ElementValue(FieldValueType.BendingMomentLocalY, elemID, 1) * 10000000.0# + 0.5) / 10000000.0#))
                                    PrintLine(OutFileNum, "                   MBz                    = " & Str(Int(Model.FieldValues.ElementValue(FieldValueType.BendingMomentLocalZ, elemID, 1) * 10000000.0# + 0.5) / 10000000.0#))

                                    Select Case material.GeometricType
                                        Case GeometricPropertiesType.UniformGeneralSection
                                            PrintLine(OutFileNum, " Normal Stress:    User defined point     = " & Str(Int(Model.FieldValues.ElementValue(FieldValueType.StressLongitudinalUserDefined, elemID, 1) * 10000000.0# + 0.5) / 10000000.0#))
                                        Case Else
                                            PrintLine(OutFileNum, " Normal Stress:    Point 1                = " & Str(Int(Model.FieldValues.ElementValue(FieldValueType.StressLongitudinalPoint1, elemID, 1) * 10000000.0# + 0.5) / 10000000.0#))
                                            PrintLine(OutFileNum, "                   Point 2                = " & Str(Int(Model.FieldValues.ElementValue(FieldValueType.StressLongitudinalPoint2, elemID, 1) * 10000000.0# + 0.5) / 10000000.0#))
                                            PrintLine(OutFileNum, "                   Point 3                = " & Str(Int(Model.FieldValues.ElementValue(FieldValueType.StressLongitudinalPoint3, elemID, 1) * 10000000.0# + 0.5) / 10000000.0#))
                                            PrintLine(OutFileNum, "                   Point 4                = " & Str(Int(Model.FieldValues.ElementValue(FieldValueType.StressLongitudinalPoint4, elemID, 1) * 10000000.0# + 0.5) / 10000000.0#))
                                            PrintLine(OutFileNum, "                   User defined point     = " & Str(Int(Model.FieldValues.ElementValue(FieldValueType.StressLongitudinalUserDefined, elemID, 1) * 10000000.0# + 0.5) / 10000000.0#))
                                    End Select


                                    PrintLine(OutFileNum, "")
                                    'Second node
                                    PrintLine(OutFileNum, "Local node 2:      Longitudinal force     = " & Str(Int(Model.FieldValues.ElementValue(FieldValueType.ForceTensile, elemID, 2) * 10000000.0# + 0.5) / 10000000.0#))
                                    PrintLine(OutFileNum, "                   Shear force in y       = " & Str(Int(Model.FieldValues.ElementValue(FieldValueType.ForceShearLocalY, elemID, 2) * 10000000.0# + 0.5) / 10000000.0#))
                                    PrintLine(OutFileNum, "                   Shear force in z       = " & Str(Int(Model.FieldValues.ElementValue(FieldValueType.ForceShearLocalZ, elemID, 2) * 10000000.0# + 0.5) / 10000000.0#))
                                    PrintLine(OutFileNum, "                   Torsion moment         = " & Str(Int(Model.FieldValues.ElementValue(FieldValueType.Torsion, elemID, 2) * 10000000.0# + 0.5) / 10000000.0#))

                                    PrintLine(OutFileNum, " Bending moments:  MBy                    = " & Str(Int(-Model.FieldValues.ElementValue(FieldValueType.BendingMomentLocalY, elemID, 2) * 10000000.0# + 0.5) / 10000000.0#))
                                    PrintLine(OutFileNum, "                   MBz                    = " & Str(Int(-Model.FieldValues.ElementValue(FieldValueType.BendingMomentLocalZ, elemID, 2) * 10000000.0# + 0.5) / 10000000.0#))

                                    If material.GeometricType <> GeometricPropertiesType.UniformGeneralSection Then
                                        PrintLine(OutFileNum, " Normal Stress:    Point 1                = " & Str(Int(Model.FieldValues.ElementValue(FieldValueType.StressLongitudinalPoint1, elemID, 2) * 10000000.0# + 0.5) / 10000000.0#))
                                        PrintLine(OutFileNum, "                   Point 2                = " & Str(Int(Model.FieldValues.ElementValue(FieldValueType.StressLongitudinalPoint2, elemID, 2) * 10000000.0# + 0.5) / 10000000.0#))
                                        PrintLine(OutFileNum, "                   Point 3                = " & Str(Int(Model.FieldValues.ElementValue(FieldValueType.StressLongitudinalPoint3, elemID, 2) * 10000000.0# + 0.5) / 10000000.0#))
                                        PrintLine(OutFileNum, "                   Point 4                = " & Str(Int(Model.FieldValues.ElementValue(FieldValueType.StressLongitudinalPoint4, elemID, 2) * 10000000.0# + 0.5) / 10000000.0#))
                                        PrintLine(OutFileNum, "                   User defined point     = " & Str(Int(Model.FieldValues.ElementValue(FieldValueType.StressLongitudinalUserDefined, elemID, 2) * 10000000.0# + 0.5) / 10000000.0#))
                                    Else
                                        PrintLine(OutFileNum, " Normal Stress:    User defined point     = " & Str(Int(Model.FieldValues.ElementValue(FieldValueType.StressLongitudinalUserDefined, elemID, 2) * 10000000.0# + 0.5) / 10000000.0#))
                                    End If
                                    PrintLine(OutFileNum, "")

                                End If
                            End If
                        End If
                    End If
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Builds the averaged nodal stress table for one load case. Column count ISIX and the
    ''' FieldArray mapping depend on the analysis type; every element's value at each local node is
    ''' summed into its global node and divided by the number of elements meeting there, then
    ''' printed rounded to six decimals.
    ''' </summary>
    Private Shared Sub StaticStress(ByVal model As ModelData, ByVal outFileNum As Integer, ByVal lcName As String)

        ' Arrays are zero-based with upper bounds NNGESGlobal and 10, so rows 1 to NNGESGlobal and
        ' columns 1 to 10 are usable and start at 0.
        Dim ELEMENTNT(model.NNGESGlobal, (10)) As Double
        Dim ISIX As Integer
        Dim SIGMAAP As String
        Dim sigmas As Double
        Dim Head As String
        ' SIGMAP counts how many element corners reference each global node and is the divisor of
        ' the averages.
        Dim SIGMAP(model.NNGESGlobal) As Integer
        Dim FieldArray(10) As FieldValueType
        'LCname the name of the ith loadcase
        Dim element As ElementWrapper

        ' HORIZONTAL AVERAGING OF THE STRESSES
        ' INITIALISE THE ARRAY SIGMAP FOR FURTHER CALCULATIONS

        ISIX = 0
        ' Each column title is 15 characters wide, matching the 15-character value fields printed
        ' below.
        Head = "Node               "
        Select Case model.AnalysisType
            Case ModelDataBase.AnalysisTypeType.Static2D
                ' Static2D and StaticAxi print eight columns, Static3D ten; any other type leaves
                ' ISIX at 0 and only node numbers are printed.
                ISIX = 8
                Head &= "Stress-XX      Stress-YY      Stress-XY      Normal         Tresca         v.Mises        S1             S2             "
                FieldArray(1) = FieldValueType.StressXX
                FieldArray(2) = FieldValueType.StressYY
                FieldArray(3) = FieldValueType.StressXY
                ' The Normal column has no field kind in Static2D; a 0 entry makes the loop add
                ' 0.0, so the column prints 0.
                FieldArray(4) = 0
                FieldArray(5) = FieldValueType.StressTresca
                FieldArray(6) = FieldValueType.StressVonMises
                FieldArray(7) = FieldValueType.StressPrincipal1
                FieldArray(8) = FieldValueType.StressPrincipal2
            Case ModelDataBase.AnalysisTypeType.StaticAxi
                ISIX = 8
                Head &= "S-RR           S-ZZ           S-RZ           S-NN           Angle          v.Mises        S1             S2             "
                FieldArray(1) = FieldValueType.StressXX
                FieldArray(2) = FieldValueType.StressYY
                FieldArray(3) = FieldValueType.StressXY
                FieldArray(4) = FieldValueType.StressZZ
                FieldArray(5) = FieldValueType.Angle
                FieldArray(6) = FieldValueType.StressVonMises
                FieldArray(7) = FieldValueType.StressPrincipal1
                FieldArray(8) = FieldValueType.StressPrincipal2
            Case ModelDataBase.AnalysisTypeType.Static3D
                ISIX = 10
                ' The choice between shell and solid layout is made from the last element alone; a
                ' model mixing flat and solid elements gets the layout of whichever element is
                ' numbered last.
                If model.element(model.NEGESGlobal).IsFlat Then
                    Head &= "Stress-XX      Stress-YY      Stress-XY      MX-Mom.        MY-Mom.        MXY-Mom.       XZ-Shear       YZ-Shear       v.Mises(bs)    v.Mises(us)    "
                    'Stress-UU replaces Stress-XX value
                    FieldArray(1) = FieldValueType.StressUU
                    ' For flat elements the local U, V and UV fields fill the columns headed XX,
                    ' YY and XY, followed by moments, transverse shears and the bottom and upper
                    ' von Mises values.
                    FieldArray(2) = FieldValueType.StressVV
                    FieldArray(3) = FieldValueType.StressUV
                    FieldArray(4) = FieldValueType.MomentU
                    FieldArray(5) = FieldValueType.MomentV
                    FieldArray(6) = FieldValueType.MomentUV
                    FieldArray(7) = FieldValueType.ShearUW
                    FieldArray(8) = FieldValueType.ShearVW
                    FieldArray(9) = FieldValueType.StressVonMisesBottom
                    FieldArray(10) = FieldValueType.StressVonMisesUpper
                Else
                    Head &= "Stress-XX      Stress-YY      Stress-ZZ      Stress-XY      Stress-YZ      Stress-ZX      v.Mises        S1             S2             S3             "
                    FieldArray(1) = FieldValueType.StressXX
                    FieldArray(2) = FieldValueType.StressYY
                    FieldArray(3) = FieldValueType.StressZZ
                    FieldArray(4) = FieldValueType.StressXY
                    FieldArray(5) = FieldValueType.StressYZ
                    FieldArray(6) = FieldValueType.StressZX
                    FieldArray(7) = FieldValueType.StressVonMises
                    FieldArray(8) = FieldValueType.StressPrincipal1
                    FieldArray(9) = FieldValueType.StressPrincipal2
                    FieldArray(10) = FieldValueType.StressPrincipal3
                End If
        End Select
        'Set up the startvalues of the incremental arrays
        For IE = 1 To model.NEGESGlobal
            ' Counting is done once, outside the column loop, since the incidence count is the
            ' same for every column.
            element = model.element(IE)
            For JJ = 1 To element.EType
                SIGMAP(element(JJ)) = SIGMAP(element(JJ)) + 1
            Next JJ
        Next IE


        'Loop over nodal values
        For I = 1 To ISIX 'the number of nodal values X
            ' For column I, each element adds its value at local node JJ to the row of global node
            ' element(JJ).
            For IE = 1 To model.NEGESGlobal
                element = model.element(IE)
                For JJ = 1 To element.EType

                    ' An empty load case name reads the current solution from FieldValues; a named
                    ' one reads the stored load case.
                    If lcName = "" Then
                        If FieldArray(I) <> 0 Then
                            sigmas = model.FieldValues.ElementValue(FieldArray(I), IE, JJ)
                        Else
                            sigmas = 0.0#
                        End If
                    Else
                        If FieldArray(I) <> 0 Then
                            sigmas = model.LoadCases.ElementFieldValue(lcName, FieldArray(I), IE, JJ)
                        Else
                            sigmas = 0.0#
                        End If
                    End If

                    ' Values equal to this exact constant are not summed, while SIGMAP still
                    ' counts that element for the node.
                    If sigmas <> 1.0633823966279327E+37 Then
                        ELEMENTNT(element(JJ), I) = ELEMENTNT(element(JJ), I) + sigmas
                    End If

                Next JJ
            Next IE
            ' A node with three adjacent elements giving 3, 6 and 9 ends with 18 divided by 3,
            ' which is 6; nodes with a count of 0 keep 0.
            For IE = 1 To model.NNGESGlobal
                If SIGMAP(IE) > 0 Then
                    ELEMENTNT(IE, I) = ELEMENTNT(IE, I) / SIGMAP(IE)
                End If
            Next IE

        Next I

        PrintLine(outFileNum, "")
        PrintLine(outFileNum, "Stresses at element nodes:")


        PrintLine(outFileNum, "")

        PrintLine(outFileNum, Head)
        For I = 1 To model.NNGESGlobal
            ' Str(I) carries a leading space, so node 12 has length 3 and is followed by 11
            ' spaces.
            Print(outFileNum, I, SPC(14 - Len(Str(I))))
            For K = 1 To ISIX
                ' Half-up rounding to six decimals: 1.2345675 becomes 1234567.5 plus 0.5, Int
                ' 1234568, printed as 1.234568.
                sigmas = Int(ELEMENTNT(I, K) * 1000000.0# + 0.5) / 1000000.0#
                SIGMAAP = Str(sigmas)
                ' Right-aligns each value in a 15-character field: a text of length 9 gets 6
                ' leading spaces; text longer than 14 characters gets fewer.
                Print(outFileNum, SPC(14 - Len(SIGMAAP) + 1), SIGMAAP)
            Next K
            PrintLine(outFileNum, "")
        Next I
    End Sub


    ''' <summary>
    ''' Writes the reaction force table for every load case when the model's Out_reaction flag is
    ''' set; with the flag off nothing is written, not even the title.
    ''' </summary>
    Private Shared Sub StaticReactionForces(ByVal model As ModelData, ByVal outFileNum As Integer)
        If model.Out_reaction Then
            'THE REACTION FORCES
            PrintLine(outFileNum, "Reaction forces")
            Dim lcName As String
            Dim lcIndex As Integer
            ' Load case numbers beyond LoadCases.Count read reaction forces from the model's
            ' current solution through model.ReactionForces.
            For lcIndex = 1 To model.NSTEPGlobal

                PrintLine(outFileNum, "Loadcase: " & lcIndex)
                PrintLine(outFileNum, "")
                PrintLine(outFileNum, "       NODE          DOF          FORCE")
                If lcIndex <= model.LoadCases.Count Then 'Check according last solve numbers
                    lcName = model.LoadCases.NameFromNumber(lcIndex)
                Else
                    lcName = ""
                End If

                Dim RF03 As Double
                Dim NodeIndex As Integer
                For NodeIndex = 1 To model.NNGESGlobal
                    If lcName = "" Then
                        RF03 = model.ReactionForces(NodeIndex, PointLoadType.ForceX)
                    Else
                        RF03 = model.LoadCases.ReactionForce(lcName, NodeIndex, PointLoadType.ForceX)
                    End If
                    ' Components exactly 0 are skipped, so only supported nodes with load show up;
                    ' CStr prints the value unrounded.
                    If RF03 <> 0 Then
                        PrintLine(outFileNum, TAB(7), NodeIndex, TAB(21), "1", TAB(34), CStr(RF03))
                    End If
                    If lcName = "" Then
                        RF03 = model.ReactionForces(NodeIndex, PointLoadType.ForceY)
                    Else
                        RF03 = model.LoadCases.ReactionForce(lcName, NodeIndex, PointLoadType.ForceY)
                    End If
                    If RF03 <> 0 Then
                        PrintLine(outFileNum, TAB(7), NodeIndex, TAB(21), "2", TAB(34), CStr(RF03))
                    End If
                    If lcName = "" Then
                        RF03 = model.ReactionForces(NodeIndex, PointLoadType.ForceZ)
                    Else
                        RF03 = model.LoadCases.ReactionForce(lcName, NodeIndex, PointLoadType.ForceZ)
                    End If
                    ' For Static3D the Z force and the X, Y, Z moments get DOF numbers 3 to 6; for
                    ' the other static types the Z force and moments are written under DOF numbers
                    ' 1 to 3.
                    If model.AnalysisType = ModelDataBase.AnalysisTypeType.Static3D Then
                        If RF03 <> 0 Then
                            PrintLine(outFileNum, TAB(7), NodeIndex, TAB(21), "3", TAB(34), CStr(RF03))
                        End If
                    Else
                        If RF03 <> 0 Then
                            PrintLine(outFileNum, TAB(7), NodeIndex, TAB(21), "1", TAB(34), CStr(RF03))
                        End If
                    End If
                    If lcName = "" Then
                        RF03 = model.ReactionForces(NodeIndex, PointLoadType.MomX)
                    Else
                        RF03 = model.LoadCases.ReactionForce(lcName, NodeIndex, PointLoadType.MomX)
                    End If
                    If model.AnalysisType = ModelDataBase.AnalysisTypeType.Static3D Then
                        If RF03 <> 0 Then
                            PrintLine(outFileNum, TAB(7), NodeIndex, TAB(21), "4", TAB(34), CStr(RF03))
                        End If
                    Else
                        If RF03 <> 0 Then
                            PrintLine(outFileNum, TAB(7), NodeIndex, TAB(21), "3", TAB(34), CStr(RF03))
                        End If
                    End If
                    If lcName = "" Then
                        RF03 = model.ReactionForces(NodeIndex, PointLoadType.MomY)
                    Else
                        RF03 = model.LoadCases.ReactionForce(lcName, NodeIndex, PointLoadType.MomY)
                    End If
                    If model.AnalysisType = ModelDataBase.AnalysisTypeType.Static3D Then
                        If RF03 <> 0 Then
                            PrintLine(outFileNum, TAB(7), NodeIndex, TAB(21), "5", TAB(34), CStr(RF03))
                        End If
                    Else
                        If RF03 <> 0 Then
                            PrintLine(outFileNum, TAB(7), NodeIndex, TAB(21), "2", TAB(34), CStr(RF03))
                        End If
                    End If
                    If lcName = "" Then
                        RF03 = model.ReactionForces(NodeIndex, PointLoadType.MomZ)
                    Else
                        RF03 = model.LoadCases.ReactionForce(lcName, NodeIndex, PointLoadType.MomZ)
                    End If
                    If model.AnalysisType = ModelDataBase.AnalysisTypeType.Static3D Then
                        If RF03 <> 0 Then
                            PrintLine(outFileNum, TAB(7), NodeIndex, TAB(21), "6", TAB(34), CStr(RF03))
                        End If
                    Else
                        If RF03 <> 0 Then
                            PrintLine(outFileNum, TAB(7), NodeIndex, TAB(21), "3", TAB(34), CStr(RF03))
                        End If
                    End If
                Next NodeIndex
                PrintLine(outFileNum, "")

            Next lcIndex
        End If
    End Sub

    ''' <summary>
    ''' Computes the three principal stresses of a symmetric 3D stress tensor from its invariants
    ''' with the trigonometric Cardano method, sorts them in descending order, and takes the
    ''' principal directions from a symmetric eigen decomposition. All results are returned through
    ''' ByRef parameters.
    ''' </summary>
    Private Shared Sub StaticPrincStress3D(ByRef SXX As Double, ByRef SYY As Double, ByRef SZZ As Double, ByRef SXZ As Double, ByRef SXY As Double, ByRef SYZ As Double, ByRef S1 As Double, ByRef S2 As Double, ByRef S3 As Double, ByRef NX1 As Double, ByRef NY1 As Double, ByRef NZ1 As Double, ByRef NX2 As Double, ByRef NY2 As Double, ByRef NZ2 As Double, ByRef NX3 As Double, ByRef NY3 As Double, ByRef NZ3 As Double, ByRef J1 As Double, ByRef J2 As Double, ByRef J3 As Double)
        'Stress invariants
        J1 = SXX + SYY + SZZ
        ' J2 is the sum of the principal 2x2 minors and J3 the determinant of the tensor; with J1
        ' the trace, the principal stresses are the roots of s^3 - J1 s^2 + J2 s - J3 = 0.
        J2 = SXX * SYY + SXX * SZZ + SYY * SZZ - _
        (SXY ^ 2.0#) - (SXZ ^ 2.0#) - (SYZ ^ 2.0#)
        J3 = SXX * SYY * SZZ - (SXX * SYZ ^ 2.0#) - _
        (SYY * SXZ ^ 2.0#) - (SZZ * SXY ^ 2.0#) + (2.0# * SXY * SXZ * SYZ)
        'Coefficients of the characteristic equation
        Dim A1 As Double = -J1
        ' With A1 = -J1, A2 = J2 and A3 = -J3 the equation reads s^3 + A1 s^2 + A2 s + A3 = 0.
        Dim A2 As Double = J2
        Dim A3 As Double = -J3
        Dim P As Double
        Dim YY As Double
        Dim Q As Double
        Dim Omega As Double
        Dim RT1 As Double
        Dim RT2 As Double
        Dim RT03 As Double

        ' Substituting s = t - A1/3 gives the depressed cubic t^3 + P t + YY = 0.
        P = A2 - A1 ^ 2.0# / 3.0#
        ' YY is the constant term of the depressed cubic, built from the shifted coefficients.
        YY = A3 + (2.0# * A1 ^ 3.0# - 9.0# * A1 * A2) / 27.0#
        ' Q is the cubic discriminant; for a symmetric tensor the roots are real, so Q is zero or
        ' negative apart from round-off.
        Q = YY ^ 2.0# / 4.0# + (P ^ 3.0#) / 27.0#
        'Now solve the 3 real roots (Cardano)
        RT03 = CommonCode.CubeRoot(System.Math.Sqrt((-YY / 2.0#) ^ (2.0#) + System.Math.Abs(Q)))
        ' RT03 and Omega are the modulus and one third of the argument of a complex cube root of
        ' -YY/2 + i*sqrt(|Q|); RT1 and RT2 are its real and imaginary parts.
        Omega = System.Math.Atan2(System.Math.Sqrt(System.Math.Abs(Q)), (-YY / 2.0#)) / 3.0#
        RT1 = RT03 * System.Math.Cos(Omega)
        RT2 = RT03 * System.Math.Sin(Omega)
        ' A zero cube root happens when P and YY are both zero, which means all three roots equal
        ' -A1/3, the mean of the normal stresses, and avoids a division by zero below.
        If RT1 = 0.0# And RT2 = 0.0# Then
            S1 = -A1 / 3.0#
        Else
            ' The real root is u + v with v = -P/(3u); its real part is RT1 - P*RT1/(3|u|^2).
            ' Uniaxial SXX = 100: A1 = -100, P = -3333.3, YY = -74074, Q = 0, RT03 = 33.33, Omega
            ' = 0, giving S1 = 33.33 + 33.33 + 33.33 = 100.
            S1 = RT1 - (P * RT1) / (3.0# * (RT1 ^ 2.0#) + 3.0# * (RT2 ^ 2.0#)) - A1 / 3.0#
        End If
        ' The other two roots share sum -A1 - S1 and product A2 - S1(-A1 - S1); this is their
        ' quadratic's discriminant, clamped at 0 against small negative round-off. In the uniaxial
        ' example it is -30000 + 20000 + 10000 = 0, so S2 = S3 = 0.
        Q = System.Math.Max((-3.0#) * S1 ^ 2.0# - 2.0# * A1 * S1 + A1 ^ 2.0# - 4.0# * A2, 0.0#)
        S2 = (-A1 - S1 + System.Math.Sqrt(Q)) / 2.0#
        S3 = (-A1 - S1 - System.Math.Sqrt(Q)) / 2.0#
        Dim SWAPP As Double

        'Sort the principal stresses
        If S1 < S2 Then
            ' Three compare-and-swap steps form a small sort: after them S1 >= S2 >= S3 for any
            ' order of the three roots.
            SWAPP = S1
            S1 = S2
            S2 = SWAPP
        End If
        If S2 < S3 Then
            SWAPP = S2
            S2 = S3
            S3 = SWAPP
        End If
        If S1 < S2 Then
            SWAPP = S1
            S1 = S2
            S2 = SWAPP
        End If

        ' The direction vectors are the unit eigenvectors of the stress tensor. The symmetric
        ' decomposition lists its eigenvalues in ascending order, so column 2 belongs to S1 and
        ' column 0 to S3. It also gives directions when shear stresses are zero or principal
        ' stresses coincide, as in uniaxial stress.
        Dim vectors = MathNet.Numerics.LinearAlgebra.Matrix(Of Double).Build.DenseOfArray({{SXX, SXY, SXZ}, {SXY, SYY, SYZ}, {SXZ, SYZ, SZZ}}).Evd(MathNet.Numerics.LinearAlgebra.Symmetricity.Symmetric).EigenVectors
        ' Column 2 holds the direction of the largest eigenvalue; the vectors come from the
        ' decomposition, not from the Cardano roots above.
        NX1 = vectors(0, 2)
        NY1 = vectors(1, 2)
        NZ1 = vectors(2, 2)
        NX2 = vectors(0, 1)
        NY2 = vectors(1, 1)
        NZ2 = vectors(2, 1)
        NX3 = vectors(0, 0)
        NY3 = vectors(1, 0)
        NZ3 = vectors(2, 0)
    End Sub

    ''' <summary>
    ''' Documents the stiffness of a laminate material for one element: layer table, one-layer
    ''' stiffness Q, then the membrane, bending, coupling and shear matrices of the laminate. Any
    ''' other material type writes nothing.
    ''' </summary>
    Private Shared Sub StaticHooke(ByRef ThisElement As ElementWrapper, ByRef elemId As Integer, ByVal OutFileNum As Integer, ByVal material As MaterialWrapper)
        If material.MechanicalType = MechanicalPropertiesType.Laminate Then
            Dim I As Integer

            'local matrix
            Dim ShellStiffness As PlateAndShellStiffness

            PrintLine(OutFileNum, "")
            PrintLine(OutFileNum, "Material documentation for element " & elemId)
            PrintLine(OutFileNum, "")


            ' The matrices are read from the material's ShellStiffness object; indices 1, 2 and 6
            ' are the in-plane terms and 4 and 5 the transverse shear terms.
            ShellStiffness = material.ShellStiffness

            PrintLine(OutFileNum, "Number of layers        : " & CStr(material.NumberOfLayers))
            PrintLine(OutFileNum, "")
            PrintLine(OutFileNum, "Layer:    Thickness:     Angle of orientation:  ")
            ' Layers are numbered from 1 to NumberOfLayers; thickness and fibre angle are printed
            ' as stored.
            For I = 1 To material.NumberOfLayers
                PrintLine(OutFileNum, TAB(5), I, TAB(15), material.ThickNess(I), TAB(30), material.FibreAngle(I))
            Next I

            'First the Lamina Stiffness matrix in principal directions

            PrintLine(OutFileNum, "")
            PrintLine(OutFileNum, "Stiffness for one layer in principal laminate direction:")
            ' Values on one line are concatenated with no separator between a number and the next
            ' label.
            PrintLine(OutFileNum, "Q11=" & CStr(ShellStiffness.Q(1, 1)) & "Q12=" & CStr(ShellStiffness.Q(1, 2)) & "Q16=" & CStr(ShellStiffness.Q(1, 6)))
            PrintLine(OutFileNum, "Q21=" & CStr(ShellStiffness.Q(2, 1)) & "Q22=" & CStr(ShellStiffness.Q(2, 2)) & "Q26=" & CStr(ShellStiffness.Q(2, 6)))
            PrintLine(OutFileNum, "Q61=" & CStr(ShellStiffness.Q(6, 1)) & "Q62=" & CStr(ShellStiffness.Q(6, 2)) & "Q66=" & CStr(ShellStiffness.Q(6, 6)))
            PrintLine(OutFileNum, "Q44=" & CStr(ShellStiffness.Q(4, 4)))
            PrintLine(OutFileNum, "                   Q55=" & CStr(ShellStiffness.Q(5, 5)))

            PrintLine(OutFileNum, "")
            PrintLine(OutFileNum, "Membrane stiffness for laminate:")

            'Membrane stiffness
            PrintLine(OutFileNum, "D11=" & CStr(ShellStiffness.Membrane(1, 1)) & "D12=" & CStr(ShellStiffness.Membrane(1, 2)) & "D16=" & CStr(ShellStiffness.Membrane(1, 6)))
            PrintLine(OutFileNum, "D21=" & CStr(ShellStiffness.Membrane(2, 1)) & "D22=" & CStr(ShellStiffness.Membrane(2, 2)) & "D26=" & CStr(ShellStiffness.Membrane(2, 6)))
            PrintLine(OutFileNum, "D61=" & CStr(ShellStiffness.Membrane(6, 1)) & "D62=" & CStr(ShellStiffness.Membrane(6, 2)) & "D66=" & CStr(ShellStiffness.Membrane(6, 6)))
            'Bending stiffness
            PrintLine(OutFileNum, "")
            PrintLine(OutFileNum, "Bending stiffness for laminate:")

            PrintLine(OutFileNum, "B11=" & CStr(ShellStiffness.Bending(1, 1)) & "B12=" & CStr(ShellStiffness.Bending(1, 2)) & "B16=" & CStr(ShellStiffness.Bending(1, 6)))
            PrintLine(OutFileNum, "B21=" & CStr(ShellStiffness.Bending(2, 1)) & "B22=" & CStr(ShellStiffness.Bending(2, 2)) & "B26=" & CStr(ShellStiffness.Bending(2, 6)))
            PrintLine(OutFileNum, "B61=" & CStr(ShellStiffness.Bending(6, 1)) & "B62=" & CStr(ShellStiffness.Bending(6, 2)) & "B66=" & CStr(ShellStiffness.Bending(6, 6)))

            'Membrane Bending stiffness
            PrintLine(OutFileNum, "")
            PrintLine(OutFileNum, "Coupling stiffness for laminate:")

            PrintLine(OutFileNum, "K11=" & CStr(ShellStiffness.Coupling(1, 1)) & "K12=" & CStr(ShellStiffness.Coupling(1, 2)) & "K16=" & CStr(ShellStiffness.Coupling(1, 6)))
            PrintLine(OutFileNum, "K21=" & CStr(ShellStiffness.Coupling(2, 1)) & "K22=" & CStr(ShellStiffness.Coupling(2, 2)) & "K26=" & CStr(ShellStiffness.Coupling(2, 6)))
            PrintLine(OutFileNum, "K61=" & CStr(ShellStiffness.Coupling(6, 1)) & "K62=" & CStr(ShellStiffness.Coupling(6, 2)) & "K66=" & CStr(ShellStiffness.Coupling(6, 6)))

            'WRITE IN THE SHEAR RIGIDITY MATRIX MEMBRANE
            PrintLine(OutFileNum, "")
            PrintLine(OutFileNum, "Shear stiffness for laminate:")

            PrintLine(OutFileNum, "S44=" & CStr(ShellStiffness.Shear(4, 4)) & "S45=" & CStr(ShellStiffness.Shear(4, 5)))
            PrintLine(OutFileNum, "S54=" & CStr(ShellStiffness.Shear(5, 4)) & "S55=" & CStr(ShellStiffness.Shear(5, 5)))

            PrintLine(OutFileNum, "")
        End If
    End Sub

    ''' <summary>
    ''' Writes the flow report: header with the unknown count, then one row per node with velocities
    ''' and, where present, pressure; then closes the file.
    ''' </summary>
    Private Shared Sub WriteNavierStokes(ByVal model As ModelData, ByVal outFileName As String)

        Dim outFileNumber As Integer
        outFileNumber = FreeFile()
        FileOpen(outFileNumber, outFileName, OpenMode.Output)

        NavierStokesHeader(model, CommonCode.Project.SaveFileName, outFileNumber)
        NavierStokesResults(model, outFileNumber)
        FileClose(outFileNumber)
    End Sub

    ''' <summary>
    ''' Prints the banner and the equation count for a mixed velocity-pressure model. EINGDAT is the
    ''' project save file name passed in by the caller.
    ''' </summary>
    Private Shared Sub NavierStokesHeader(ByVal Model As ModelData, ByRef EINGDAT As String, ByRef FNb As Integer)

        'Determine number of unknowns
        Dim node As Integer
        Dim nrNodes As Integer = 0
        For node = 1 To Model.NNGESGlobal
            ' Midside nodes carry two velocity unknowns and corner nodes also carry pressure: 4
            ' corner and 5 midside nodes give 12 + 10 = 22 equations.
            If Model.IsMidSide(node) Then
                nrNodes = nrNodes + 2
            Else
                nrNodes = nrNodes + 3
            End If
        Next node

        PrintLine(FNb, "*****************************************************************")
        PrintLine(FNb, "*                                                               *")
        PrintLine(FNb, "*                         L I S A                               *")
        PrintLine(FNb, "*                                                               *")
        PrintLine(FNb, "*              Linear Static Analysis System                    *")
        PrintLine(FNb, "*                                                               *")
        PrintLine(FNb, "*           > >      Analysis-results        < <                *")
        PrintLine(FNb, "*                                                               *")
        PrintLine(FNb, "*****************************************************************")
        PrintLine(FNb, "* FEM-Analysis-software                                         *")
        PrintLine(FNb, "*****************************************************************")
        PrintLine(FNb, "")
        PrintLine(FNb, "")
        PrintLine(FNb, "")

        PrintLine(FNb, "Name of file  : " & EINGDAT)
        PrintLine(FNb, "Date:           " & DateString)
        PrintLine(FNb, "Time:           " & TimeString)
        PrintLine(FNb, "Solver:")
        PrintLine(FNb, "            * UNSYMMETRIC")
        PrintLine(FNb, "Number of equations        :" & CStr(nrNodes))
        PrintLine(FNb, "")
        PrintLine(FNb, "")
        PrintLine(FNb, "ID           Velocity U       Velocity V        Pressure")
        PrintLine(FNb, "")
    End Sub

    ''' <summary>
    ''' Writes velocity U and V for every node, and pressure for nodes that are not midside,
    ''' matching the unknowns counted in the header.
    ''' </summary>
    Private Shared Sub NavierStokesResults(ByVal Model As ModelData, ByRef FNb As Integer)
        Dim node As Integer
        Dim pressure As Double
        Dim velocity_X As Double
        Dim velocity_Y As Double

        PrintLine(FNb, "Results for iteration: ")
        PrintLine(FNb, "")

        For node = 1 To Model.NNGESGlobal
            velocity_X = Model.NodeFieldValue(FieldValueType.VelocityX, node)
            velocity_Y = Model.NodeFieldValue(FieldValueType.VelocityY, node)

            ' Midside rows have two value columns and corner rows three; values are printed
            ' unrounded with CStr, 10 spaces apart.
            If Model.IsMidSide(node) Then
                PrintLine(FNb, node, TAB(10), CStr(velocity_X), SPC(10), CStr(velocity_Y))
            Else
                pressure = Model.NodeFieldValue(FieldValueType.Pressure, node)
                PrintLine(FNb, node, TAB(10), CStr(velocity_X), SPC(10), CStr(velocity_Y), SPC(10), CStr(pressure))
            End If
        Next node
    End Sub

    '*********************************************

    'Note that all postprocessing problems that deal with different
    'stressmeasures could be split from the basic problem before and then
    'solved. Could be used for some time to check the convergencion and speed
    'of the code to see that the plus is worth the effort
    'and because more complex problems Come under it, thus speed is Of
    'primary concern

    '*************************************************
    Private Shared Sub WriteOneDof(ByVal model As ModelData, ByVal outFileName As String)
        ' Only ThermalTransient3D prints one nodal table per stored time step; every other one-DOF
        ' type prints a single table with step number 0.
        Dim showAllTimeSteps As Boolean = model.AnalysisType = ModelDataBase.AnalysisTypeType.ThermalTransient3D

        Dim outFileNumber As Integer
        outFileNumber = FreeFile()
        ' The handle opened here is closed at the end of OneDofElementValues, so that method must
        ' stay the last call.
        FileOpen(outFileNumber, outFileName, OpenMode.Output)

        OneDofHeader(model, outFileNumber)
        If showAllTimeSteps Then
            Dim TimeStepNo As Integer
            ' Step 0 is skipped, as in the other transient writers; each later step gets its own
            ' block.
            For Each TimeStepNo In model.TimeSteps.ExistingTimeSteps
                If TimeStepNo > 0 Then
                    OneDofNodeValues(model, outFileNumber, TimeStepNo)
                End If
            Next TimeStepNo
        Else
            ' Step 0 tells OneDofNodeValues to read the steady solution from NodeFieldValue
            ' instead of TimeSteps.
            OneDofNodeValues(model, outFileNumber, 0)
        End If

        ' Element or derived nodal values follow the nodal table; this call also writes the CPU
        ' time and closes the file.
        OneDofElementValues(model, outFileNumber)


    End Sub

    Private Shared Sub OneDofHeader(ByVal Model As ModelData, ByVal OutFileNum As Integer)

        PrintLine(OutFileNum, "*****************************************************************")
        PrintLine(OutFileNum, "*                                                               *")
        PrintLine(OutFileNum, "*                         L I S A                               *")
        PrintLine(OutFileNum, "*                                                               *")
        PrintLine(OutFileNum, "*              Linear Static Analysis System                    *")
        PrintLine(OutFileNum, "*                                                               *")
        PrintLine(OutFileNum, "*           > >      Analysis-results        < <                *")
        PrintLine(OutFileNum, "*                                                               *")
        PrintLine(OutFileNum, "*****************************************************************")
        PrintLine(OutFileNum, "* FEM-Analysis-software                                         *")
        PrintLine(OutFileNum, "*****************************************************************")
        PrintLine(OutFileNum, "")
        PrintLine(OutFileNum, "")
        PrintLine(OutFileNum, "")

        PrintLine(OutFileNum, "Name of file:   ")
        PrintLine(OutFileNum, "Date:           " & DateString)
        PrintLine(OutFileNum, "Time:           " & TimeString)
        PrintLine(OutFileNum, "Solver:")
        PrintLine(OutFileNum, "            * PARDISO")

        ' Equation count equals the node count, one unknown per node.
        PrintLine(OutFileNum, "Number of equations        :" & CStr(Model.NNGESGlobal))

        PrintLine(OutFileNum, "Bandwidth                  : ")
        PrintLine(OutFileNum, "")

    End Sub

    ''' <summary>
    ''' Writes one nodal table for a single-unknown field. For step 0 the field kind depends on the
    ''' analysis type; for any other step the temperature of that time step is read.
    ''' </summary>
    Private Shared Sub OneDofNodeValues(ByVal Model As ModelData, ByVal OutFileNum As Integer, ByVal TimeStepNo As Integer)
        Dim STRRM As Integer
        Dim value As Double

        PrintLine(OutFileNum, "Loadcase : 1")
        PrintLine(OutFileNum, "")
        ' The increment is at least 1, so a steady run prints 1 while its time line prints 0 times
        ' the step size, which is 0.
        PrintLine(OutFileNum, "Increment: " & Math.Max(TimeStepNo, 1))
        PrintLine(OutFileNum, "")
        ' Time is the step number times TimeStepSize, for example step 4 with size 0.25 gives 1.
        PrintLine(OutFileNum, "Time     : " & Str(TimeStepNo * Model.TimeStepSize))
        PrintLine(OutFileNum, "")

        STRRM = 0
        ' Only potential flow, DC current and non-Newtonian velocity runs print a column heading;
        ' the other types go straight to the values.
        Select Case Model.AnalysisType
            Case ModelDataBase.AnalysisTypeType.PotentialFlow2D, ModelDataBase.AnalysisTypeType.PotentialFlow3D
                PrintLine(OutFileNum, "Node          Velocity-potential/Streamfunction")
            Case ModelDataBase.AnalysisTypeType.DCCurrent3D
                PrintLine(OutFileNum, "Element       Voltage")
            Case ModelDataBase.AnalysisTypeType.NonNewtonianVelocity
                PrintLine(OutFileNum, "Node          velocity")
        End Select


        PrintLine(OutFileNum, "")

        Dim node As Integer
        For node = 1 To Model.NNGESGlobal

            ' For step 0 each listed type reads its own field kind; a type not in the list leaves
            ' value unchanged from the previous node, starting at 0.
            If TimeStepNo = 0 Then
                Select Case Model.AnalysisType
                    Case ModelDataBase.AnalysisTypeType.PotentialFlow2D, ModelDataBase.AnalysisTypeType.PotentialFlow3D
                        value = Model.NodeFieldValue(FieldValueType.VelocityPotential, node)
                    Case ModelDataBase.AnalysisTypeType.DCCurrent3D, ModelDataBase.AnalysisTypeType.ElectroStatic2D, ModelDataBase.AnalysisTypeType.ElectroStatic3D
                        value = Model.NodeFieldValue(FieldValueType.ElectricVoltage, node)
                    Case ModelDataBase.AnalysisTypeType.MagnetoStatic2D
                        value = Model.NodeFieldValue(FieldValueType.MagneticFluxLines, node)
                    Case ModelDataBase.AnalysisTypeType.NonNewtonianVelocity
                        value = Model.NodeFieldValue(FieldValueType.VelocityZ, node)
                    Case ModelDataBase.AnalysisTypeType.ThermalSteady3D
                        value = Model.NodeFieldValue(FieldValueType.Temperature, node)
                End Select

            Else
                ' Nonzero steps are reached only for ThermalTransient3D, whose results are kept
                ' per step in TimeSteps.
                value = Model.TimeSteps(TimeStepNo, FieldValueType.Temperature, node)
            End If

            Print(OutFileNum, node)
            STRRM = STRRM + 1

            ' Values start at column 15 and are rounded half up to seven decimals, as in the
            ' displacement tables.
            Print(OutFileNum, TAB(15), Str(Int(value * 10000000.0# + 0.5) / 10000000.0#))
            PrintLine(OutFileNum, "")
        Next node
        PrintLine(OutFileNum, "")
    End Sub

    ''' <summary>
    ''' Writes derived results for some one-DOF analyses: averaged nodal velocities and pressure for
    ''' potential flow, or the current per element for DC current, then the CPU time, and closes the
    ''' file opened by WriteOneDof.
    ''' </summary>
    Private Shared Sub OneDofElementValues(ByVal Model As ModelData, ByVal OutFileNum As Integer)
        Dim STRM As Integer
        Dim SFF As Double
        SFF = 0.0#
        STRM = 0

        If Model.AnalysisType = ModelDataBase.AnalysisTypeType.PotentialFlow2D Then
            PrintLine(OutFileNum, "")
            ' Nodal averaged values are generated on the model before the velocity and pressure
            ' fields are read, so this table reflects the averaging done here.
            Model.FieldValues.GenerateNodalAveragedFieldValues(Model)
            PrintLine(OutFileNum, "Node             UU(in x)         VV(in y)         PRESS")
            For j = 1 To Model.NNGESGlobal
                ' Node numbers are padded to 14 characters; CStr adds no leading space, so node 7
                ' is followed by 13 spaces.
                STRM = 14 - Len(CStr(j))
                Print(OutFileNum, CStr(j), SPC(STRM))
                ' Rounds half up to six decimals; the rounded value is what is tested and printed.
                SFF = (Int(Model.NodeFieldValue(FieldValueType.VelocityX, j) * 1000000.0# + 0.5) / 1000000.0#) 'Strip an extra digit
                ' A rounded value equal to this exact constant is printed as 0.
                If SFF = 1.0633823966279327E+37 Then SFF = 0.0#
                STRM = 14 - Len(CStr(SFF))
                Print(OutFileNum, SPC(STRM + 1), CStr(SFF))
                SFF = (Int(Model.NodeFieldValue(FieldValueType.VelocityY, j) * 1000000.0# + 0.5) / 1000000.0#) 'Strip an extra digit
                If SFF = 1.0633823966279327E+37 Then SFF = 0.0#
                STRM = 14 - Len(CStr(SFF))
                Print(OutFileNum, SPC(STRM + 1), CStr(SFF))
                'druk
                SFF = (Int(Model.NodeFieldValue(FieldValueType.Pressure, j) * 1000000.0# + 0.5) / 1000000.0#) 'Strip an extra digit
                If SFF = 1.0633823966279327E+37 Then SFF = 0.0#
                STRM = 14 - Len(CStr(SFF))
                PrintLine(OutFileNum, SPC(STRM + 1), CStr(SFF))
            Next j
            PrintLine(OutFileNum, "")
        End If
        ' The 3D variant adds a Z velocity column; otherwise it matches the 2D table.
        If Model.AnalysisType = ModelDataBase.AnalysisTypeType.PotentialFlow3D Then
            PrintLine(OutFileNum, "")
            Model.FieldValues.GenerateNodalAveragedFieldValues(Model)
            PrintLine(OutFileNum, "Node           UU(in x)         VV(in y)       WW(in z)          PRESS")
            For j = 1 To Model.NNGESGlobal
                STRM = 14 - Len(CStr(j))
                Print(OutFileNum, CStr(j), SPC(STRM))
                SFF = (Int(Model.NodeFieldValue(FieldValueType.VelocityX, j) * 1000000.0# + 0.5) / 1000000.0#) 'Strip an extra digit
                If SFF = 1.0633823966279327E+37 Then SFF = 0.0#
                STRM = 14 - Len(CStr(SFF))
                Print(OutFileNum, SPC(STRM + 1), CStr(SFF))
                SFF = (Int(Model.NodeFieldValue(FieldValueType.VelocityY, j) * 1000000.0# + 0.5) / 1000000.0#) 'Strip an extra digit
                If SFF = 1.0633823966279327E+37 Then SFF = 0.0#
                STRM = 14 - Len(CStr(SFF))
                Print(OutFileNum, SPC(STRM + 1), CStr(SFF))
                SFF = (Int(Model.NodeFieldValue(FieldValueType.VelocityZ, j) * 1000000.0# + 0.5) / 1000000.0#) 'Strip an extra digit
                If SFF = 1.0633823966279327E+37 Then SFF = 0.0#
                STRM = 14 - Len(CStr(SFF))
                Print(OutFileNum, SPC(STRM + 1), CStr(SFF))
                'druk
                SFF = (Int(Model.NodeFieldValue(FieldValueType.Pressure, j) * 1000000.0# + 0.5) / 1000000.0#) 'Strip an extra digit
                If SFF = 1.0633823966279327E+37 Then SFF = 0.0#
                STRM = 14 - Len(CStr(SFF))
                PrintLine(OutFileNum, SPC(STRM + 1), CStr(SFF))
            Next j
            PrintLine(OutFileNum, "")
        End If
        ' DC current prints the current stored at local node 1 of each element; a value equal to
        ' the constant leaves the line empty after the label.
        If Model.AnalysisType = ModelDataBase.AnalysisTypeType.DCCurrent3D Then
            For J = 1 To Model.NEGESGlobal
                PrintLine(OutFileNum, "Element             :   " & J)
                If Model.FieldValues.ElementValue(FieldValueType.ElectricCurrent, J, 1) <> 1.0633823966279327E+37 Then
                    PrintLine(OutFileNum, "Electric current  :   " & CStr(Model.FieldValues.ElementValue(FieldValueType.ElectricCurrent, J, 1)))
                Else
                    PrintLine(OutFileNum, "Electric current  :   ")
                End If
                PrintLine(OutFileNum, "        ")
            Next J
            PrintLine(OutFileNum, "")
        End If

        ' Printed for every one-DOF type, even when neither table above applied.
        PrintLine(OutFileNum, "CPU-time = " & CStr(Model.SolveStats.EndTime.Subtract(Model.SolveStats.StartTime).TotalSeconds))
        ' Closes the handle opened in WriteOneDof.
        FileClose(OutFileNum)

    End Sub

    ''' <summary>
    ''' Writes the eigenvalue report: header, the list of angular frequencies, then one eigenvector
    ''' table per mode. With cyclic symmetry on a 3D three-DOF model the mode count is multiplied by
    ''' the number of nodal diameter cases.
    ''' </summary>
    Private Shared Sub WriteModalVibration(ByVal model As ModelData, ByVal outFileName As String)
        Dim displ As String
        Dim outFileNumber As Integer
        Dim modeNum As Integer
        Dim nodeNum As Integer
        Dim MaxNodalDiameter As Integer
        Dim CyBndry As Boolean

        outFileNumber = FreeFile()
        FileOpen(outFileNumber, outFileName, OpenMode.Output)

        ' Cyclic symmetry is considered only for Eigen3D3; every other type uses one nodal
        ' diameter case.
        If model.AnalysisType = ModelDataBase.AnalysisTypeType.Eigen3D3 Then
            If model.HasCyclicSymmetry Then
                CyBndry = True
            Else
                CyBndry = False
            End If
        Else
            CyBndry = False
        End If

        If CyBndry = True Then
            ' Both branches give the integer half of the segment count: 6 segments give 3, 7 give
            ' (7 - 1) \ 2 = 3.
            If (model.NumberOfCyclicSegments \ 2) * 2 = model.NumberOfCyclicSegments Then
                MaxNodalDiameter = model.NumberOfCyclicSegments \ 2
            Else
                MaxNodalDiameter = (model.NumberOfCyclicSegments - 1) \ 2
            End If
        Else
            MaxNodalDiameter = 0
        End If

        ' MaxNodalDiameter sets the mode count printed in the header, which must match the loops
        ' below.
        ModalHeader(model, outFileNumber, MaxNodalDiameter)

        'Writes frequencies 1 to number of frequencies for different
        'nodal diameter cases
        For modeNum = 1 To model.NumberOfModes * (MaxNodalDiameter + 1)
            ' The mode index is printed at column 20 and the frequency after 10 spaces; with 5
            ' modes and 6 segments the list runs from 1 to 5 times 4, which is 20.
            Print(outFileNumber, TAB(20), modeNum, SPC(10))
            PrintLine(outFileNumber, CStr(model.Modes.AngularFrequency(modeNum)))
        Next modeNum

        ' The heading depends only on the analysis type; an unknown type yields Nothing, which
        ' prints as an empty line.
        displ = ModalDisplacementHeader(model.AnalysisType)

        For nodeNum = 1 To model.NumberOfModes * (MaxNodalDiameter + 1)
            ' Each iteration writes one eigenvector table; the loop index is passed as the mode
            ' number.
            ModalVibrationNodeValues(model, outFileNumber, nodeNum, displ)
        Next nodeNum
        'Close the output file and quit
        FileClose(outFileNumber)

    End Sub

    ''' <summary>
    ''' Writes the modal response report: header, then the nodal displacements of each stored time
    ''' step after step 0. Passing -1 as the nodal diameter count makes the header print a mode
    ''' count of 0.
    ''' </summary>
    Private Shared Sub WriteModalResponse(ByVal model As ModelData, ByVal outFileName As String)

        Dim outFileNumber As Integer
        Dim timeStep As Integer
        Dim displ As String

        outFileNumber = FreeFile()
        FileOpen(outFileNumber, outFileName, OpenMode.Output)
        ModalHeader(model, outFileNumber, -1)

        displ = ModalDisplacementHeader(model.AnalysisType)

        ' Steps are written in the order ExistingTimeSteps yields them; step 0 is skipped.
        For Each timeStep In model.TimeSteps.ExistingTimeSteps
            If timeStep > 0 Then
                ModalResponseTimeStepNodeValues(model, outFileNumber, timeStep, displ)
            End If
        Next timeStep

        ' The CPU time label is printed without a value in this report.
        PrintLine(outFileNumber, "CPU-time = ")

        'Close the output file and quit
        FileClose(outFileNumber)

    End Sub

    ''' <summary>
    ''' Writes one time step of modal response: a time line, the heading, then per node its DOF
    ''' values rounded to seven decimals and separated by two spaces.
    ''' </summary>
    Private Shared Sub ModalResponseTimeStepNodeValues(ByVal model As ModelData, ByVal outFileNumber As Integer, ByVal timeStep As Integer, ByVal DISPL As String)
        Dim value As Double
        Dim node As Integer
        Dim fieldIndex As Integer

        PrintLine(outFileNumber, " ")
        ' Time is the step number times TimeStepSize, printed unrounded with CStr.
        PrintLine(outFileNumber, "Response of the system to a time varying force at time t = " & CStr(timeStep * model.TimeStepSize))
        PrintLine(outFileNumber, " ")
        PrintLine(outFileNumber, DISPL)
        PrintLine(outFileNumber, " ")


        For node = 1 To model.NNGESGlobal
            Print(outFileNumber, node)
            ' GetDOFsPerNode sets how many values each node row gets; the Select maps DOF index 1
            ' to 6 onto displacements and rotations for the modal type.
            For fieldIndex = 1 To model.GetDOFsPerNode
                Select Case model.AnalysisType
                    Case ModelDataBase.AnalysisTypeType.Modal2D

                        If fieldIndex = 1 Then value = model.TimeSteps(timeStep, FieldValueType.DisplacementX, node)
                        If fieldIndex = 2 Then value = model.TimeSteps(timeStep, FieldValueType.DisplacementY, node)

                    Case ModelDataBase.AnalysisTypeType.ModalBeam2D
                        If fieldIndex = 1 Then value = model.TimeSteps(timeStep, FieldValueType.DisplacementX, node)
                        If fieldIndex = 2 Then value = model.TimeSteps(timeStep, FieldValueType.DisplacementY, node)
                        If fieldIndex = 3 Then value = model.TimeSteps(timeStep, FieldValueType.RotationZ, node)

                    Case ModelDataBase.AnalysisTypeType.Modal3D3
                        If fieldIndex = 1 Then value = model.TimeSteps(timeStep, FieldValueType.DisplacementX, node)
                        If fieldIndex = 2 Then value = model.TimeSteps(timeStep, FieldValueType.DisplacementY, node)
                        If fieldIndex = 3 Then value = model.TimeSteps(timeStep, FieldValueType.DisplacementZ, node)

                    Case ModelDataBase.AnalysisTypeType.Modal3D6
                        If fieldIndex = 1 Then value = model.TimeSteps(timeStep, FieldValueType.DisplacementX, node)
                        If fieldIndex = 2 Then value = model.TimeSteps(timeStep, FieldValueType.DisplacementY, node)
                        If fieldIndex = 3 Then value = model.TimeSteps(timeStep, FieldValueType.DisplacementZ, node)
                        If fieldIndex = 4 Then value = model.TimeSteps(timeStep, FieldValueType.RotationX, node)
                        If fieldIndex = 5 Then value = model.TimeSteps(timeStep, FieldValueType.RotationY, node)
                        If fieldIndex = 6 Then value = model.TimeSteps(timeStep, FieldValueType.RotationZ, node)
                End Select

                ' value keeps the previous DOF's value when no Case sets it, since it is declared
                ' once outside the loops.
                Print(outFileNumber, Str(Int(value * 10000000.0# + 0.5) / 10000000.0#) & "  ")
            Next fieldIndex
            PrintLine(outFileNumber, "")
        Next node
        PrintLine(outFileNumber, "")
    End Sub


    ''' <summary>
    ''' Prints the banner, solver names and mode count for eigen and modal reports. The mode count
    ''' is NumberOfModes times maxNodalDiameter plus one, for example 10 modes with 3 nodal
    ''' diameters print 40.
    ''' </summary>
    Private Shared Sub ModalHeader(ByVal model As ModelData, ByVal outFileNumber As Integer, ByVal maxNodalDiameter As Integer)

        PrintLine(outFileNumber, "*****************************************************************")
        PrintLine(outFileNumber, "*                                                               *")
        PrintLine(outFileNumber, "*                         L I S A                               *")
        PrintLine(outFileNumber, "*                                                               *")
        PrintLine(outFileNumber, "*              Linear Static Analysis System                    *")
        PrintLine(outFileNumber, "*                                                               *")
        PrintLine(outFileNumber, "*           > >      Analysis-results        < <                *")
        PrintLine(outFileNumber, "*                                                               *")
        PrintLine(outFileNumber, "*****************************************************************")
        PrintLine(outFileNumber, "* FEM-Analysis-software                                         *")
        PrintLine(outFileNumber, "*****************************************************************")
        PrintLine(outFileNumber, "")
        PrintLine(outFileNumber, "")
        PrintLine(outFileNumber, "")
        PrintLine(outFileNumber, "Name of file :  " & CommonCode.Project.SaveFileName)
        PrintLine(outFileNumber, "Date:           " & DateString)
        PrintLine(outFileNumber, "Time:           " & TimeString)
        PrintLine(outFileNumber, "Solver:")
        ' The iterative solver prints ARPACK; the direct solver prints LAPACK and also the mode
        ' superposition line.
        If model.DecideEigenSolver = EigenMatrixSolverType.ITERATIVE Then
            PrintLine(outFileNumber, "            * ARPACK                                ")
        End If
        If model.DecideEigenSolver = EigenMatrixSolverType.DIRECT Then
            PrintLine(outFileNumber, "            * LAPACK")
        End If
        If model.DecideEigenSolver = EigenMatrixSolverType.DIRECT Then
            PrintLine(outFileNumber, "            * Mode Superposition Method")
        End If

        PrintLine(outFileNumber, "Number of equations        :")

        PrintLine(outFileNumber, "Bandwidth                  :N/A")
        ' With maxNodalDiameter at -1 the product is 0, so the modal response header shows 0.
        PrintLine(outFileNumber, "Number of modes            :" & CStr(model.NumberOfModes * (maxNodalDiameter + 1)))
        PrintLine(outFileNumber, "")

        PrintLine(outFileNumber, " ")
        PrintLine(outFileNumber, "Eigenvalues are:")
        PrintLine(outFileNumber, " ")

    End Sub

    ''' <summary>
    ''' Returns the eigenvector and response table heading for the analysis type; a type outside the
    ''' listed Cases returns Nothing.
    ''' </summary>
    Private Shared Function ModalDisplacementHeader(ByVal analysisType As ModelDataBase.AnalysisTypeType) As String
        Dim displ As String
        Select Case analysisType
            Case ModelDataBase.AnalysisTypeType.Eigen2D, ModelDataBase.AnalysisTypeType.Modal2D
                displ = "Node          U(in x)        V(in y)"
            Case ModelDataBase.AnalysisTypeType.EigenBeam2D, ModelDataBase.AnalysisTypeType.ModalBeam2D, ModelDataBase.AnalysisTypeType.BucklingBeam2D
                displ = "Node          U(in x)        V(in y)        PHI(Z-ROT)"
            Case ModelDataBase.AnalysisTypeType.Eigen3D3, ModelDataBase.AnalysisTypeType.Modal3D3
                displ = "Node          U(in x)        V(in y)        W(in z)"
            Case ModelDataBase.AnalysisTypeType.Eigen3D6, ModelDataBase.AnalysisTypeType.Modal3D6
                displ = "Node          U(in x)        V(in y)        W(in z)       PHI(X-ROT)       PHI(Y-ROT)         PHI(Z-ROT)"
            Case ModelDataBase.AnalysisTypeType.HelmholtzMembrane, ModelDataBase.AnalysisTypeType.HelmholtzAcoustic2D, ModelDataBase.AnalysisTypeType.HelmholtzAcoustic3D
                displ = "Node          U"
        End Select
        ' Callers print this string directly as a line.
        Return displ
    End Function


    ''' <summary>
    ''' Writes one eigenvector table: per node, the mode's components at columns 18, 36, 54, 72, 90
    ''' and 108 as needed for the analysis type.
    ''' </summary>
    Private Shared Sub ModalVibrationNodeValues(ByVal model As ModelData, ByVal outFileNumber As Integer, ByVal modeNumber As Integer, ByVal DISPL As String)
        Dim nodeNum As Integer

        PrintLine(outFileNumber, "")
        PrintLine(outFileNumber, "Eigenvector for MODE: " & CStr(modeNumber))
        PrintLine(outFileNumber, "")
        PrintLine(outFileNumber, DISPL)
        PrintLine(outFileNumber, "")

        For nodeNum = 1 To model.NNGESGlobal
            Print(outFileNumber, nodeNum)
            Select Case model.AnalysisType
                Case ModelDataBase.AnalysisTypeType.Eigen2D
                    ' CSng shortens each component to single precision before CStr turns it into
                    ' text, so about seven significant digits are printed.
                    Print(outFileNumber, TAB(18), CStr(CSng(model.Modes(modeNumber, FieldValueType.DisplacementX, nodeNum))))
                    Print(outFileNumber, TAB(36), CStr(CSng(model.Modes(modeNumber, FieldValueType.DisplacementY, nodeNum))))
                Case ModelDataBase.AnalysisTypeType.EigenBeam2D
                    Print(outFileNumber, TAB(18), CStr(CSng(model.Modes(modeNumber, FieldValueType.DisplacementX, nodeNum))))
                    Print(outFileNumber, TAB(36), CStr(CSng(model.Modes(modeNumber, FieldValueType.DisplacementY, nodeNum))))
                    Print(outFileNumber, TAB(54), CStr(CSng(model.Modes(modeNumber, FieldValueType.RotationZ, nodeNum))))
                Case ModelDataBase.AnalysisTypeType.Eigen3D3
                    Print(outFileNumber, TAB(18), CStr(CSng(model.Modes(modeNumber, FieldValueType.DisplacementX, nodeNum))))
                    Print(outFileNumber, TAB(36), CStr(CSng(model.Modes(modeNumber, FieldValueType.DisplacementY, nodeNum))))
                    Print(outFileNumber, TAB(54), CStr(CSng(model.Modes(modeNumber, FieldValueType.DisplacementZ, nodeNum))))
                Case ModelDataBase.AnalysisTypeType.Eigen3D6
                    Print(outFileNumber, TAB(18), CStr(CSng(model.Modes(modeNumber, FieldValueType.DisplacementX, nodeNum))))
                    Print(outFileNumber, TAB(36), CStr(CSng(model.Modes(modeNumber, FieldValueType.DisplacementY, nodeNum))))
                    Print(outFileNumber, TAB(54), CStr(CSng(model.Modes(modeNumber, FieldValueType.DisplacementZ, nodeNum))))
                    Print(outFileNumber, TAB(72), CStr(CSng(model.Modes(modeNumber, FieldValueType.RotationX, nodeNum))))
                    Print(outFileNumber, TAB(90), CStr(CSng(model.Modes(modeNumber, FieldValueType.RotationY, nodeNum))))
                    Print(outFileNumber, TAB(108), CStr(CSng(model.Modes(modeNumber, FieldValueType.RotationZ, nodeNum))))

                ' Acoustic types print one pressure column and the membrane prints one Z
                ' displacement column, both at column 18.
                Case ModelDataBase.AnalysisTypeType.HelmholtzAcoustic2D, ModelDataBase.AnalysisTypeType.HelmholtzAcoustic3D
                    Print(outFileNumber, TAB(18), CStr(CSng(model.Modes(modeNumber, FieldValueType.Pressure, nodeNum))))
                Case ModelDataBase.AnalysisTypeType.HelmholtzMembrane
                    Print(outFileNumber, TAB(18), CStr(CSng(model.Modes(modeNumber, FieldValueType.DisplacementZ, nodeNum))))
            End Select
            PrintLine(outFileNumber, "")
        Next nodeNum

    End Sub


End Class
