''' <summary>
''' Contract for a pressure load, with members matching ILinePressure in signature: deep copy, LIML
''' XML output, XNA rendering, editor controls and a graph. Loads go into an ISolvable per load case
''' with nodal temperatures, or at a given time, for the INamedSelection passed in.
''' </summary>
Friend Interface IPressure
    Function DeepCopy() As IPressure
    Sub WriteLimlFile(ByVal Writer As System.Xml.XmlWriter)
    Sub ApplyLoads(ByVal model As ModelData, ByVal equations As ISolvable, ByVal loadCaseId As Integer, ByVal nodalTemperatures() As Double, ByVal namedSelection As INamedSelection)
    Sub ApplyLoadsAtTime(ByVal model As ModelData, ByVal equations As ISolvable, ByVal time As Double, ByVal namedSelection As INamedSelection)
    Sub ShowGraph(ByVal label As String)
    Function UiEditControls(ByVal allowTimeDependence As Boolean) As System.Collections.Generic.IList(Of LoadComponentEditor)
    Sub Render(ByRef Display As ViewSettings, ByVal model As ModelData, ByVal xnaDevice As Microsoft.Xna.Framework.Graphics.GraphicsDevice, ByRef effect As Microsoft.Xna.Framework.Graphics.BasicEffect, ByVal namedSelection As INamedSelection, ByVal time As Double)

End Interface
