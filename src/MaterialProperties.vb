''' <summary>
''' Stores one material of a model: a flat array of scalar properties indexed by MaterialProp, five
''' category types (geometric, mechanical, thermal, fluid, electromagnetic), per-layer laminate data
''' and temperature tables for conductivity and specific heat. ReadLimlFile fills this state from a
''' mat XML element and converts v7 attribute names and types as it goes. WriteLimlFile writes the
''' state back in either format version, so the PropName strings and the TypeFromName and
''' GetTypeName pairs must stay matched. Calculations read it through ElasticityMatrix and the
''' CalcThermalConductivity and CalcSpecificHeat functions, which choose a formula by the current
''' category type. ErrorCheck runs when ManagerTreeNode builds the tree node and checks the types
''' against the elements that use this material. Two view flags record pending refreshes: New and
''' Clear set both, Rename sets the manager flag, and ManagerTreeNode and RenderGraphics each clear
''' one.
''' </summary>
Friend Class MaterialProperties
    ''' <summary>
    ''' Refresh flags for the manager tree and the graphics. New and Clear set both to True, Rename
    ''' sets Manager, ManagerTreeNode clears Manager, RenderGraphics clears Graphics, and the two
    ''' DoesItNeed functions report them.
    ''' </summary>
    Private ViewChanges As ViewNotificationType
    ''' <summary>
    ''' After construction only Rename changes this. DeepCopy copies it, and Clear leaves it
    ''' untouched.
    ''' </summary>
    Private _Name As String
    Public ReadOnly Property Name() As String
        Get
            Return _Name
        End Get
    End Property
    ''' <summary>
    ''' Table from temperature to thermal conductivity. SortedList keeps its keys in ascending
    ''' order, so index 1 of the TempDepTC accessors is the lowest temperature. Assigning to a
    ''' temperature already present replaces its value instead of adding a second entry.
    ''' </summary>
    Private TempDepCond As SortedList = New SortedList
    ''' <summary>
    ''' Table from temperature to specific heat. It keeps the same ordering and replace-on-duplicate
    ''' rules as TempDepCond and is read back through the TempDepCp accessors.
    ''' </summary>
    Private TempDepCp As SortedList = New SortedList
    ''' <summary>
    ''' Layer count used by every layer accessor and by the laminate loops. It can be lower than the
    ''' number of columns in LayerData, because that array only grows.
    ''' </summary>
    Private _NumberOfLayers As Integer = 0
    ''' <summary>
    ''' Layer table. Rows 1 to 8 hold thickness, fibre angle, E1, E2, Nu12, G12, G23 and G31, and
    ''' each column is a layer number, so column 0 stays unused. Layers sit on the second dimension
    ''' because ReDim Preserve can only resize the last one. An upper bound of -1 starts the table
    ''' with no columns.
    ''' </summary>
    Private LayerData(10, -1) As Double
    ''' <summary>
    ''' One entry per MaterialProp value up to LastEM, each with a Value and an IsPresent flag.
    ''' WriteLimlFile writes only the entries whose flag is set, while ErrorCheck tests Value alone.
    ''' </summary>
    Private Properties(MaterialProp.LastEM) As MaterialProperty
    ''' <summary>
    ''' Each of the five category types starts as NoType. WriteLimlFile leaves out a category
    ''' element entirely while its type is NoType, and ErrorCheck validates each type against the
    ''' shapes of the elements that use this material.
    ''' </summary>
    Private _GeometricType As GeometricPropertiesType = GeometricPropertiesType.NoType
    Public Property GeometricType() As GeometricPropertiesType
        Get
            Return _GeometricType
        End Get
        Set(ByVal value As GeometricPropertiesType)
            _GeometricType = value
        End Set
    End Property
    Private _MechanicalType As MechanicalPropertiesType = MechanicalPropertiesType.NoType
    Public Property MechanicalType() As MechanicalPropertiesType
        Get
            Return _MechanicalType
        End Get
        Set(ByVal value As MechanicalPropertiesType)
            _MechanicalType = value
        End Set
    End Property
    Private _ThermalType As ThermalPropertiesType = ThermalPropertiesType.NoType
    Public Property ThermalType() As ThermalPropertiesType
        Get
            Return _ThermalType
        End Get
        Set(ByVal value As ThermalPropertiesType)
            _ThermalType = value
        End Set
    End Property
    Private _FluidType As FluidPropertiesType = FluidPropertiesType.NoType
    Public Property FluidType() As FluidPropertiesType
        Get
            Return _FluidType
        End Get
        Set(ByVal value As FluidPropertiesType)
            _FluidType = value
        End Set
    End Property
    Private _EMType As ElectromagneticPropertiesType = ElectromagneticPropertiesType.NoType
    Public Property EMType() As ElectromagneticPropertiesType
        Get
            Return _EMType
        End Get
        Set(ByVal value As ElectromagneticPropertiesType)
            _EMType = value
        End Set
    End Property
    ''' <summary>
    ''' Default property, so material(MaterialProp.X) reads or writes the stored Value by enum
    ''' index. The index must fall within the array's range, which ends at LastEM, or the access
    ''' throws.
    ''' </summary>
    Default Public Property Prop(ByVal PropertyID As MaterialProp) As Double
        Get
            Return Properties(PropertyID).Value
        End Get
        Set(ByVal value As Double)
            Properties(PropertyID).Value = value
        End Set
    End Property
    ''' <summary>
    ''' Reports only the IsPresent flag, not whether the value is nonzero. ErrorCheck instead tests
    ''' Value = 0, so the two checks can disagree about the same property.
    ''' </summary>
    Public ReadOnly Property HasProp(ByVal PropertyID As MaterialProp) As Boolean
        Get
            Return Properties(PropertyID).IsPresent
        End Get
    End Property
    ''' <summary>
    ''' Drops a property so that HasProp returns False and WriteLimlFile leaves it out. ReadLimlFile
    ''' uses this when it discards thermal expansion data from anisotropic materials.
    ''' </summary>
    Private Sub RemoveProp(ByVal propertyId As MaterialProp)
        Properties(propertyId).Value = 0
        Properties(propertyId).IsPresent = False
    End Sub
    ''' <summary>
    ''' Both refresh flags start True, so a new material reports that it needs a manager node and a
    ''' graphics render.
    ''' </summary>
    Public Sub New()
        ViewChanges.Manager = True
        ViewChanges.Graphics = True
    End Sub
    ''' <summary>
    ''' Builds an independent working copy. It clones the property array, both temperature tables
    ''' and the layer array, copies the scalar state and the name, and then records the result in
    ''' this instance's CopyOfMe. The copy's own CopyOfMe stays Nothing.
    ''' </summary>
    Public Function DeepCopy() As MaterialProperties
        ' Make a fully working copy of the material
        Dim result As MaterialProperties = New MaterialProperties
        result.Properties = CType(Properties.Clone, MaterialProperty())
        result.GeometricType = GeometricType
        result.MechanicalType = MechanicalType
        result.ThermalType = ThermalType
        result.FluidType = FluidType
        result.EMType = EMType
        ' SortedList.Clone makes a new list with the same entries, so adding temperatures to the
        ' copy's tables does not change this material's tables.
        result.TempDepCond = CType(TempDepCond.Clone, SortedList)
        result.TempDepCp = CType(TempDepCp.Clone, SortedList)
        ' The count and the layer array are copied together, so the copy's array capacity and
        ' stored columns match its count.
        result._NumberOfLayers = _NumberOfLayers
        result.LayerData = CType(LayerData.Clone, Double(,))
        ' ViewChanges is a structure, so this assignment copies both flags as they stand at the
        ' time of copying.
        result.ViewChanges = ViewChanges
        result._Name = _Name
        ' Each DeepCopy call overwrites this, so CopyOfMe returns only the most recent copy. It is
        ' Nothing until the first call.
        _CopyOfMe = result
        Return result
    End Function
    Private _CopyOfMe As MaterialProperties
    Public ReadOnly Property CopyOfMe() As MaterialProperties
        Get
            Return _CopyOfMe
        End Get
    End Property
    ''' <summary>
    ''' Resets everything to the state of a new material except _Name and _CopyOfMe, and sets both
    ''' refresh flags. Because ReDim runs without Preserve, the old layer columns and property
    ''' entries are discarded rather than kept.
    ''' </summary>
    Public Sub Clear()
        ViewChanges.Graphics = True
        ViewChanges.Manager = True
        TempDepCond = New SortedList
        TempDepCp = New SortedList
        _NumberOfLayers = 0
        ReDim LayerData(10, -1)
        ReDim Properties(MaterialProp.LastEM)
        _GeometricType = GeometricPropertiesType.NoType
        _MechanicalType = MechanicalPropertiesType.NoType
        _ThermalType = ThermalPropertiesType.NoType
        _FluidType = FluidPropertiesType.NoType
        _EMType = ElectromagneticPropertiesType.NoType
    End Sub
    ''' <summary>
    ''' True after New, Clear or Rename, until ManagerTreeNode runs.
    ''' </summary>
    Public Function DoesItNeedToRefreshManager() As Boolean
        Return ViewChanges.Manager
    End Function
    ''' <summary>
    ''' True after New or Clear, until RenderGraphics runs. DeepCopy carries the current value over
    ''' to the copy.
    ''' </summary>
    Public Function DoesItNeedToRenderGraphics() As Boolean
        Return ViewChanges.Graphics
    End Function
    ''' <summary>
    ''' Marks the graphics as drawn. DoesItNeedToRenderGraphics then returns False until Clear sets
    ''' the flag again.
    ''' </summary>
    Public Sub RenderGraphics()
        ViewChanges.Graphics = False
    End Sub
    ''' <summary>
    ''' Calculate and return the stress strain matrix for all except for tapered general section beam elements
    ''' </summary>
    ''' <remarks>for tapered general section beam elements see <see cref="BeamElementsTaperedGeneralSection.ElasticityMatrix">ElasticityMatrix</see></remarks>
    Public Function ElasticityMatrix() As Double(,)
        ' Builds a 7 by 7 array whose row 0 and column 0 stay zero, so entries 1 to 6 use 1-based
        ' indices: three normal directions followed by three shear terms. Mechanical types other
        ' than the three handled below, such as Laminate, AnisotropicPlate, Spring or NoType,
        ' return an all-zero matrix. Modulus is a scale factor whose meaning differs in each
        ' branch.
        Dim Modulus As Double
        Dim SSM(6, 6) As Double
        If MechanicalType = MechanicalPropertiesType.Isotropic Then
            Dim PR As Double = Prop(MaterialProp.PoissonRatio)
            ' Isotropic case: Modulus = E/((1+PR)(1-2PR)), with E taken from FirstMechanical,
            ' whose file name is youngsmodulus. For E = 200 and PR = 0.25 this gives 200/0.625 =
            ' 320. The diagonal is then 320*0.75 = 240, the couplings are 80, and the shear terms
            ' are 320*0.25 = 80, which equals E/(2(1+PR)). A PR of 0.5 makes the denominator zero,
            ' and the entries become non-finite.
            Modulus = Prop(MaterialProp.FirstMechanical) / ((1 + PR) * (1 - 2 * PR))
            SSM(1, 1) = Modulus * (1 - PR)
            SSM(1, 2) = Modulus * PR
            SSM(1, 3) = Modulus * PR
            SSM(2, 1) = Modulus * PR
            SSM(2, 2) = Modulus * (1 - PR)
            SSM(2, 3) = Modulus * PR
            SSM(3, 1) = Modulus * PR
            SSM(3, 2) = Modulus * PR
            SSM(3, 3) = Modulus * (1 - PR)
            SSM(4, 4) = Modulus * ((1 - 2 * PR) / 2)
            SSM(5, 5) = Modulus * ((1 - 2 * PR) / 2)
            SSM(6, 6) = Modulus * ((1 - 2 * PR) / 2)
        ElseIf MechanicalType = MechanicalPropertiesType.Orthotropic Then ' (Transversely isotropic)
            Dim e1 As Double = Prop(MaterialProp.YoungsModulusU)
            Dim e2 As Double = Prop(MaterialProp.YoungsModulusV)
            Dim e3 As Double = Prop(MaterialProp.YoungsModulusW)
            Dim PR12 As Double = Prop(MaterialProp.PoissonRatioUV)
            Dim PR21 As Double
            Dim PR23 As Double = Prop(MaterialProp.PoissonRatioVW)
            Dim PR31 As Double = Prop(MaterialProp.PoissonRatioWU)
            ' The minor Poisson ratios are derived from the stored major ones by reciprocity: PR21
            ' = PR12*e2/e1, and likewise PR32 and PR13. Only three ratios are therefore read from
            ' the properties. Any zero modulus makes these divisions non-finite.
            PR21 = PR12 * e2 / e1
            Dim PR32 As Double = PR23 * e3 / e2
            Dim PR13 As Double = PR31 * e1 / e3
            ' Modulus here is the determinant-like term divided by e1*e2*e3. Each normal entry
            ' then divides by the product of two moduli and Modulus. With all Poisson ratios 0,
            ' Modulus = 1/(e1*e2*e3) and SSM(1,1) = 1/(e2*e3/(e1*e2*e3)) = e1. In the same way
            ' SSM(2,2) = e2 and SSM(3,3) = e3, and every coupling is 0.
            Modulus = (1 - PR12 * PR21 - PR23 * PR32 - PR31 * PR13 - 2 * PR12 * PR23 * PR31) / (e1 * e2 * e3)
            SSM(1, 1) = (1 - PR23 * PR32) / (e2 * e3 * Modulus)
            SSM(1, 2) = (PR21 + PR31 * PR23) / (e2 * e3 * Modulus)
            SSM(1, 3) = (PR31 + PR21 * PR32) / (e2 * e3 * Modulus)
            ' Lower-triangle entries are copied from their upper mirrors, which keeps the matrix
            ' symmetric.
            SSM(2, 1) = SSM(1, 2)
            SSM(2, 2) = (1 - PR31 * PR13) / (e3 * e1 * Modulus)
            SSM(2, 3) = (PR32 + PR31 * PR12) / (e3 * e1 * Modulus)
            SSM(3, 1) = SSM(1, 3)
            SSM(3, 2) = SSM(2, 3)
            SSM(3, 3) = (1 - PR12 * PR21) / (e1 * e2 * Modulus)
            ' The shear diagonal takes the stored shear moduli directly, in the order UV, VW, WU,
            ' with no scaling by Modulus.
            SSM(4, 4) = Prop(MaterialProp.ShearModulusUV)
            SSM(5, 5) = Prop(MaterialProp.ShearModulusVW)
            SSM(6, 6) = Prop(MaterialProp.ShearModulusWU)
        ElseIf MechanicalType = MechanicalPropertiesType.AnisotropicSolid Then
            ' Anisotropic solid: the 21 stored sQ coefficients fill the upper triangle, and each
            ' lower entry is copied from its mirror, so the result is symmetric by construction
            ' whatever values are stored.
            SSM(1, 1) = Prop(MaterialProp.sQ11)
            SSM(1, 2) = Prop(MaterialProp.sQ12)
            SSM(1, 3) = Prop(MaterialProp.sQ13)
            SSM(1, 4) = Prop(MaterialProp.sQ14)
            SSM(1, 5) = Prop(MaterialProp.sQ15)
            SSM(1, 6) = Prop(MaterialProp.sQ16)
            SSM(2, 1) = SSM(1, 2)
            SSM(2, 2) = Prop(MaterialProp.sQ22)
            SSM(2, 3) = Prop(MaterialProp.sQ23)
            SSM(2, 4) = Prop(MaterialProp.sQ24)
            SSM(2, 5) = Prop(MaterialProp.sQ25)
            SSM(2, 6) = Prop(MaterialProp.sQ26)
            SSM(3, 1) = SSM(1, 3)
            SSM(3, 2) = SSM(2, 3)
            SSM(3, 3) = Prop(MaterialProp.sQ33)
            SSM(3, 4) = Prop(MaterialProp.sQ34)
            SSM(3, 5) = Prop(MaterialProp.sQ35)
            SSM(3, 6) = Prop(MaterialProp.sQ36)
            SSM(4, 1) = SSM(1, 4)
            SSM(4, 2) = SSM(2, 4)
            SSM(4, 3) = SSM(3, 4)
            SSM(4, 4) = Prop(MaterialProp.sQ44)
            SSM(4, 5) = Prop(MaterialProp.sQ45)
            SSM(4, 6) = Prop(MaterialProp.sQ46)
            SSM(5, 1) = SSM(1, 5)
            SSM(5, 2) = SSM(2, 5)
            SSM(5, 3) = SSM(3, 5)
            SSM(5, 4) = SSM(4, 5)
            SSM(5, 5) = Prop(MaterialProp.sQ55)
            SSM(5, 6) = Prop(MaterialProp.sQ56)
            SSM(6, 1) = SSM(1, 6)
            SSM(6, 2) = SSM(2, 6)
            SSM(6, 3) = SSM(3, 6)
            SSM(6, 4) = SSM(4, 6)
            SSM(6, 5) = SSM(5, 6)
            SSM(6, 6) = Prop(MaterialProp.sQ66)
        End If
        Return SSM
    End Function

