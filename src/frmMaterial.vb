' Declares the controls of a Windows Forms dialog for material properties, plus two public fields
' through which other code exchanges a material name and a MaterialProperties value with the form.
' The controls pair radio buttons with group boxes of text boxes and labels for electromagnetic,
' spring, orthotropic thermal, Newtonian and Herschel-Bulkley fluid, laminate and tapered-section
' inputs. Option Strict Off permits implicit narrowing conversions and late binding anywhere in
' this class.
Option Strict Off
Option Explicit On
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Friend Class frmMaterial
	Inherits System.Windows.Forms.Form
#Region "Windows Form Designer generated code "
	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer
	''' <summary>
	''' Friend WithEvents lets other code in the assembly reach these controls and lets their events
	''' be handled through Handles clauses.
	''' </summary>
	Friend WithEvents rdoEMExtensive As System.Windows.Forms.RadioButton
	Friend WithEvents grpEMExtensive As System.Windows.Forms.GroupBox
	Friend WithEvents txtResistance As System.Windows.Forms.TextBox
	Friend WithEvents Label164 As System.Windows.Forms.Label
	Friend WithEvents txtTempDepCp As System.Windows.Forms.TextBox
	Friend WithEvents txtTepDepThCond As System.Windows.Forms.TextBox
	Friend WithEvents Label154 As System.Windows.Forms.Label
	Friend WithEvents Label152 As System.Windows.Forms.Label
	Friend WithEvents Label133 As System.Windows.Forms.Label
	''' <summary>
	''' One None radio button exists for each of the geometry, mechanical, thermal, fluid and
	''' electromagnetic categories.
	''' </summary>
	Friend WithEvents rdoGeoNone As System.Windows.Forms.RadioButton
	Friend WithEvents rdoMechNone As System.Windows.Forms.RadioButton
	Friend WithEvents rdoThermNone As System.Windows.Forms.RadioButton
	Friend WithEvents rdoFluidNone As System.Windows.Forms.RadioButton
	Friend WithEvents rdoEMNone As System.Windows.Forms.RadioButton
	Friend WithEvents grpSpring As System.Windows.Forms.GroupBox
	Friend WithEvents Label166 As System.Windows.Forms.Label
	Friend WithEvents txtSpringConstant As System.Windows.Forms.TextBox
	Friend WithEvents Label168 As System.Windows.Forms.Label
	Friend WithEvents txtFreeLength As System.Windows.Forms.TextBox
	Friend WithEvents rdoSpring As System.Windows.Forms.RadioButton
	''' <summary>
	''' This group takes three thermal conductivities, U, V and W, and a specific heat; the W box
	''' and label are declared further down, apart from U and V.
	''' </summary>
	Friend WithEvents grpThOrthotropicLocal As System.Windows.Forms.GroupBox
	Friend WithEvents txtSpecificHeatLocal As System.Windows.Forms.TextBox
	Friend WithEvents lblSpecificHeatLocal As System.Windows.Forms.Label
	Friend WithEvents txtThermalCondV As System.Windows.Forms.TextBox
	Friend WithEvents lblThermalCondV As System.Windows.Forms.Label
	Friend WithEvents txtThermalCondU As System.Windows.Forms.TextBox
	Friend WithEvents lblThermalCondU As System.Windows.Forms.Label
	Friend WithEvents rdoThOrthotropicLocal As System.Windows.Forms.RadioButton
	Friend WithEvents rdoFlHerschelBulkley As System.Windows.Forms.RadioButton
	Friend WithEvents rdoFlNewtonian As System.Windows.Forms.RadioButton
	''' <summary>
	''' The Newtonian group needs only a single viscosity value.
	''' </summary>
	Friend WithEvents grpFlNewtonian As System.Windows.Forms.GroupBox
	Friend WithEvents txtViscosity2 As System.Windows.Forms.TextBox
	Friend WithEvents Label119 As System.Windows.Forms.Label
	''' <summary>
	''' The three inputs match the Herschel-Bulkley model, where stress equals critical stress plus
	''' consistency times shear rate raised to exponent n.
	''' </summary>
	Friend WithEvents grpFlHerschelBulkley As System.Windows.Forms.GroupBox
	Friend WithEvents txtExponentn2 As System.Windows.Forms.TextBox
	Friend WithEvents Label120 As System.Windows.Forms.Label
	Friend WithEvents txtConsistence2 As System.Windows.Forms.TextBox
	Friend WithEvents Label121 As System.Windows.Forms.Label
	Friend WithEvents txtCriticalStress2 As System.Windows.Forms.TextBox
	Friend WithEvents Label122 As System.Windows.Forms.Label
	Friend WithEvents txtThermalCondW As System.Windows.Forms.TextBox
	Friend WithEvents lblThermalCondW As System.Windows.Forms.Label
	Friend WithEvents grpLaminate As System.Windows.Forms.GroupBox
	Friend WithEvents txtLaminateLayers As System.Windows.Forms.TextBox
	Friend WithEvents Label17 As System.Windows.Forms.Label
	Friend WithEvents rdoLaminate As System.Windows.Forms.RadioButton
	''' <summary>
	''' A tapered section takes an area and a perimeter for each of two sets, numbered 1 and 2.
	''' </summary>
	Friend WithEvents grpTaperedGeneralSection As System.Windows.Forms.GroupBox
	Friend WithEvents txtPerimeter2 As System.Windows.Forms.TextBox
	Friend WithEvents Label39 As System.Windows.Forms.Label
	Friend WithEvents txtArea2 As System.Windows.Forms.TextBox
	Friend WithEvents Label40 As System.Windows.Forms.Label
	Friend WithEvents txtPerimeter1 As System.Windows.Forms.TextBox
	Friend WithEvents Label41 As System.Windows.Forms.Label
	Friend WithEvents txtArea1 As System.Windows.Forms.TextBox
	Friend WithEvents Label42 As System.Windows.Forms.Label
#End Region 
    ''' <summary>
    ''' Both public fields stay Nothing until some code assigns them.
    ''' </summary>
    Public MaterialName As String
    Public Material As MaterialProperties

End Class
