Namespace My.Resources
    
    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "2.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()>  _
    Friend Module Resources
        
        Private resourceMan As Global.System.Resources.ResourceManager
        
        Private resourceCulture As Global.System.Globalization.CultureInfo
        
        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("Lisa8.Resources", GetType(Resources).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property
        
        '''<summary>
        '''  Overrides the current thread's CurrentUICulture property for all
        '''  resource lookups using this strongly typed resource class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set
                resourceCulture = value
            End Set
        End Property
        
        Friend ReadOnly Property animation2() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("animation2", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property ARC() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("ARC", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Arc3Point() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Arc3Point", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property ArcCenterStart() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("ArcCenterStart", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Blank() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Blank", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property C() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("C", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property ChangeType() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("ChangeType", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property CircPlate() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("CircPlate", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Circular() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Circular", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property CircularTube() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("CircularTube", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Cone() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Cone", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Copy_and_move() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Copy_and_move", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Copy_and_rotate() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Copy_and_rotate", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property CurveGen() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("CurveGen", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Def() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Def", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property DefUnDef() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DefUnDef", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property DeleteIcon() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DeleteIcon", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property downarrowbutton() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("downarrowbutton", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property element_axes() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("element_axes", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Element_numbers() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Element_numbers", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property element_properties() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("element_properties", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property ElementHex20() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("ElementHex20", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property ElementHex8() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("ElementHex8", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property ElementLine2() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("ElementLine2", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property ElementLine3() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("ElementLine3", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property ElementPyr13() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("ElementPyr13", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property ElementPyr5() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("ElementPyr5", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property ElementQuad12() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("ElementQuad12", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property ElementQuad4() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("ElementQuad4", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property ElementQuad8() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("ElementQuad8", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property ElementQuad9() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("ElementQuad9", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property ElementSelection() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("ElementSelection", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property ElementTet10() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("ElementTet10", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property ElementTet4() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("ElementTet4", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property ElementTri3() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("ElementTri3", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property ElementTri6() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("ElementTri6", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property ElementWedge15() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("ElementWedge15", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property ElementWedge6() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("ElementWedge6", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property EllipseGenerator() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("EllipseGenerator", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property EllipseIcon() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("EllipseIcon", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property EqualsIcon() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("EqualsIcon", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property error_checker() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("error_checker", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property error_error() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("error_error", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property error_warning() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("error_warning", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property extrude() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("extrude", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property FaceSelection() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("FaceSelection", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property FilePagePicture() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("FilePagePicture", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property fit_all() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("fit_all", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property FolderComponents() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("FolderComponents", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property FolderGeometry() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("FolderGeometry", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property FolderInitialConditions() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("FolderInitialConditions", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property FolderLoads() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("FolderLoads", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property FolderMaterials() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("FolderMaterials", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property FolderNamedSelections() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("FolderNamedSelections", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property FolderSolution() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("FolderSolution", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property fonttexture() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("fonttexture", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property fonttexturebold() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("fonttexturebold", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property front_view() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("front_view", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property geometry() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("geometry", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property GraduatedLine() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("GraduatedLine", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property gravity() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("gravity", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property hidden_view() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("hidden_view", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property HideInterior() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("HideInterior", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property I() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("I", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property InitialConditions() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("InitialConditions", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property JigsawPiece() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("JigsawPiece", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property L() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("L", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Lightning() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Lightning", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property LINE() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("LINE", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property LisaIcon() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("LisaIcon", resourceCulture)
                Return CType(obj,System.Drawing.Icon)
            End Get
        End Property
        
        Friend ReadOnly Property LoadAndConstraint() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("LoadAndConstraint", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property LoadAndConstraintDelete() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("LoadAndConstraintDelete", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property loadcases() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("loadcases", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property LoadInto() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("LoadInto", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property LoadsAndConstraints() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("LoadsAndConstraints", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property LoadsVisibility() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("LoadsVisibility", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property materialIcon2b() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("materialIcon2b", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property mirror() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("mirror", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property NewNode() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("NewNode", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property node_dots() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("node_dots", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property node_numbers() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("node_numbers", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property node_properties() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("node_properties", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property nodedotcurrentselection() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("nodedotcurrentselection", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property nodedotnamedselection() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("nodedotnamedselection", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property nodes_between() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("nodes_between", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property nodes_merge() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("nodes_merge", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property NodeSelection() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("NodeSelection", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property NozzleOnCylindricalHead() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("NozzleOnCylindricalHead", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property NozzleOnSphericalHead() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("NozzleOnSphericalHead", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Octagon() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Octagon", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property OctHole() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("OctHole", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Parabola() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Parabola", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property playpausebutton() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("playpausebutton", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property polyline() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("polyline", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Polyshell() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Polyshell", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property PostPro() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("PostPro", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property PrePro() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("PrePro", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property quickhex() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("quickhex", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property quickquad() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("quickquad", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Rect() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Rect", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property RECTANGL() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("RECTANGL", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property RectTube() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("RectTube", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property redo() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("redo", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Refine() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Refine", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property revovle() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("revovle", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property rotate() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("rotate", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property RoundHole() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("RoundHole", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property scale() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("scale", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property selectElements() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("selectElements", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property selectFaces() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("selectFaces", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property selectNodes() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("selectNodes", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property semiellipsetorisphere() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("semiellipsetorisphere", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Semielypse() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Semielypse", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Sphere() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Sphere", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property SquareWithCircHole() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("SquareWithCircHole", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property SquareWithOctaHole() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("SquareWithOctaHole", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property SquareWithQuadHole() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("SquareWithQuadHole", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property StraightLine() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("StraightLine", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property SumReactions() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("SumReactions", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property T() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("T", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property TableResults() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("TableResults", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property TapeMeasureBright16x16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("TapeMeasureBright16x16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property templhex37() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("templhex37", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property templhex38() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("templhex38", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property templhex39() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("templhex39", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property templhex40() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("templhex40", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property templhex41() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("templhex41", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property templhex42() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("templhex42", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property templhex43() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("templhex43", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property templhex44() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("templhex44", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property templhex45() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("templhex45", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property templhex46() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("templhex46", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property templhex47() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("templhex47", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property templhex48() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("templhex48", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property templhex49() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("templhex49", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property templhex50() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("templhex50", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property templhex51() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("templhex51", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property templhex52() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("templhex52", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property templhex53() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("templhex53", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property templhex54() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("templhex54", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property templhex55() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("templhex55", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property templhex56() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("templhex56", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property templhex57() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("templhex57", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property templhex58() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("templhex58", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property templhex59() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("templhex59", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property templquad1() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("templquad1", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property templquad2() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("templquad2", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property templquad3() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("templquad3", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property templquad4() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("templquad4", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property templquad5() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("templquad5", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property templquad6() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("templquad6", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property templquad7() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("templquad7", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property templquad75() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("templquad75", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property templquad76() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("templquad76", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property test() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("test", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property thermometer() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("thermometer", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property ThickShells() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("ThickShells", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Torisphere() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Torisphere", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Undef() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Undef", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property undo() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("undo", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Vdesig1() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Vdesig1", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Vdesig4() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Vdesig4", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property vector_arrows() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("vector_arrows", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property wireframe() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("wireframe", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property zoom() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("zoom", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
