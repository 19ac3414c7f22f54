' Contract for a group of result field values: it reads a FieldValueType's value at a node or at
' an element's local node, renders with XNA, fills table columns from an offset and reports
' maximum displacement. DoesItNeedToRebuildMesh, asked with the deformed flag, pairs with
' RebuiltMesh, which reports that the rebuild was done.
Imports Microsoft.Xna.Framework
Imports Microsoft.Xna.Framework.Graphics

Friend Interface IFieldValueGroup

    Function ActiveNodeValue(ByVal fieldValue As FieldValueType, ByVal nodeId As Integer) As Double
    Function ActiveElementValue(ByVal fieldValue As FieldValueType, ByVal elemId As Integer, ByVal localNode As Integer) As Double
    Function ActiveFieldValueType() As FieldValueType

    Function DoesItNeedToRebuildMesh(ByVal isDeformed As Boolean) As Boolean
    Sub RebuiltMesh()

    Sub RenderGraphics(ByVal model As ModelData, ByVal xnaDevice As GraphicsDevice, ByRef effect As BasicEffect, ByVal forceTextureRebuild As Boolean)

    Function FillTable(ByVal table As TableData, ByVal columnOffset As Integer) As Integer
    Function FieldValueTypes() As System.Collections.Generic.IEnumerable(Of FieldValueType)

    ''' <summary>
    ''' Takes one FieldValueType for each of the X, Y and Z displacement components.
    ''' </summary>
    Function MaximumDisplacement(ByVal XFieldValue As FieldValueType, ByVal YFieldValue As FieldValueType, ByVal ZFieldValue As FieldValueType) As Double

End Interface