#Region "Anisotropic Layers"
    ''' <summary>
    ''' Setting the count grows LayerData to twice the requested count whenever the current last
    ''' column index is below the request, so raising the count one layer at a time does not
    ''' reallocate on every step. From an empty table, setting 3 gives columns 0 to 6. Lowering the
    ''' count never shrinks the array or clears the values above it, so those values are still there
    ''' if the count rises again.
    ''' </summary>
    Public Property NumberOfLayers() As Integer
        Get
            Return _NumberOfLayers
        End Get
        Set(ByVal value As Integer)
            _NumberOfLayers = value
            If UBound(LayerData, 2) < value Then
                ReDim Preserve LayerData(10, value * 2)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Layer numbers are 1-based. Reading past the count returns 0 instead of throwing, unlike the
    ''' modulus accessors below. Writing past the count first raises NumberOfLayers to that layer,
    ''' which may resize LayerData, so any skipped layers become part of the count.
    ''' </summary>
    Public Property Thickness(ByVal LayerNum As Integer) As Double
        Get
            If LayerNum <= _NumberOfLayers Then
                Return LayerData(1, LayerNum)
            End If
            Return 0.0#
        End Get
        Set(ByVal value As Double)
            If LayerNum > _NumberOfLayers Then NumberOfLayers = LayerNum
            LayerData(1, LayerNum) = value
        End Set
    End Property
    ''' <summary>
    ''' Uses row 2 and follows the same read and write rules as Thickness, including returning 0
    ''' past the count.
    ''' </summary>
    Public Property FibreAngle(ByVal LayerNum As Integer) As Double
        Get
            If LayerNum <= _NumberOfLayers Then
                Return (LayerData(2, LayerNum))
            End If
            Return 0.0#
        End Get
        Set(ByVal value As Double)
            If LayerNum > _NumberOfLayers Then NumberOfLayers = LayerNum
            LayerData(2, LayerNum) = value
        End Set
    End Property
    ''' <summary>
    ''' Uses row 3. Reading a layer above NumberOfLayers throws, so readers must stay within 1 to
    ''' NumberOfLayers. Writing above it extends the count the same way Thickness does.
    ''' </summary>
    Public Property LayerE1(ByVal LayerNum As Integer) As Double
        Get
            If LayerNum <= _NumberOfLayers Then
                Return LayerData(3, LayerNum)
            Else
                Throw New Exception("E628743") ' "Internal error"))
            End If
        End Get
        Set(ByVal value As Double)
            If LayerNum > _NumberOfLayers Then NumberOfLayers = LayerNum
            LayerData(3, LayerNum) = value
        End Set
    End Property
    ''' <summary>
    ''' Uses row 4, with the same read and write rules as LayerE1.
    ''' </summary>
    Public Property LayerE2(ByVal LayerNum As Integer) As Double
        Get
            If LayerNum <= _NumberOfLayers Then
                Return LayerData(4, LayerNum)
            Else
                Throw New Exception("E628744") ' "Internal error"))
            End If
        End Get
        Set(ByVal value As Double)
            If LayerNum > _NumberOfLayers Then NumberOfLayers = LayerNum
            LayerData(4, LayerNum) = value
        End Set
    End Property
    ''' <summary>
    ''' Uses row 5, with the same read and write rules as LayerE1.
    ''' </summary>
    Public Property LayerNu12(ByVal LayerNum As Integer) As Double
        Get
            If LayerNum <= _NumberOfLayers Then
                Return LayerData(5, LayerNum)
            Else
                Throw New Exception("E628745") ' "Internal error"))
            End If
        End Get
        Set(ByVal value As Double)
            If LayerNum > _NumberOfLayers Then NumberOfLayers = LayerNum
            LayerData(5, LayerNum) = value
        End Set
    End Property
    ''' <summary>
    ''' Uses row 6, with the same read and write rules as LayerE1.
    ''' </summary>
    Public Property LayerG12(ByVal LayerNum As Integer) As Double
        Get
            If LayerNum <= _NumberOfLayers Then
                Return LayerData(6, LayerNum)
            Else
                Throw New Exception("E628746") ' "Internal error"))
            End If
        End Get
        Set(ByVal value As Double)
            If LayerNum > _NumberOfLayers Then NumberOfLayers = LayerNum
            LayerData(6, LayerNum) = value
        End Set
    End Property
    ''' <summary>
    ''' Uses row 7, with the same read and write rules as LayerE1.
    ''' </summary>
    Public Property LayerG23(ByVal LayerNum As Integer) As Double
        Get
            If LayerNum <= _NumberOfLayers Then
                Return LayerData(7, LayerNum)
            Else
                Throw New Exception("E628747") ' "Internal error"))
            End If
        End Get
        Set(ByVal value As Double)
            If LayerNum > _NumberOfLayers Then NumberOfLayers = LayerNum
            LayerData(7, LayerNum) = value
        End Set
    End Property
    ''' <summary>
    ''' Uses row 8, with the same read and write rules as LayerE1.
    ''' </summary>
    Public Property LayerG31(ByVal LayerNum As Integer) As Double
        Get
            If LayerNum <= _NumberOfLayers Then
                Return LayerData(8, LayerNum)
            Else
                Throw New Exception("E628748") ' "Internal error"))
            End If
        End Get
        Set(ByVal value As Double)
            If LayerNum > _NumberOfLayers Then NumberOfLayers = LayerNum
            LayerData(8, LayerNum) = value
        End Set
    End Property
#End Region

#Region "Temperature dependent properties"
    ''' <summary>
    ''' Adds or replaces the conductivity at exactly this temperature key. Keys are compared as
    ''' exact doubles, and nothing is interpolated on write.
    ''' </summary>
    Public WriteOnly Property TempDepThermalConductivity(ByVal Temp As Double) As Double
        Set(ByVal value As Double)
            TempDepCond(Temp) = value
        End Set
    End Property
    ''' <summary>
    ''' Adds or replaces the specific heat at exactly this temperature key, under the same rules as
    ''' the conductivity table.
    ''' </summary>
    Public WriteOnly Property TempDepSpecificHeat(ByVal Temp As Double) As Double
        Set(ByVal value As Double)
            TempDepCp(Temp) = value
        End Set
    End Property

    Public Function NumberOfTempDepTCs() As Integer
        Return TempDepCond.Count
    End Function
    Public Function NumberOfTempDepCps() As Integer
        Return TempDepCp.Count
    End Function

    ''' <summary>
    ''' The 1-based Index is turned into the SortedList's 0-based position. An index outside 1 to
    ''' NumberOfTempDepTCs throws ArgumentOutOfRangeException. Entries come back in ascending
    ''' temperature order.
    ''' </summary>
    Public ReadOnly Property TempDepTCTemp(ByVal Index As Integer) As Double
        Get
            Return CType(TempDepCond.GetKey(Index - 1), Double)
        End Get
    End Property

    ''' <summary>
    ''' Used together with TempDepTCTemp at the same Index, it returns the conductivity stored for
    ''' that temperature.
    ''' </summary>
    Public ReadOnly Property TempDepTCValue(ByVal Index As Integer) As Double
        Get
            Return CType(TempDepCond.GetByIndex(Index - 1), Double)
        End Get
    End Property
    ''' <summary>
    ''' The 1-based position in the specific heat table, in ascending temperature order; indexes
    ''' outside 1 to NumberOfTempDepCps throw.
    ''' </summary>
    Public ReadOnly Property TempDepCpTemp(ByVal Index As Integer) As Double
        Get
            Return CType(TempDepCp.GetKey(Index - 1), Double)
        End Get
    End Property

    ''' <summary>
    ''' Used together with TempDepCpTemp at the same Index, it returns the specific heat stored for
    ''' that temperature.
    ''' </summary>
    Public ReadOnly Property TempDepCpValue(ByVal Index As Integer) As Double
        Get
            Return CType(TempDepCp.GetByIndex(Index - 1), Double)
        End Get
    End Property
#End Region

#Region "Calc Get"
    ''' <summary>
    ''' calculate and return the thermal conductivity for nodes 1 and 2 of shell elements for the current material type
    ''' </summary>
    ''' <param name="Tavg">median temperature of the two nodes (used only to find the correct value for temperature dependent properties</param>
    ''' <returns>The thermal conductivity</returns>
    Public Function CalcThermalConductivity(ByVal Tavg As Double) As Double ' used for shell elements
        ' Isotropic reads FirstThermal, whose file name is thermalconductivity. TempDependent
        ' passes the average temperature and the conductivity table to Interpolate.
        ' OrthotropicLocal returns 0 explicitly. Any other type, including NoType, falls out of
        ' the Select, and the function returns the Double default of 0.
        Select Case ThermalType
            Case ThermalPropertiesType.Isotropic
                Return Prop(MaterialProp.FirstThermal)
            Case ThermalPropertiesType.TempDependent
                Return Interpolate(Tavg, TempDepCond)
            Case ThermalPropertiesType.OrthotropicLocal
                Return 0
        End Select
    End Function
    ''' <summary>
    ''' calculate and return the thermal conductivity for the U direction for the current material type
    ''' </summary>
    ''' <param name="Tavg">median temperature of the two nodes (used only to find the correct value for temperature dependent properties)</param>
    ''' <returns>The thermal conductivity</returns>
    Public Function CalcThermalConductivityU(ByVal Tavg As Double) As Double
        ' Works like CalcThermalConductivity except that OrthotropicLocal returns the U-direction
        ' conductivity. Isotropic and TempDependent ignore the direction, and unmatched types
        ' return 0.
        Select Case ThermalType
            Case ThermalPropertiesType.Isotropic
                Return Prop(MaterialProp.FirstThermal)
            Case ThermalPropertiesType.OrthotropicLocal
                Return Prop(MaterialProp.ThermalConductivityU)
            Case ThermalPropertiesType.TempDependent
                Return Interpolate(Tavg, TempDepCond)
        End Select
    End Function
    ''' <summary>
    ''' calculate and return the thermal conductivity for the V direction for the current material type
    ''' </summary>
    ''' <param name="Tavg">median temperature of the two nodes (used only to find the correct value for temperature dependent properties)</param>
    ''' <returns>The thermal conductivity</returns>
    Public Function CalcThermalConductivityV(ByVal Tavg As Double) As Double
        ' OrthotropicLocal returns the V-direction conductivity. The other cases match
        ' CalcThermalConductivityU, and unmatched types return 0.
        Select Case ThermalType
            Case ThermalPropertiesType.Isotropic
                Return Prop(MaterialProp.FirstThermal)
            Case ThermalPropertiesType.OrthotropicLocal
                Return Prop(MaterialProp.ThermalConductivityV)
            Case ThermalPropertiesType.TempDependent
                Return Interpolate(Tavg, TempDepCond)
        End Select
    End Function
    ''' <summary>
    ''' calculate and return the thermal conductivity for the W direction for the current material type
    ''' </summary>
    ''' <param name="Tavg">median temperature of the two nodes (used only to find the correct value for temperature dependent properties)</param>
    ''' <returns>The thermal conductivity</returns>
    Public Function CalcThermalConductivityW(ByVal Tavg As Double) As Double
        ' For OrthotropicLocal, LastThermal is the W-direction conductivity, written to files as
        ' thermalconductivityw. Unmatched types return 0.
        Select Case ThermalType
            Case ThermalPropertiesType.Isotropic
                Return Prop(MaterialProp.FirstThermal)
            Case ThermalPropertiesType.OrthotropicLocal
                Return Prop(MaterialProp.LastThermal)
            Case ThermalPropertiesType.TempDependent
                Return Interpolate(Tavg, TempDepCond)
        End Select
    End Function
    ''' <summary>
    ''' calculate and return the specific heat for the current material type
    ''' </summary>
    ''' <param name="Tavg">median temperature of the two nodes (used only to find the correct value for temperature dependent properties)</param>
    ''' <returns>The specific heat</returns>
    Public Function CalcSpecificHeat(ByVal Tavg As Double) As Double
        ' Isotropic and OrthotropicLocal share one constant specific heat. TempDependent
        ' interpolates the specific heat table, not the conductivity table. NoType and any other
        ' unmatched type return 0.
        Select Case ThermalType
            Case ThermalPropertiesType.Isotropic, ThermalPropertiesType.OrthotropicLocal
                Return Prop(MaterialProp.SpecificHeat)
            Case ThermalPropertiesType.TempDependent
                Return Interpolate(Tavg, TempDepCp)
        End Select
    End Function
#End Region

#Region "Manager & UI"
    ''' <summary>
    ''' Builds the tree entry, whose MaterialOperations ties together the model, the collection and
    ''' this material. It runs ErrorCheck so that any errors show on the node, then clears the
    ''' Manager flag, so DoesItNeedToRefreshManager reports False until Rename or Clear sets the
    ''' flag again.
    ''' </summary>
    Public Function ManagerTreeNode(ByVal model As ModelData, ByVal container As MaterialCollection, ByVal materialName As String) As TreeNode
        Dim Result As New ManagerCustomTreeNode(materialName, New MaterialOperations(model, container, Me))
        Result.ImageIndex = 1
        Result.SelectedImageIndex = 1
        ErrorCheck(Result, model)
        ViewChanges.Manager = False
        Return Result
    End Function
    ''' <summary>
    ''' Runs in stages. It collects the shape types of the elements that use this material, flags
    ''' invalid category types, and reports one fatal error per flagged category. It then checks
    ''' laminate symmetry and finally reports required properties whose value is 0, in categories
    ''' not already flagged. Skipping flagged categories in the last stage avoids piling
    ''' missing-property errors on top of a type that is itself not allowed.
    ''' </summary>
    Private Sub ErrorCheck(ByVal outlineNode As ManagerCustomTreeNode, ByVal model As ModelData)
        ' Used as a set: only the keys matter and the stored 0 is ignored. Assigning an existing
        ' key again still leaves a single entry, so a category is reported at most once.
        Dim ValidTypes As New Dictionary(Of Integer, Integer)
        ' a key is present in the dictionary where the type is invalidated
        ' Key: (1) Geometric
        '      (2) Mechanical
        '      (3) Thermal
        '      (4) Fluid
        '      (5) EM
        Dim ElementsWithMat As New Dictionary(Of ShapeType, Integer)
        ' Will contain a list of the shape types of elements with this material
        Dim i, j As Integer
        ' Element numbers run from 1 to NEGESGlobal. ContainsKey is tested first and AndAlso
        ' short-circuits, so once a shape is recorded, later elements of that shape skip the
        ' material lookup. Ownership is decided by object identity (Is Me), not by name.
        For j = 1 To model.NEGESGlobal
            If Not ElementsWithMat.ContainsKey(model.Element(j).Shape) AndAlso model.Element(j).Material().ActualMaterial Is Me Then
                ElementsWithMat(model.Element(j).Shape) = 0
            End If
        Next
        With model
            ' Applies only when the mechanical type is not Spring, the section is C, T or L, and
            ' the analysis is Static3D, Eigen3D6 or Modal3D6. Exit For stops the scan at the first
            ' matching element, because one element is enough to set key 1, and the per-shape
            ' checks below may set that key as well.
            If Not _MechanicalType = MechanicalPropertiesType.Spring And (_GeometricType = GeometricPropertiesType.CSection Or _GeometricType = GeometricPropertiesType.TSection Or _GeometricType = GeometricPropertiesType.LSection) And (.AnalysisType = ModelDataBase.AnalysisTypeType.Static3D Or _
            .AnalysisType = ModelDataBase.AnalysisTypeType.Eigen3D6 Or _
            .AnalysisType = ModelDataBase.AnalysisTypeType.Modal3D6) Then
                ' C & T & L section beam check to see if a beam element that is not a truss uses it in a 3D analysis. If yes, for all modes except spring, this becomes an error
                For i = 1 To model.NEGESGlobal
                    If .Element(i).Shape = ShapeType.LINE2 AndAlso .Element(i).Material().ActualMaterial Is Me AndAlso Not .Element(i).Truss Then
                        ValidTypes(1) = 0
                        Exit For
                    End If
                Next
            End If
        End With
        Dim TypeName As String
        Dim Type As Object
        ' Each shape type that uses this material is checked against all five category types
        ' through the shared MaterialCollection validity tables. One disallowed shape is enough to
        ' flag a category. When no element uses the material, nothing is flagged here.
        For Each Shape As ShapeType In ElementsWithMat.Keys
            If MaterialCollection.ValidityGeometricType(model.AnalysisType, Shape, _GeometricType) = VALID.NOTALLOWED Then
                ValidTypes(1) = 0
            End If
            If MaterialCollection.ValidityMechType(model.AnalysisType, Shape, _MechanicalType) = VALID.NOTALLOWED Then
                ValidTypes(2) = 0
            End If
            If MaterialCollection.ValidityThermalType(model.AnalysisType, Shape, _ThermalType) = VALID.NOTALLOWED Then
                ValidTypes(3) = 0
            End If
            If MaterialCollection.ValidityFluidType(model.AnalysisType, Shape, _FluidType) = VALID.NOTALLOWED Then
                ValidTypes(4) = 0
            End If
            If MaterialCollection.ValidityEMType(model.AnalysisType, Shape, _EMType) = VALID.NOTALLOWED Then
                ValidTypes(5) = 0
            End If
        Next
        ' Each flagged category produces one fatal error that names the category and its current
        ' type name. The GetTypeName functions throw if a type lies outside the values they list.
        If ValidTypes.Count > 0 Then
            For Each key As Integer In ValidTypes.Keys
                Select Case key
                    Case 1
                        TypeName = "geometric"
                        Type = GetTypeNameGeo()
                    Case 2
                        TypeName = "mechanical"
                        Type = GetTypeNameMech()
                    Case 3
                        TypeName = "thermal"
                        Type = GetTypeNameTherm()
                    Case 4
                        TypeName = "fluid"
                        Type = GetTypeNameFluid()
                    Case 5
                        TypeName = "electromagnetic"
                        Type = GetTypeNameEM()
                End Select
                outlineNode.ReportError("The " & TypeName & " material type """ & Type & """ is not allowed.", ErrorType.Fatal)
            Next
        End If
        ' Symmetry test: layer i1 is compared with its mirror layer, NumberOfLayers - i1 + 1, over
        ' all eight rows (thickness, angle and every modulus), using exact equality. With 4 layers
        ' the pairs are 1-4 and 2-3. With 5 layers integer division gives 2 pairs, 1-5 and 2-4,
        ' and the middle layer 3 is not compared. Zero or one layer always passes.
        If _MechanicalType = MechanicalPropertiesType.Laminate Then
            Dim i1, i2 As Integer
            Dim NotSymmetric As Boolean
            For i1 = 1 To NumberOfLayers \ 2
                For i2 = 1 To 8
                    If LayerData(i2, i1) <> LayerData(i2, NumberOfLayers - i1 + 1) Then
                        NotSymmetric = True
                    End If
                Next i2
            Next i1
            If NotSymmetric Then outlineNode.ReportError("Laminate material is not symmetric. Each layer must have " & _
            "identical properties to its corresponding layer on the opposite side of the midplane.", ErrorType.Fatal)
        End If
        ' Starts one past FirstGeometric, so the property written as thickness is never reported
        ' missing here. A property counts as missing when its value is exactly 0 and the model's
        ' validity table marks it required for the current geometric type. IsPresent is not
        ' consulted.
        For i = MaterialProp.FirstGeometric + 1 To MaterialProp.LastGeometric
            If (Not ValidTypes.ContainsKey(1)) AndAlso Prop(CType(i, MaterialProp)) = 0 AndAlso model.ValidityMatPropGeometric(CType(i, MaterialProp), _GeometricType) = VALID.REQD Then
                outlineNode.ReportError("The geometric material property """ & PropName(CType(i, MaterialProp)) & """ is not specified.", ErrorType.Fatal)
            End If
        Next
        ' The mechanical, thermal, fluid and electromagnetic loops run over their whole ranges,
        ' including the first property. Otherwise each applies the same zero-value and
        ' required-property rule to its own category type.
        For i = MaterialProp.FirstMechanical To MaterialProp.LastMechanical
            If (Not ValidTypes.ContainsKey(2)) AndAlso Prop(CType(i, MaterialProp)) = 0 AndAlso model.ValidityMatPropMechanical(CType(i, MaterialProp), _MechanicalType) = VALID.REQD Then
                outlineNode.ReportError("The mechanical material property """ & PropName(CType(i, MaterialProp)) & """ is not specified.", ErrorType.Fatal)
            End If
        Next
        For i = MaterialProp.FirstThermal To MaterialProp.LastThermal
            If (Not ValidTypes.ContainsKey(3)) AndAlso Prop(CType(i, MaterialProp)) = 0 AndAlso model.ValidityMatPropThermal(CType(i, MaterialProp), _ThermalType) = VALID.REQD Then
                outlineNode.ReportError("The thermal material property """ & PropName(CType(i, MaterialProp)) & """ is not specified.", ErrorType.Fatal)
            End If
        Next
        For i = MaterialProp.FirstFluid To MaterialProp.LastFluid
            If (Not ValidTypes.ContainsKey(4)) AndAlso Prop(CType(i, MaterialProp)) = 0 AndAlso model.ValidityMatPropFluid(CType(i, MaterialProp), _FluidType) = VALID.REQD Then
                outlineNode.ReportError("The fluid material property """ & PropName(CType(i, MaterialProp)) & """ is not specified.", ErrorType.Fatal)
            End If
        Next
        For i = MaterialProp.FirstEM To MaterialProp.LastEM
            If (Not ValidTypes.ContainsKey(5)) AndAlso Prop(CType(i, MaterialProp)) = 0 AndAlso model.ValidityMatPropEM(CType(i, MaterialProp), _EMType) = VALID.REQD Then
                outlineNode.ReportError("The electromagnetic material property """ & PropName(CType(i, MaterialProp)) & """ is not specified.", ErrorType.Fatal)
            End If
        Next
    End Sub
#End Region

#Region "File Read/Write"
#Region "Read"
    ''' <summary>
    ''' Expects xpiter.Current to be on a mat element and reads its geometric, mechanical, thermal,
    ''' fluid and em children in that order. Each section moves into its child and back out with
    ''' MoveToParent, so the navigator ends up on the mat element again. A missing child skips its
    ''' section. Values land on top of what the object already holds, so reading into a material
    ''' that has data keeps any values the file does not mention.
    ''' </summary>
    Public Sub ReadLimlFile(ByVal xpiter As Xml.XPath.XPathNodeIterator, ByVal analysisType As ModelDataBase.AnalysisTypeType, ByVal convertTemperatures As Boolean, ByVal fileFormatVersion As Integer)
        ' convertTemperatures = true if the material data temperatures need to be converted to Kelvin from Celsius
        '   this is the case only when importing units mode is SI and convertut= true from version field of the lim file read
        Dim i, PropId As Integer
        Dim Temp, Value As Double
        If xpiter.Current.MoveToChild("geometric", "") Then
            ' An unrecognised type name maps to NoType. The v7 block below overrides it for names
            ' such as PARALLELPLATES and TAPEREDCIRCULARTUBE.
            _GeometricType = TypeFromNameGeo(xpiter.Current.GetAttribute("type", ""))
            For PropId = CInt(MaterialProp.FirstGeometric) To CInt(MaterialProp.LastGeometric)
                ' XPathNavigator.GetAttribute returns an empty string for an absent attribute, so
                ' this test skips both absent and empty attributes. Attribute names come from
                ' PropName, so changing a PropName string changes which attribute is read.
                If xpiter.Current.GetAttribute(PropName(CType(PropId, MaterialProp)), "") <> "" Then
                    Properties(PropId).Value = valdbl(xpiter.Current.GetAttribute(PropName(CType(PropId, MaterialProp)), ""))
                    ' For v7 files the value read for cc is also written into cd.
                    If fileFormatVersion = LimlFormatVersion.v7 And PropId = MaterialProp.Cc Then
                        Properties(MaterialProp.Cd).Value = Properties(MaterialProp.Cc).Value
                    End If
                End If
            Next
            If fileFormatVersion = LimlFormatVersion.v7 Then
                ' Parallel plates become a Plate whose thickness (FirstGeometric) is the gap
                ' width. Without a gapwidth attribute the thickness keeps whatever was read or
                ' already held.
                If xpiter.Current.GetAttribute("type", "").ToUpper = "PARALLELPLATES" Then
                    _GeometricType = GeometricPropertiesType.Plate
                    If xpiter.Current.GetAttribute("gapwidth", "") <> "" Then
                        Properties(MaterialProp.FirstGeometric).Value = valdbl(xpiter.Current.GetAttribute("gapwidth", ""))
                    End If
                End If
                If xpiter.Current.GetAttribute("type", "").ToUpper = "TAPEREDCIRCULARTUBE" Then
                    FileReadError("Tapered circular tube material type is no longer supported. The tapered circular tube will be converted to " & _
                    "the equivalent tapered general section shape.")
                    _GeometricType = GeometricPropertiesType.TaperedGeneralSection
                    ' The tube is converted into a perimeter and an area at each end. For an outer
                    ' diameter of 10 and an inner diameter of 6, the perimeter is pi*10 + pi*6,
                    ' about 50.27, and the area is pi*100/4 - pi*36/4 = 16*pi, also about 50.27.
                    Dim OuterDia1 As Double = valdbl(xpiter.Current.GetAttribute("taperedtubeod1", ""))
                    Dim OuterDia2 As Double = valdbl(xpiter.Current.GetAttribute("taperedtubeod2", ""))
                    Dim InnerDia1 As Double = valdbl(xpiter.Current.GetAttribute("taperedtubeid1", ""))
                    Dim InnerDia2 As Double = valdbl(xpiter.Current.GetAttribute("taperedtubeid2", ""))
                    ' When the inner diameter exceeds the outer one, the outer is raised to match.
                    ' The area at that end then becomes 0, and the perimeter is twice the inner
                    ' circumference.
                    OuterDia1 = Math.Max(OuterDia1, InnerDia1) ' prevent negative wall thickness
                    OuterDia2 = Math.Max(OuterDia2, InnerDia2) ' prevent negative wall thickness
                    ' convert to perimeter and area
                    ' convert to perimeters by adding the outer and the inner perimeters
                    Properties(MaterialProp.Perimeter1).Value = Math.PI * OuterDia1 + Math.PI * InnerDia1
                    Properties(MaterialProp.Perimeter2).Value = Math.PI * OuterDia2 + Math.PI * InnerDia2
                    ' to convert area, calculate the fraction of area of each radius by adding the area using outer radius and minus the area 
                    ' of the inner radius
                    Properties(MaterialProp.Area1).Value = Math.PI * OuterDia1 ^ 2 / 4 - Math.PI * InnerDia1 ^ 2 / 4
                    Properties(MaterialProp.Area2).Value = Math.PI * OuterDia2 ^ 2 / 4 - Math.PI * InnerDia2 ^ 2 / 4
                End If
            End If
            xpiter.Current.MoveToParent()
        End If
        ' For v7 electrostatic and 2D potential-flow models, a Plate type is supplied if none was
        ' read, and the thickness is set to 1 whether or not the file gave one.
        If fileFormatVersion = LimlFormatVersion.v7 AndAlso (analysisType = ModelDataBase.AnalysisTypeType.ElectroStatic2D Or _
            analysisType = ModelDataBase.AnalysisTypeType.PotentialFlow2D) Then
            ' Electrostatic and FSP 2D elements don't have geometric type in v8, but need one for internal program logic in v7
            If _GeometricType = GeometricPropertiesType.NoType Then _GeometricType = GeometricPropertiesType.Plate
            Properties(MaterialProp.FirstGeometric).Value = 1
        End If
        If xpiter.Current.MoveToChild("mechanical", "") Then
            ' The raw type name is kept because the v7 conversions below test names that
            ' TypeFromNameMech maps to NoType, such as ORTHOTROPICPLATE, LAMINATE9 or
            ' SANDWICHPLATE.
            Dim MechName As String = xpiter.Current.GetAttribute("type", "")
            _MechanicalType = TypeFromNameMech(MechName)
            For PropId = CInt(MaterialProp.FirstMechanical) To CInt(MaterialProp.LastMechanical)
                If xpiter.Current.GetAttribute(PropName(CType(PropId, MaterialProp)), "") <> "" Then
                    Properties(PropId).Value = valdbl(xpiter.Current.GetAttribute(PropName(CType(PropId, MaterialProp)), ""))
                End If
            Next
            ' This first layer pass runs for every format version and reads only thickness and
            ' angle. Each Thickness assignment can raise NumberOfLayers, so when starting from
            ' zero layers the count ends equal to the number of layer elements. The Laminate9 and
            ' Laminate10 conversions below depend on that count: they fill layers 1 to
            ' NumberOfLayers, and fill none if the file had no layer elements.
            If xpiter.Current.MoveToChild("layer", "") Then 'multi-layer
                i = 1
                Do
                    Thickness(i) = valdbl(xpiter.Current.GetAttribute("thickness", "")) ' Sets new NumberOfLayers if larger
                    FibreAngle(i) = valdbl(xpiter.Current.GetAttribute("angle", ""))
                    i += 1
                Loop While xpiter.Current.MoveToNext("layer", "")
                xpiter.Current.MoveToParent()
            End If
            If fileFormatVersion = LimlFormatVersion.v7 Then
                ' ORTHOTROPICPLATE and ORTHOTROPICSOLID, the names WriteLimlFile uses for v7, both
                ' become Orthotropic again.
                If MechName.ToUpper = "ORTHOTROPICPLATE" Or MechName.ToUpper = "ORTHOTROPICSOLID" Then _MechanicalType = MechanicalPropertiesType.Orthotropic
                ' Sandwich and hollow plates are only reported. Their mechanical type stays
                ' NoType, because TypeFromNameMech does not know these names.
                If MechName.ToUpper = "SANDWICHPLATE" Then
                    FileReadError("Sandwich plate material type is no longer supported. It will be converted to no mechanical material type in the loaded model.")
                End If
                If MechName.ToUpper = "HOLLOWPLATE" Then
                    FileReadError("Hollow plate material type is no longer supported. It will be converted to no mechanical material type in the loaded model.")
                End If
                If MechName.ToUpper = "LAMINATE9" Then
                    _MechanicalType = MechanicalPropertiesType.Laminate
                    FileReadError("Laminate 9 material type is no longer supported. It will be converted to the new laminate representation.")
                    ' Builds one set of layer constants from fibre and matrix data, weighted by
                    ' the volume ratio mf and its complement mm, and writes the same values into
                    ' every layer counted above. E1 holds the reciprocal of the weighted sum of
                    ' the longitudinal fibre modulus and the first matrix modulus. Eavg2 and
                    ' Gavg12 are weighted sums of inverse moduli, while E2H and G12H are
                    ' reciprocals of weighted sums of moduli. E2 and G12 blend each pair using the
                    ' factors 0.2 + 0.4*mf and 0.4 + 0.4*mf. With mf = 0.5, each weighted sum is a
                    ' plain average of the fibre and matrix values.
                    Dim mf As Double = valdbl(xpiter.Current.GetAttribute("volumeratio", ""))
                    Dim mm As Double = 1 - mf
                    Dim E1 As Double = 1 / (mf * valdbl(xpiter.Current.GetAttribute("youngsmodulusfiberlong", "")) + mm * valdbl(xpiter.Current.GetAttribute("youngsmodulusmatrix1", "")))
                    Dim nu21 As Double = -(mf * valdbl(xpiter.Current.GetAttribute("poissonratiofiber", "")) + mm * valdbl(xpiter.Current.GetAttribute("poissionratiomatrix", ""))) * E1
                    Dim Eavg2 As Double = (mf / valdbl(xpiter.Current.GetAttribute("youngsmodulusfibertrans", ""))) + _
                        (mm / valdbl(xpiter.Current.GetAttribute("youngsmodulusmatrix2", "")))
                    Dim E2H As Double = 1 / (mf * valdbl(xpiter.Current.GetAttribute("youngsmodulusfibertrans", "")) + mm * valdbl(xpiter.Current.GetAttribute("youngsmodulusmatrix2", "")))
                    Dim E2 As Double = Eavg2 - (0.2 + 0.4 * mf) * (Eavg2 - E2H)
                    Dim Gavg12 As Double = (mf / valdbl(xpiter.Current.GetAttribute("shearmodulusfiber", ""))) + _
                        (mm / valdbl(xpiter.Current.GetAttribute("shearmodulusmatrix", "")))
                    Dim G12H As Double = 1 / (mf * valdbl(xpiter.Current.GetAttribute("shearmodulusfiber", "")) + mm * valdbl(xpiter.Current.GetAttribute("shearmodulusmatrix", "")))
                    Dim G12 As Double = Gavg12 - (0.4 + 0.4 * mf) * (Gavg12 - G12H)
                    ' det, s12 and s21 combine the terms built above, and the resulting values
                    ' become each layer's E1, E2 and Nu12. G12 is inverted before it is stored. A
                    ' zero det, E1, E2 or G12 gives non-finite layer values.
                    Dim det As Double = E1 * E2 - nu21 ^ 2
                    Dim s12 As Double = -nu21 / E1
                    Dim s21 As Double = -nu21 / E2
                    For i = 1 To NumberOfLayers
                        LayerE1(i) = (E2 + nu21 * s12) / det
                        LayerE2(i) = (E1 + nu21 * s21) / det
                        LayerNu12(i) = s12
                        LayerG12(i) = 1 / G12
                        ' G23 and G31 are taken straight from the g44 and g55 attributes and are
                        ' the same for every layer.
                        LayerG23(i) = valdbl(xpiter.Current.GetAttribute("g44", ""))
                        LayerG31(i) = valdbl(xpiter.Current.GetAttribute("g55", ""))
                    Next
                End If
                If MechName.ToUpper = "LAMINATE10" Then
                    _MechanicalType = MechanicalPropertiesType.Laminate
                    FileReadError("Laminate 10 material type is no longer supported. It will be converted to the new laminate representation.")
                    ' Laminate10 stores one set of engineering constants and copies it to every
                    ' layer counted by the first layer pass.
                    For i = 1 To NumberOfLayers
                        LayerE1(i) = valdbl(xpiter.Current.GetAttribute("youngsmodulus11", ""))
                        LayerE2(i) = valdbl(xpiter.Current.GetAttribute("youngsmodulus22", ""))
                        LayerNu12(i) = valdbl(xpiter.Current.GetAttribute("poissonratio21", ""))
                        LayerG12(i) = valdbl(xpiter.Current.GetAttribute("shearmodulus12", ""))
                        LayerG23(i) = valdbl(xpiter.Current.GetAttribute("shearmodulus23", ""))
                        LayerG31(i) = valdbl(xpiter.Current.GetAttribute("shearmodulus31", ""))
                    Next
                End If
                If MechName.ToUpper = "LAMINATE11" Then
                    _MechanicalType = MechanicalPropertiesType.Laminate
                    FileReadError("Laminate 11 material type is no longer supported. It will be converted to the new laminate representation.")
                    ' Laminate11 is the form WriteLimlFile produces for v7 laminates, so this pass
                    ' inverts its per-layer q values: E1 = q11 - q12^2/q22, E2 = q22 - q12^2/q11
                    ' and Nu12 = q12/q22. Writing E1 = 100, E2 = 10 and Nu12 = 0.3 gives temp =
                    ' 0.991, q11 about 100.908, q12 about 3.027 and q22 about 10.091, and these
                    ' formulas return 100, 10 and 0.3. Thickness and angle come from the first
                    ' layer pass, and q16 and q26 are ignored.
                    If xpiter.Current.MoveToChild("layer", "") Then 'multi-layer
                        i = 1
                        Do
                            Dim q11 As Double = valdbl(xpiter.Current.GetAttribute("q11", ""))
                            Dim q12 As Double = valdbl(xpiter.Current.GetAttribute("q12", ""))
                            Dim q22 As Double = valdbl(xpiter.Current.GetAttribute("q22", ""))
                            LayerE1(i) = q11 - q12 ^ 2 / q22
                            LayerE2(i) = q22 - q12 ^ 2 / q11
                            LayerNu12(i) = q12 / q22
                            ' q66, q44 and q55 carry G12, G23 and G31, in the same places
                            ' WriteLimlFile puts them.
                            LayerG12(i) = valdbl(xpiter.Current.GetAttribute("q66", ""))
                            LayerG23(i) = valdbl(xpiter.Current.GetAttribute("q44", ""))
                            LayerG31(i) = valdbl(xpiter.Current.GetAttribute("q55", ""))
                            i += 1
                        Loop While xpiter.Current.MoveToNext("layer", "")
                        xpiter.Current.MoveToParent()
                    End If
                End If
                ' The v7 x/y/z attribute names are read after the PropName loop, so when both
                ' spellings are present the v7 one wins.
                If xpiter.Current.GetAttribute("youngsmodulusx", "") <> "" Then
                    Properties(MaterialProp.YoungsModulusU).Value = valdbl(xpiter.Current.GetAttribute("youngsmodulusx", ""))
                End If
                If xpiter.Current.GetAttribute("youngsmodulusy", "") <> "" Then
                    Properties(MaterialProp.YoungsModulusV).Value = valdbl(xpiter.Current.GetAttribute("youngsmodulusy", ""))
                End If
                If xpiter.Current.GetAttribute("youngsmodulusz", "") <> "" Then
                    Properties(MaterialProp.YoungsModulusW).Value = valdbl(xpiter.Current.GetAttribute("youngsmodulusz", ""))
                End If
                If xpiter.Current.GetAttribute("poissonratio1", "") <> "" Then
                    Properties(MaterialProp.PoissonRatioUV).Value = valdbl(xpiter.Current.GetAttribute("poissonratio1", ""))
                End If
                If xpiter.Current.GetAttribute("poissonratio2", "") <> "" Then
                    ' WriteLimlFile writes poissonratio2 for Static2D models, which is also when
                    ' it names the type OrthotropicPlate, and there it holds the derived ratio
                    ' PR12*E2/E1 rather than the VW ratio. Accepting it only for ORTHOTROPICSOLID
                    ' keeps that derived value out of PoissonRatioVW.
                    If MechName.ToUpper = "ORTHOTROPICSOLID" Then
                        Properties(MaterialProp.PoissonRatioVW).Value = valdbl(xpiter.Current.GetAttribute("poissonratio2", ""))
                    End If
                End If
                If xpiter.Current.GetAttribute("poissonratio3", "") <> "" Then
                    Properties(MaterialProp.PoissonRatioWU).Value = valdbl(xpiter.Current.GetAttribute("poissonratio3", ""))
                End If
                If xpiter.Current.GetAttribute("shearmodulus1", "") <> "" Then
                    Properties(MaterialProp.ShearModulusUV).Value = valdbl(xpiter.Current.GetAttribute("shearmodulus1", ""))
                End If
                If xpiter.Current.GetAttribute("shearmodulus2", "") <> "" Then
                    Properties(MaterialProp.ShearModulusVW).Value = valdbl(xpiter.Current.GetAttribute("shearmodulus2", ""))
                End If
                If xpiter.Current.GetAttribute("shearmodulus3", "") <> "" Then
                    Properties(MaterialProp.ShearModulusWU).Value = valdbl(xpiter.Current.GetAttribute("shearmodulus3", ""))
                End If
                If xpiter.Current.GetAttribute("thermalexpansionx", "") <> "" Then
                    Properties(MaterialProp.ThermalExpansionCoeffU).Value = valdbl(xpiter.Current.GetAttribute("thermalexpansionx", ""))
                End If
                If xpiter.Current.GetAttribute("thermalexpansiony", "") <> "" Then
                    Properties(MaterialProp.ThermalExpansionCoeffV).Value = valdbl(xpiter.Current.GetAttribute("thermalexpansiony", ""))
                End If
                If xpiter.Current.GetAttribute("thermalexpansionz", "") <> "" Then
                    Properties(MaterialProp.ThermalExpansionCoeffW).Value = valdbl(xpiter.Current.GetAttribute("thermalexpansionz", ""))
                End If
                If xpiter.Current.GetAttribute("dampingcoeff", "") <> "" Then
                    FileReadError("Damping coefficient is specified but is no longer supported. It will be ignored.")
                End If
                ' For Helmholtz membrane models, areadensity becomes Density, and a Plate type
                ' with thickness 1 is supplied as in the electrostatic case. WriteLimlFile writes
                ' areadensity as Density times thickness, so with a thickness of 1 the value reads
                ' back unchanged.
                If analysisType = ModelDataBase.AnalysisTypeType.HelmholtzMembrane AndAlso xpiter.Current.GetAttribute("areadensity", "") <> "" Then
                    Properties(MaterialProp.Density).Value = valdbl(xpiter.Current.GetAttribute("areadensity", ""))
                    ' Helmholtz in v8 does not have a geometric type, but internal logic needs one from previous version, so set it here
                    If _GeometricType = GeometricPropertiesType.NoType Then _GeometricType = GeometricPropertiesType.Plate
                    Properties(MaterialProp.FirstGeometric).Value = 1
                End If
                ' When an anisotropic material carries any nonzero expansion coefficient, the
                ' U/V/W moduli, Poisson ratios and expansion coefficients are all dropped through
                ' RemoveProp. HasProp then returns False for them, and they are not written back.
                ' If all three coefficients are 0, these properties are kept.
                If _MechanicalType = MechanicalPropertiesType.AnisotropicPlate Or _MechanicalType = MechanicalPropertiesType.AnisotropicSolid Then
                    If Prop(MaterialProp.ThermalExpansionCoeffU) <> 0 Or Prop(MaterialProp.ThermalExpansionCoeffV) <> 0 Or Prop(MaterialProp.ThermalExpansionCoeffW) <> 0 Then
                        FileReadError("A thermal expansion coefficient is specified in an anisotropic material. Thermal expansion is no longer " _
                        & "supported for anisotropic materials and these properties will be ignored. You can use orthotropic material for thermal strain.")
                        RemoveProp(MaterialProp.YoungsModulusU)
                        RemoveProp(MaterialProp.YoungsModulusV)
                        RemoveProp(MaterialProp.YoungsModulusW)
                        RemoveProp(MaterialProp.PoissonRatioUV)
                        RemoveProp(MaterialProp.PoissonRatioVW)
                        RemoveProp(MaterialProp.PoissonRatioWU)
                        RemoveProp(MaterialProp.ThermalExpansionCoeffU)
                        RemoveProp(MaterialProp.ThermalExpansionCoeffV)
                        RemoveProp(MaterialProp.ThermalExpansionCoeffW)
                    End If
                End If
            ElseIf fileFormatVersion = LimlFormatVersion.v8 AndAlso xpiter.Current.MoveToChild("layer", "") Then
                ' v8 layers carry all eight values for each layer. The navigator moves to the
                ' first layer again because the first pass returned to the mechanical element, so
                ' thickness and angle are read twice, with the same values.
                i = 1
                Do
                    Thickness(i) = valdbl(xpiter.Current.GetAttribute("thickness", ""))
                    FibreAngle(i) = valdbl(xpiter.Current.GetAttribute("angle", ""))
                    LayerE1(i) = valdbl(xpiter.Current.GetAttribute("youngsmodulus1", ""))
                    LayerE2(i) = valdbl(xpiter.Current.GetAttribute("youngsmodulus2", ""))
                    LayerNu12(i) = valdbl(xpiter.Current.GetAttribute("poissonratio12", ""))
                    LayerG12(i) = valdbl(xpiter.Current.GetAttribute("shearmodulus12", ""))
                    LayerG23(i) = valdbl(xpiter.Current.GetAttribute("shearmodulus23", ""))
                    LayerG31(i) = valdbl(xpiter.Current.GetAttribute("shearmodulus31", ""))
                    i += 1
                Loop While xpiter.Current.MoveToNext("layer", "")
                xpiter.Current.MoveToParent()
            End If
            ' Returns to the mat element before the thermal section is read.
            xpiter.Current.MoveToParent()
        End If
        If xpiter.Current.MoveToChild("thermal", "") Then
            ' Both ORTHOTROPIC and ORTHOTROPICLOCAL map to OrthotropicLocal. An unknown name
            ' returns the enum's default value, because TypeFromNameTherm has no fallback Return.
            _ThermalType = TypeFromNameTherm(xpiter.Current.GetAttribute("type", ""))
            For PropId = CInt(MaterialProp.FirstThermal) To CInt(MaterialProp.LastThermal)
                If xpiter.Current.GetAttribute(PropName(CType(PropId, MaterialProp)), "") <> "" Then
                    Properties(PropId).Value = valdbl(xpiter.Current.GetAttribute(PropName(CType(PropId, MaterialProp)), ""))
                End If
            Next
            If fileFormatVersion = LimlFormatVersion.v7 Then
                If xpiter.Current.GetAttribute("thermalconductivityx", "") <> "" Then
                    Properties(MaterialProp.ThermalConductivityU).Value = valdbl(xpiter.Current.GetAttribute("thermalconductivityx", ""))
                End If
                If xpiter.Current.GetAttribute("thermalconductivityy", "") <> "" Then
                    Properties(MaterialProp.ThermalConductivityV).Value = valdbl(xpiter.Current.GetAttribute("thermalconductivityy", ""))
                End If
                If xpiter.Current.GetAttribute("thermalconductivityz", "") <> "" Then
                    Properties(MaterialProp.LastThermal).Value = valdbl(xpiter.Current.GetAttribute("thermalconductivityz", ""))
                End If
            End If
            ' In the temperature table rows, each temp attribute becomes a key, shifted by 273.15
            ' when converting, so 20 becomes 293.15. Two rows with the same converted temperature
            ' keep only the later value.
            If xpiter.Current.MoveToChild("specificheat", "") Then
                Do
                    Temp = valdbl(xpiter.Current.GetAttribute("temp", ""))
                    If convertTemperatures Then Temp += 273.15
                    Value = valdbl(xpiter.Current.GetAttribute("value", ""))
                    TempDepSpecificHeat(Temp) = Value
                Loop While xpiter.Current.MoveToNext("specificheat", "")
                xpiter.Current.MoveToParent()
            End If
            ' Conductivity rows follow the same conversion and overwrite rules as the specific
            ' heat rows and fill TempDepCond.
            If xpiter.Current.MoveToChild("thermalconductivity", "") Then 'thermalconductivity
                Do
                    Temp = valdbl(xpiter.Current.GetAttribute("temp", ""))
                    If convertTemperatures Then Temp += 273.15
                    Value = valdbl(xpiter.Current.GetAttribute("value", ""))
                    TempDepThermalConductivity(Temp) = Value
                Loop While xpiter.Current.MoveToNext("thermalconductivity", "")
                xpiter.Current.MoveToParent()
            End If
            xpiter.Current.MoveToParent()
        End If
        If xpiter.Current.MoveToChild("fluid", "") Then
            _FluidType = TypeFromNameFluid(xpiter.Current.GetAttribute("type", ""))
            ' An orthotropic fluid is discarded, and the thermal type is switched to
            ' OrthotropicLocal, overriding whatever the thermal section set just before. This
            ' relies on the fluid section being read after the thermal one.
            If _FluidType = FluidPropertiesType.Orthotropic Then
                FileReadError("Fluid material type ""Orthotropic"" is no longer supported.")
                _FluidType = FluidPropertiesType.NoType
                _ThermalType = ThermalPropertiesType.OrthotropicLocal
            End If
            For PropId = CInt(MaterialProp.FirstFluid) To CInt(MaterialProp.LastFluid)
                If xpiter.Current.GetAttribute(PropName(CType(PropId, MaterialProp)), "") <> "" Then
                    Value = valdbl(xpiter.Current.GetAttribute(PropName(CType(PropId, MaterialProp)), ""))
                    ' Darcy x, y, z and resistance are never stored: a value of exactly 1.0 is
                    ' dropped silently, and any other value raises a warning. Critical shear
                    ' always raises a warning and is never stored. All other fluid properties are
                    ' stored as read.
                    If PropId = MaterialProp.DarcyConstantX _
                    Or PropId = MaterialProp.DarcyConstantY _
                    Or PropId = MaterialProp.DarcyConstantZ _
                    Or PropId = MaterialProp.Resistance Then
                        ' resistance in v8 is no longer used, so was set to 1.0 for a Navier Stokes based model. If a different value
                        ' is read from an old file, give warning and ignore. Also for darcy constants.
                        If Value <> 1.0# Then
                            FileReadError("Fluid material property " & PropName(CType(PropId, MaterialProp)) & " is no longer supported.")
                        End If
                    ElseIf PropId = MaterialProp.CriticalStress Then
                        FileReadError("Fluid material property " & PropName(CType(PropId, MaterialProp)) & " is no longer supported.")
                    Else
                        Properties(PropId).Value = Value
                    End If
                End If
            Next
            ' For v7 isotropic fluids, the subtype depends on which properties are present.
            ' Viscosity alone gives Newtonian, and only the non-Newtonian properties give
            ' HerschelBulkley. None of them gives NoType. Both kinds give HerschelBulkley for
            ' NonNewtonianVelocity analyses and Newtonian otherwise. These four tests cover every
            ' combination of the two conditions.
            If fileFormatVersion = LimlFormatVersion.v7 AndAlso _FluidType = FluidPropertiesType.Isotropic Then
                ' Determine fluid sub-type
                If Not HasProp(MaterialProp.Viscosity) And _
                        (HasProp(MaterialProp.CriticalStress) _
                            Or HasProp(MaterialProp.ConsistenceFactor) _
                            Or HasProp(MaterialProp.Exponentn)) Then
                    _FluidType = FluidPropertiesType.HerschelBulkley
                ElseIf HasProp(MaterialProp.Viscosity) And _
                        Not (HasProp(MaterialProp.CriticalStress) _
                            Or HasProp(MaterialProp.ConsistenceFactor) _
                            Or HasProp(MaterialProp.Exponentn)) Then
                    _FluidType = FluidPropertiesType.Newtonian
                ElseIf Not (HasProp(MaterialProp.CriticalStress) _
                        Or HasProp(MaterialProp.ConsistenceFactor) _
                        Or HasProp(MaterialProp.Exponentn) _
                        Or HasProp(MaterialProp.Viscosity)) Then
                    _FluidType = FluidPropertiesType.NoType
                ElseIf HasProp(MaterialProp.Viscosity) And _
                        (HasProp(MaterialProp.CriticalStress) _
                            Or HasProp(MaterialProp.ConsistenceFactor) _
                            Or HasProp(MaterialProp.Exponentn)) Then
                    If analysisType = ModelDataBase.AnalysisTypeType.NonNewtonianVelocity Then
                        _FluidType = FluidPropertiesType.HerschelBulkley
                    Else
                        _FluidType = FluidPropertiesType.Newtonian
                    End If
                Else
                    Throw New Exception("E909808") 'Got here in an unexpected way
                End If
                ' Map old property values to new
                If _FluidType = FluidPropertiesType.Newtonian Then
                    ' For Newtonian fluids the viscosity moves into LastFluid, written to files as
                    ' dynamicviscosity. In Navier-Stokes 2D and axisymmetric models it is
                    ' multiplied by density, so 1e-6 with a density of 1000 becomes 1e-3. When
                    ' writing v7, WriteLimlFile divides by density again.
                    If analysisType = ModelDataBase.AnalysisTypeType.NavierStokes2D Or analysisType = ModelDataBase.AnalysisTypeType.NavierStokesAxi Then
                        Properties(MaterialProp.LastFluid).Value = Properties(MaterialProp.Viscosity).Value * Properties(MaterialProp.Density).Value
                        FileReadError("Kinematic viscosity is not longer supported. It has been converted to dynamic viscosity by multiplying by density.")
                    Else
                        Properties(MaterialProp.LastFluid).Value = Properties(MaterialProp.Viscosity).Value
                    End If
                    ' Only IsPresent is cleared, so HasProp(Viscosity) becomes False and the
                    ' property is not written again, but its Value stays in memory.
                    Properties(MaterialProp.Viscosity).IsPresent = False
                End If
            End If
            xpiter.Current.MoveToParent()
        End If
        If xpiter.Current.MoveToChild("em", "") Then
            ' Unlike the other sections, this assigns through the EMType property. An unknown name
            ' returns the enum default, because TypeFromNameEM has no fallback Return.
            EMType = TypeFromNameEM(xpiter.Current.GetAttribute("type", ""))
            For PropId = CInt(MaterialProp.FirstEM) To CInt(MaterialProp.LastEM)
                If xpiter.Current.GetAttribute(PropName(CType(PropId, MaterialProp)), "") <> "" Then
                    Properties(PropId).Value = valdbl(xpiter.Current.GetAttribute(PropName(CType(PropId, MaterialProp)), ""))
                End If
            Next
            If fileFormatVersion = LimlFormatVersion.v7 Then
                ' The v7 x/y/z names map to U/V/W. LastEM is the W permeability, written to files
                ' as permeabilityw.
                If xpiter.Current.GetAttribute("permittivityx", "") <> "" Then
                    Properties(MaterialProp.PermittivityU).Value = valdbl(xpiter.Current.GetAttribute("permittivityx", ""))
                End If
                If xpiter.Current.GetAttribute("permittivityy", "") <> "" Then
                    Properties(MaterialProp.PermittivityV).Value = valdbl(xpiter.Current.GetAttribute("permittivityy", ""))
                End If
                If xpiter.Current.GetAttribute("permittivityz", "") <> "" Then
                    Properties(MaterialProp.PermittivityW).Value = valdbl(xpiter.Current.GetAttribute("permittivityz", ""))
                End If
                If xpiter.Current.GetAttribute("conductivityx", "") <> "" Then
                    Properties(MaterialProp.ConductivityU).Value = valdbl(xpiter.Current.GetAttribute("conductivityx", ""))
                End If
                If xpiter.Current.GetAttribute("conductivityy", "") <> "" Then
                    Properties(MaterialProp.ConductivityV).Value = valdbl(xpiter.Current.GetAttribute("conductivityy", ""))
                End If
                If xpiter.Current.GetAttribute("conductivityz", "") <> "" Then
                    Properties(MaterialProp.ConductivityW).Value = valdbl(xpiter.Current.GetAttribute("conductivityz", ""))
                End If
                If xpiter.Current.GetAttribute("permeabilityx", "") <> "" Then
                    Properties(MaterialProp.PermeabilityU).Value = valdbl(xpiter.Current.GetAttribute("permeabilityx", ""))
                End If
                If xpiter.Current.GetAttribute("permeabilityy", "") <> "" Then
                    Properties(MaterialProp.PermeabilityV).Value = valdbl(xpiter.Current.GetAttribute("permeabilityy", ""))
                End If
                If xpiter.Current.GetAttribute("permeabilityz", "") <> "" Then
                    Properties(MaterialProp.LastEM).Value = valdbl(xpiter.Current.GetAttribute("permeabilityz", ""))
                End If
            End If
            xpiter.Current.MoveToParent()
        End If
    End Sub
#End Region
#Region "Write"
    ''' <summary>
    ''' Writes the file adding the xml to it
    ''' </summary>
    ''' <param name="Writer">File Writer</param>
    ''' <param name="matID">Material ID</param>
    ''' <param name="analysisType">Analysis Type of the model</param>
    ''' <param name="fileFormatVersion">Which file format version to write out.</param>
    Public Sub WriteLimlFile(ByRef Writer As Xml.XmlWriter, ByVal matID As Integer, ByVal analysisType As ModelDataBase.AnalysisTypeType, ByVal fileFormatVersion As LimlFormatVersion)
        ' This local string holds the type name to write and hides the ElasticityMatrix method
        ' within this routine. ct holds each attribute name in turn.
        Dim ElasticityMatrix As String
        Dim ct As String
        Dim i As Integer
        ' Writes one mat element with its id and name, then one child for each category whose type
        ' is not NoType, in the same order ReadLimlFile reads them. Only properties whose HasProp
        ' is True are written. Numeric values are passed to string parameters and converted
        ' implicitly.
        Writer.WriteStartElement("mat")
        Writer.WriteAttributeString("mid", "", matID)
        Writer.WriteAttributeString("name", "", Name)
        If _GeometricType <> GeometricPropertiesType.NoType Then
            Writer.WriteStartElement("geometric")
            ct = GetTypeNameGeo()
            Writer.WriteAttributeString("type", "", ct)
            For i = CInt(MaterialProp.FirstGeometric) To CInt(MaterialProp.LastGeometric)
                If HasProp(CType(i, MaterialProp)) Then
                    Writer.WriteAttributeString(PropName(CType(i, MaterialProp)), "", Prop(CType(i, MaterialProp)))
                End If
            Next i
            Writer.WriteEndElement() 'geometric
        End If
        If _MechanicalType <> MechanicalPropertiesType.NoType Then
            Writer.WriteStartElement("mechanical")
            ElasticityMatrix = GetTypeNameMech()
            ' For v7, type names are rewritten to the ones ReadLimlFile converts back. Orthotropic
            ' becomes OrthotropicPlate in Static2D models and OrthotropicSolid otherwise, and
            ' Laminate becomes Laminate11.
            If fileFormatVersion = LimlFormatVersion.v7 Then
                Select Case _MechanicalType
                    Case MechanicalPropertiesType.Orthotropic
                        If analysisType = ModelDataBase.AnalysisTypeType.Static2D Then
                            ' In 6.1 "OrthotropicPlate" was called "OrthotropicSolid"
                            ElasticityMatrix = "OrthotropicPlate"
                        Else
                            ElasticityMatrix = "OrthotropicSolid"
                        End If
                    Case MechanicalPropertiesType.Laminate
                        ElasticityMatrix = "Laminate11"
                End Select
            End If
            Writer.WriteAttributeString("type", "", ElasticityMatrix)
            For i = CInt(MaterialProp.FirstMechanical) To CInt(MaterialProp.LastMechanical)
                If HasProp(CType(i, MaterialProp)) Then
                    ' In 6.1 material properties modulus, v12, v23, v31 = temperature strain free q11, q12, q13
                    ' and G1, G2, G3 = mechanical strain free q44, q55, q66
                    ct = PropName(CType(i, MaterialProp))
                    ' For v7, the U/V/W names are replaced by the x/y/z or numbered names that
                    ' ReadLimlFile's v7 block reads back.
                    If fileFormatVersion = LimlFormatVersion.v7 Then
                        Select Case i
                            Case MaterialProp.YoungsModulusU
                                ct = "youngsmodulusx"
                            Case MaterialProp.YoungsModulusV
                                ct = "youngsmodulusy"
                            Case MaterialProp.YoungsModulusW
                                ct = "youngsmodulusz"
                            Case MaterialProp.PoissonRatioUV
                                ct = "poissonratio1"
                                ' With PoissonRatioUV 0.3, YoungsModulusV 10 and YoungsModulusU
                                ' 100, the extra poissonratio2 is 0.03. A zero YoungsModulusU
                                ' gives a non-finite value.
                                If analysisType = ModelDataBase.AnalysisTypeType.Static2D Then
                                    ' Calculate and write out poisonratio2 for static 2d models since that is what the old versions used
                                    Writer.WriteAttributeString("poissonratio2", "", Prop(MaterialProp.PoissonRatioUV) * Prop(MaterialProp.YoungsModulusV) / Prop(MaterialProp.YoungsModulusU))
                                End If
                            Case MaterialProp.PoissonRatioVW
                                ' Static 2D already wrote poissonratio2 from the UV ratio above.
                                If analysisType = ModelDataBase.AnalysisTypeType.Static2D AndAlso HasProp(MaterialProp.PoissonRatioUV) Then Continue For
                                ct = "poissonratio2"
                            Case MaterialProp.PoissonRatioWU
                                ct = "poissonratio3"
                            Case MaterialProp.ShearModulusUV
                                ct = "shearmodulus1"
                            Case MaterialProp.ShearModulusVW
                                ct = "shearmodulus2"
                            Case MaterialProp.ShearModulusWU
                                ct = "shearmodulus3"
                            Case MaterialProp.ThermalExpansionCoeffU
                                ct = "thermalexpansionx"
                            Case MaterialProp.ThermalExpansionCoeffV
                                ct = "thermalexpansiony"
                            Case MaterialProp.ThermalExpansionCoeffW
                                ct = "thermalexpansionz"
                            Case MaterialProp.Density
                                ' Density is still written under its own name after this Select,
                                ' so areadensity is an extra attribute. It equals density when the
                                ' thickness is 1.
                                If HasProp(MaterialProp.FirstGeometric) Then
                                    ' Version 7 did not have density as a separate property. It was derived from A1*Density. If it had A1 then 
                                    ' write it out as A1*Density.
                                    Writer.WriteAttributeString("areadensity", "", Prop(MaterialProp.Density) * Prop(MaterialProp.FirstGeometric))
                                End If
                        End Select
                    End If
                    Writer.WriteAttributeString(ct, "", Prop(CType(i, MaterialProp)))
                End If
            Next i
            If _MechanicalType = MechanicalPropertiesType.Laminate Then
                If fileFormatVersion = LimlFormatVersion.v7 Then
                    Dim temp As Double
                    ' v7 layers are written as reduced stiffness terms, with temp = 1 -
                    ' Nu12^2*E2/E1. q16 and q26 are always 0, and q44, q55 and q66 carry G23, G31
                    ' and G12. ReadLimlFile's Laminate11 branch inverts these. A zero E1 or temp
                    ' makes the values non-finite.
                    For i = 1 To NumberOfLayers
                        temp = 1.0# - LayerNu12(i) ^ 2 * LayerE2(i) / LayerE1(i)
                        Writer.WriteStartElement("layer")
                        Writer.WriteAttributeString("thickness", Thickness(i))
                        Writer.WriteAttributeString("angle", FibreAngle(i))
                        Writer.WriteAttributeString("q11", LayerE1(i) / temp)
                        Writer.WriteAttributeString("q12", LayerNu12(i) * LayerE2(i) / temp)
                        Writer.WriteAttributeString("q16", 0)
                        Writer.WriteAttributeString("q22", LayerE2(i) / temp)
                        Writer.WriteAttributeString("q26", 0)
                        Writer.WriteAttributeString("q44", LayerG23(i))
                        Writer.WriteAttributeString("q55", LayerG31(i))
                        Writer.WriteAttributeString("q66", LayerG12(i))
                        Writer.WriteEndElement() 'layer
                    Next
                ElseIf fileFormatVersion = LimlFormatVersion.v8 Then
                    ' v8 layers carry the engineering constants directly and match ReadLimlFile's
                    ' v8 layer loop attribute for attribute. Other versions write no layer
                    ' elements.
                    For i = 1 To NumberOfLayers
                        Writer.WriteStartElement("layer")
                        Writer.WriteAttributeString("thickness", Thickness(i))
                        Writer.WriteAttributeString("angle", FibreAngle(i))
                        Writer.WriteAttributeString("youngsmodulus1", LayerE1(i))
                        Writer.WriteAttributeString("youngsmodulus2", LayerE2(i))
                        Writer.WriteAttributeString("poissonratio12", LayerNu12(i))
                        Writer.WriteAttributeString("shearmodulus12", LayerG12(i))
                        Writer.WriteAttributeString("shearmodulus23", LayerG23(i))
                        Writer.WriteAttributeString("shearmodulus31", LayerG31(i))
                        Writer.WriteEndElement() 'layer
                    Next
                End If

            End If
            Writer.WriteEndElement() 'mechanical
        End If
        If _ThermalType <> ThermalPropertiesType.NoType Then
            Writer.WriteStartElement("thermal")
            Writer.WriteAttributeString("type", "", GetTypeNameTherm())
            For i = CInt(MaterialProp.FirstThermal) To CInt(MaterialProp.LastThermal)
                If HasProp(CType(i, MaterialProp)) Then
                    ct = PropName(CType(i, MaterialProp))
                    If fileFormatVersion = LimlFormatVersion.v7 Then
                        Select Case i
                            Case MaterialProp.ThermalConductivityU
                                ct = "thermalconductivityx"
                            Case MaterialProp.ThermalConductivityV
                                ct = "thermalconductivityy"
                            Case MaterialProp.LastThermal
                                ct = "thermalconductivityz"
                        End Select
                    End If
                    Writer.WriteAttributeString(ct, "", Prop(CType(i, MaterialProp)))
                End If
            Next i
            ' Table rows are written in ascending temperature order, with temperatures as stored.
            ' No Celsius conversion is undone here.
            For i = 1 To NumberOfTempDepCps()
                Writer.WriteStartElement("specificheat")
                Writer.WriteAttributeString("temp", TempDepCpTemp(i))
                Writer.WriteAttributeString("value", TempDepCpValue(i))
                Writer.WriteEndElement()
            Next i
            For i = 1 To NumberOfTempDepTCs()
                Writer.WriteStartElement("thermalconductivity")
                Writer.WriteAttributeString("temp", TempDepTCTemp(i))
                Writer.WriteAttributeString("value", TempDepTCValue(i))
                Writer.WriteEndElement()
            Next i
            Writer.WriteEndElement() 'thermal
        End If

        If _FluidType <> FluidPropertiesType.NoType Then
            Writer.WriteStartElement("fluid")
            ElasticityMatrix = GetTypeNameFluid()
            ' For v7, Newtonian and HerschelBulkley are both written as Isotropic. ReadLimlFile
            ' recovers the subtype from which properties are present.
            If fileFormatVersion = LimlFormatVersion.v7 Then
                Select Case _FluidType
                    Case FluidPropertiesType.HerschelBulkley
                        ElasticityMatrix = "Isotropic"
                    Case FluidPropertiesType.Newtonian
                        ElasticityMatrix = "Isotropic"
                End Select
            End If
            Writer.WriteAttributeString("type", "", ElasticityMatrix)
            For i = CInt(MaterialProp.FirstFluid) To CInt(MaterialProp.LastFluid)
                If HasProp(CType(i, MaterialProp)) Then
                    ct = PropName(CType(i, MaterialProp))
                    Dim value As Double = Prop(CType(i, MaterialProp))
                    ' The dynamic viscosity is written under the v7 name viscosity. In
                    ' Navier-Stokes models it is divided by density, and a density that NonZero
                    ' rejects writes 0.
                    If fileFormatVersion = LimlFormatVersion.v7 AndAlso i = MaterialProp.LastFluid Then
                        ct = "viscosity"
                        ' In version 7, material property cc was kinematic viscosity. In version 8 it is dynamic viscosity.
                        ' So convert back to version 7 if exporting version 7.
                        If analysisType = ModelDataBase.AnalysisTypeType.NavierStokes2D Or analysisType = ModelDataBase.AnalysisTypeType.NavierStokesAxi Then
                            If NonZero(Prop(MaterialProp.Density)) Then
                                value = Prop(MaterialProp.LastFluid) / Prop(MaterialProp.Density)
                            Else
                                value = 0
                            End If
                        End If
                    End If
                    Writer.WriteAttributeString(ct, "", value)
                End If
            Next i
            Writer.WriteEndElement() 'fluid
        ElseIf fileFormatVersion = LimlFormatVersion.v7 AndAlso (analysisType = ModelDataBase.AnalysisTypeType.PotentialFlow2D Or analysisType = ModelDataBase.AnalysisTypeType.PotentialFlow3D Or analysisType = ModelDataBase.AnalysisTypeType.PotentialFlowAxi) Then
            ' Version 7 had which type set as fdynamic for flow models even when no fluid properties. In version 8 we have in the back end, treat it as if it were set as isotropic with Darcy
            ' constant x = 0 instead. So if no fluid properties in creating assume isotropic and darcy = 1 and write that out when saving with model version 7.
            Writer.WriteStartElement("fluid")
            ' Written only when no fluid type is set and the model is a 2D, 3D or axisymmetric
            ' potential-flow model being saved as v7.
            Writer.WriteAttributeString("type", "", "Isotropic")
            Writer.WriteAttributeString("darcy", "", 1)
            Writer.WriteEndElement() 'fluid
        End If
        If _EMType <> ElectromagneticPropertiesType.NoType Then
            Writer.WriteStartElement("em")
            Writer.WriteAttributeString("type", "", GetTypeNameEM())
            ' Uses the same pattern as the thermal section: for v7, the U/V/W names become the
            ' x/y/z names that ReadLimlFile accepts.
            For i = CInt(MaterialProp.FirstEM) To CInt(MaterialProp.LastEM)
                If HasProp(CType(i, MaterialProp)) Then
                    ct = PropName(CType(i, MaterialProp))
                    If fileFormatVersion = LimlFormatVersion.v7 Then
                        Select Case i
                            Case MaterialProp.PermittivityU
                                ct = "permittivityx"
                            Case MaterialProp.PermittivityV
                                ct = "permittivityy"
                            Case MaterialProp.PermittivityW
                                ct = "permittivityz"
                            Case MaterialProp.ConductivityU
                                ct = "conductivityx"
                            Case MaterialProp.ConductivityV
                                ct = "conductivityy"
                            Case MaterialProp.ConductivityW
                                ct = "conductivityz"
                            Case MaterialProp.PermeabilityU
                                ct = "permeabilityx"
                            Case MaterialProp.PermeabilityV
                                ct = "permeabilityy"
                            Case MaterialProp.LastEM
                                ct = "permeabilityz"
                        End Select
                    End If
                    Writer.WriteAttributeString(ct, "", Prop(CType(i, MaterialProp)))
                End If
            Next i
            Writer.WriteEndElement() 'em
        End If
        ' Closes mat. Each start element above is closed inside its own If, so the element tree
        ' stays balanced whichever categories are written.
        Writer.WriteEndElement() ' mat
    End Sub
#End Region
    ''' <summary>
    ''' Case-insensitive through UCase. A name outside the four listed reaches End Function and
    ''' returns the enum's default value rather than raising an error.
    ''' </summary>
    Private Shared Function TypeFromNameEM(ByVal TypeName As String) As ElectromagneticPropertiesType
        If UCase(TypeName) = "NONE" Then Return ElectromagneticPropertiesType.NoType
        If UCase(TypeName) = "ISOTROPIC" Then Return ElectromagneticPropertiesType.Isotropic
        If UCase(TypeName) = "ORTHOTROPIC" Then Return ElectromagneticPropertiesType.Orthotropic
        If UCase(TypeName) = "EXTENSIVE" Then Return ElectromagneticPropertiesType.Extensive
    End Function
    ''' <summary>
    ''' Case-insensitive. Covers the five names GetTypeNameFluid writes, and any other name returns
    ''' the enum's default value.
    ''' </summary>
    Private Shared Function TypeFromNameFluid(ByVal TypeName As String) As FluidPropertiesType
        If UCase(TypeName) = "NONE" Then Return FluidPropertiesType.NoType
        If UCase(TypeName) = "ISOTROPIC" Then Return FluidPropertiesType.Isotropic
        If UCase(TypeName) = "ORTHOTROPIC" Then Return FluidPropertiesType.Orthotropic
        If UCase(TypeName) = "NEWTONIAN" Then Return FluidPropertiesType.Newtonian
        If UCase(TypeName) = "HERSCHELBULKLEY" Then Return FluidPropertiesType.HerschelBulkley
    End Function
    ''' <summary>
    ''' The accepted names are the strings GetTypeNameGeo writes, compared in upper case. Unknown
    ''' names, including v7-only ones such as PARALLELPLATES, return NoType explicitly.
    ''' </summary>
    Private Shared Function TypeFromNameGeo(ByVal TypeName As String) As GeometricPropertiesType
        Dim material As String = UCase(TypeName)
        If material = "NONE" Then Return GeometricPropertiesType.NoType
        If material = "PLATE" Then Return GeometricPropertiesType.Plate
        If material = "C" Then Return GeometricPropertiesType.CSection
        If material = "T" Then Return GeometricPropertiesType.TSection
        If material = "L" Then Return GeometricPropertiesType.LSection
        If material = "I" Then Return GeometricPropertiesType.ISection
        If material = "RECTBAR" Then Return GeometricPropertiesType.RectangularBar
        If material = "RECTTUBE" Then Return GeometricPropertiesType.RectangularTube
        If material = "CIRCULARBAR" Then Return GeometricPropertiesType.CircularBar
        If material = "UNIFORMCIRCULARTUBE" Then Return GeometricPropertiesType.UniformCircularTube
        If material = "UNIFORMGENERALSECTION" Then Return GeometricPropertiesType.UniformGeneralSection
        If material = "TAPEREDGENERALSECTION" Then Return GeometricPropertiesType.TaperedGeneralSection
        Return GeometricPropertiesType.NoType
    End Function
    ''' <summary>
    ''' ORTHOTROPIC is what GetTypeNameTherm writes for OrthotropicLocal, so both names map back to
    ''' it and the type survives a save and reload. Unlisted names fall through to the enum default.
    ''' </summary>
    Private Shared Function TypeFromNameTherm(ByVal TypeName As String) As ThermalPropertiesType
        Select Case UCase(TypeName)
            Case "NONE"
                Return ThermalPropertiesType.NoType
            Case "ISOTROPIC"
                Return ThermalPropertiesType.Isotropic
            Case "ORTHOTROPIC"
                ' Orthotropic is read as orthotropic local
                Return ThermalPropertiesType.OrthotropicLocal
            Case "TEMPDEPENDENT"
                Return ThermalPropertiesType.TempDependent
            Case "ORTHOTROPICLOCAL"
                Return ThermalPropertiesType.OrthotropicLocal
        End Select
    End Function
    ''' <summary>
    ''' Unknown names, including v7-only ones, return NoType. ReadLimlFile keeps the raw name so it
    ''' can convert those itself.
    ''' </summary>
    Private Shared Function TypeFromNameMech(ByVal TypeName As String) As MechanicalPropertiesType
        Select Case UCase(TypeName)
            Case "ISOTROPIC"
                Return MechanicalPropertiesType.Isotropic
            Case "ORTHOTROPIC"
                Return MechanicalPropertiesType.Orthotropic
            Case "ANISOTROPICSOLID"
                Return MechanicalPropertiesType.AnisotropicSolid
            Case "ANISOTROPICPLATE"
                Return MechanicalPropertiesType.AnisotropicPlate
            Case "LAMINATE"
                Return MechanicalPropertiesType.Laminate
            Case "SPRING"
                Return MechanicalPropertiesType.Spring
        End Select
        Return MechanicalPropertiesType.NoType
    End Function
    ''' <summary>
    ''' Inverse of TypeFromNameEM, used for the written type attribute and in error text. A value
    ''' outside the listed cases throws.
    ''' </summary>
    Private Function GetTypeNameEM() As String
        Select Case EMType
            Case ElectromagneticPropertiesType.NoType
                Return "None"
            Case ElectromagneticPropertiesType.Isotropic
                Return "Isotropic"
            Case ElectromagneticPropertiesType.Orthotropic
                Return "Orthotropic"
            Case ElectromagneticPropertiesType.Extensive
                Return "Extensive"
            Case Else
                Throw New Exception("E226524") ' "Access error"))
        End Select
    End Function
    ''' <summary>
    ''' Inverse of TypeFromNameFluid. The Orthotropic name is kept, although ReadLimlFile turns an
    ''' orthotropic fluid into NoType on reading. Unlisted values throw.
    ''' </summary>
    Private Function GetTypeNameFluid() As String
        Select Case _FluidType
            Case FluidPropertiesType.NoType
                Return "None"
            Case FluidPropertiesType.Isotropic
                Return "Isotropic"
            Case FluidPropertiesType.Orthotropic
                Return "Orthotropic"
            Case FluidPropertiesType.Newtonian
                Return "Newtonian"
            Case FluidPropertiesType.HerschelBulkley
                Return "HerschelBulkley"
            Case Else
                Throw New Exception("E226524") ' "Access error"))
        End Select
    End Function
    ''' <summary>
    ''' Inverse of TypeFromNameGeo. Its strings are the file names, so changing one stops matching
    ''' files written earlier. Unlisted values throw.
    ''' </summary>
    Private Function GetTypeNameGeo() As String
        Select Case GeometricType
            Case GeometricPropertiesType.NoType
                Return "None"
            Case GeometricPropertiesType.Plate
                Return "Plate"
            Case GeometricPropertiesType.CSection
                Return "C"
            Case GeometricPropertiesType.TSection
                Return "T"
            Case GeometricPropertiesType.LSection
                Return "L"
            Case GeometricPropertiesType.ISection
                Return "I"
            Case GeometricPropertiesType.RectangularBar
                Return "RectBar"
            Case GeometricPropertiesType.RectangularTube
                Return "RectTube"
            Case GeometricPropertiesType.CircularBar
                Return "CircularBar"
            Case GeometricPropertiesType.UniformCircularTube
                Return "UniformCircularTube"
            Case GeometricPropertiesType.UniformGeneralSection
                Return "UniformGeneralSection"
            Case GeometricPropertiesType.TaperedGeneralSection
                Return "TaperedGeneralSection"
            Case Else
                Throw New Exception("E181312") ' "Access error"))
        End Select
    End Function
    ''' <summary>
    ''' OrthotropicLocal is written as Orthotropic, and TypeFromNameTherm maps it back. Unlisted
    ''' values throw.
    ''' </summary>
    Private Function GetTypeNameTherm() As String
        Select Case ThermalType
            Case ThermalPropertiesType.NoType
                Return "None"
            Case ThermalPropertiesType.Isotropic
                Return "Isotropic"
            Case ThermalPropertiesType.TempDependent
                Return "TempDependent"
            Case ThermalPropertiesType.OrthotropicLocal
                Return "Orthotropic"
            Case Else
                Throw New Exception("E226624") ' "Access error"))
        End Select
    End Function
    ''' <summary>
    ''' Inverse of TypeFromNameMech for the current type names. WriteLimlFile may replace
    ''' Orthotropic and Laminate with their v7 names after calling this.
    ''' </summary>
    Private Function GetTypeNameMech() As String
        Select Case MechanicalType
            Case MechanicalPropertiesType.NoType
                Return "None"
            Case MechanicalPropertiesType.Isotropic
                Return "Isotropic"
            Case MechanicalPropertiesType.Orthotropic
                Return "Orthotropic"
            Case MechanicalPropertiesType.AnisotropicSolid
                Return "AnisotropicSolid"
            Case MechanicalPropertiesType.AnisotropicPlate
                Return "AnisotropicPlate"
            Case MechanicalPropertiesType.Laminate
                Return "Laminate"
            Case MechanicalPropertiesType.Spring
                Return "Spring"
            Case Else
                Throw New Exception("E235235") ' "Access error"))
        End Select
    End Function
    ''' <summary>
    ''' Gives the attribute name used both to read and to write each property, and the label in
    ''' ErrorCheck messages, so changing a string breaks the reading of files already written. Any
    ''' MaterialProp without a case throws, so every id inside the category ranges looped over by
    ''' ReadLimlFile, WriteLimlFile and ErrorCheck needs an entry here.
    ''' </summary>
    Public Shared Function PropName(ByVal PropertyID As MaterialProp) As String
        Select Case PropertyID
            ' Geometric
            Case MaterialProp.FirstGeometric
                Return "thickness"
            Case MaterialProp.Ca
                Return "ca"
            Case MaterialProp.Cb
                Return "cb"
            Case MaterialProp.Cc
                Return "cc"
            Case MaterialProp.Cd
                Return "cd"
            Case MaterialProp.Ta
                Return "ta"
            Case MaterialProp.Tb
                Return "tb"
            Case MaterialProp.Tc
                Return "tc"
            Case MaterialProp.Td
                Return "td"
            Case MaterialProp.La
                Return "la"
            Case MaterialProp.Lb
                Return "lb"
            Case MaterialProp.Lc
                Return "lc"
            Case MaterialProp.Ia
                Return "ia"
            Case MaterialProp.Ib
                Return "ib"
            Case MaterialProp.Ic
                Return "ic"
            Case MaterialProp.Id
                Return "id"
            Case MaterialProp.Recta
                Return "recta"
            Case MaterialProp.Rectb
                Return "rectb"
            Case MaterialProp.RectThickness
                Return "rectthickness"
            Case MaterialProp.RoundOD
                Return "roundod"
            Case MaterialProp.RoundID
                Return "roundid"
            Case MaterialProp.Iyy
                Return "iyy"
            Case MaterialProp.Izz
                Return "izz"
            Case MaterialProp.TorsionConstant
                Return "torsionconstant"
            Case MaterialProp.Perimeter
                Return "perimeter"
            Case MaterialProp.Area
                Return "area"
            Case MaterialProp.Area1
                Return "area1"
            Case MaterialProp.Area2
                Return "area2"
            Case MaterialProp.Perimeter1
                Return "perimeter1"
            Case MaterialProp.Perimeter2
                Return "perimeter2"
            Case MaterialProp.StressRecoveryY
                Return "pointy"
            Case MaterialProp.StressRecoveryZ
                Return "pointz"
            Case MaterialProp.LastGeometric
                Return "planestrain"
                ' Mechanical
            Case MaterialProp.FirstMechanical
                Return "youngsmodulus"
            Case MaterialProp.YoungsModulusU
                Return "youngsmodulusu"
            Case MaterialProp.YoungsModulusV
                Return "youngsmodulusv"
            Case MaterialProp.YoungsModulusW
                Return "youngsmodulusw"
            Case MaterialProp.PoissonRatio
                Return "poissonratio"
            Case MaterialProp.PoissonRatioUV
                Return "poissonratiouv"
            Case MaterialProp.PoissonRatioVW
                Return "poissonratiovw"
            Case MaterialProp.PoissonRatioWU
                Return "poissonratiowu"
            Case MaterialProp.ShearModulusUV
                Return "shearmodulusuv"
            Case MaterialProp.ShearModulusVW
                Return "shearmodulusvw"
            Case MaterialProp.ShearModulusWU
                Return "shearmoduluswu"
            Case MaterialProp.Density
                Return "density"
            Case MaterialProp.ThermalExpansionCoeff
                Return "thermalexpansion"
            Case MaterialProp.ThermalExpansionCoeffU
                Return "thermalexpansionu"
            Case MaterialProp.ThermalExpansionCoeffV
                Return "thermalexpansionv"
            Case MaterialProp.ThermalExpansionCoeffW
                Return "thermalexpansionw"
            Case MaterialProp.sQ11
                Return "q11s"
            Case MaterialProp.sQ12
                Return "q12s"
            Case MaterialProp.sQ13
                Return "q13s"
            Case MaterialProp.sQ14
                Return "q14s"
            Case MaterialProp.sQ15
                Return "q15s"
            Case MaterialProp.sQ16
                Return "q16s"
            Case MaterialProp.sQ22
                Return "q22s"
            Case MaterialProp.sQ23
                Return "q23s"
            Case MaterialProp.sQ24
                Return "q24s"
            Case MaterialProp.sQ25
                Return "q25s"
            Case MaterialProp.sQ26
                Return "q26s"
            Case MaterialProp.sQ33
                Return "q33s"
            Case MaterialProp.sQ34
                Return "q34s"
            Case MaterialProp.sQ35
                Return "q35s"
            Case MaterialProp.sQ36
                Return "q36s"
            Case MaterialProp.sQ44
                Return "q44s"
            Case MaterialProp.sQ45
                Return "q45s"
            Case MaterialProp.sQ46
                Return "q46s"
            Case MaterialProp.sQ55
                Return "q55s"
            Case MaterialProp.sQ56
                Return "q56s"
            Case MaterialProp.sQ66
                Return "q66s"
            Case MaterialProp.pQ11
                Return "q11p"
            Case MaterialProp.pQ12
                Return "q12p"
            Case MaterialProp.pQ13
                Return "q13p"
            Case MaterialProp.pQ22
                Return "q22p"
            Case MaterialProp.pQ23
                Return "q23p"
            Case MaterialProp.pQ33
                Return "q33p"
            Case MaterialProp.SpeedOfSound
                Return "speedofsound"
            Case MaterialProp.SpringConstant
                Return "springconstant"
            Case MaterialProp.LastMechanical
                Return "freelength"
                ' Thermal
            Case MaterialProp.SpecificHeat
                Return "specificheat"
            Case MaterialProp.FirstThermal
                Return "thermalconductivity"
            Case MaterialProp.ThermalConductivityU
                Return "thermalconductivityu"
            Case MaterialProp.ThermalConductivityV
                Return "thermalconductivityv"
            Case MaterialProp.LastThermal
                Return "thermalconductivityw"
                ' Fluid
            Case MaterialProp.SpecificStorage
                Return "specificstorage"
            Case MaterialProp.FirstFluid
                Return "darcy"
            Case MaterialProp.DarcyConstantX
                Return "darcyx"
            Case MaterialProp.DarcyConstantY
                Return "darcyy"
            Case MaterialProp.DarcyConstantZ
                Return "darcyz"
            Case MaterialProp.CriticalStress
                Return "criticalshear"
            Case MaterialProp.ConsistenceFactor
                Return "consistence"
            Case MaterialProp.Exponentn
                Return "n"
            Case MaterialProp.Viscosity
                Return "viscosity"
            Case MaterialProp.LastFluid
                Return "dynamicviscosity"
            Case MaterialProp.Resistance
                Return "resistance"
                ' EM
            Case MaterialProp.FirstEM
                Return "permittivity"
            Case MaterialProp.PermittivityU
                Return "permittivityu"
            Case MaterialProp.PermittivityV
                Return "permittivityv"
            Case MaterialProp.PermittivityW
                Return "permittivityw"
            Case MaterialProp.Conductivity
                Return "conductivity"
            Case MaterialProp.ConductivityU
                Return "conductivityu"
            Case MaterialProp.ConductivityV
                Return "conductivityv"
            Case MaterialProp.ConductivityW
                Return "conductivityw"
            Case MaterialProp.Permeability
                Return "permeability"
            Case MaterialProp.PermeabilityU
                Return "permeabilityu"
            Case MaterialProp.PermeabilityV
                Return "permeabilityv"
            Case MaterialProp.LastEM
                Return "permeabilityw"
            Case Else
                Throw New Exception("E112313") ' "Access error"))
        End Select
    End Function
#End Region
#Region "Property Edit"
    ''' <summary>
    ''' Stores the name returned by the collection's FixName, which receives this material, and
    ''' flags the manager tree for a refresh. The graphics flag is left unchanged.
    ''' </summary>
    Public Sub Rename(ByVal newName As String, ByVal materials As MaterialCollection)
        ViewChanges.Manager = True
        _Name = materials.FixName(newName, Me)
    End Sub
    ''' <summary>
    ''' Shows the edit form modally with this material and its name. Using disposes of the form once
    ''' the dialog closes.
    ''' </summary>
    Public Sub EditUI()
        Using materialForm As New frmMaterial
            materialForm.MaterialName = Name
            materialForm.Material = Me
            materialForm.ShowDialog()
        End Using
    End Sub
#End Region
    ''' <summary>
    ''' Turns the material into a Plate with thickness 1, the same setting ReadLimlFile supplies for
    ''' analysis types that carry no geometric data. Other geometric properties keep their values.
    ''' </summary>
    Public Sub Convert2dThermalOrDcShellTo3d()
        _GeometricType = GeometricPropertiesType.Plate
        Properties(MaterialProp.FirstGeometric).Value = 1
    End Sub
    ''' <summary>
    ''' Two independent refresh flags. Because this is a structure, DeepCopy's assignment copies
    ''' them by value.
    ''' </summary>
    Public Structure ViewNotificationType
        Dim Manager As Boolean
        Dim Graphics As Boolean
    End Structure
End Class
