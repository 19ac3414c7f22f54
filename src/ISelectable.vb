''' <summary>
''' Something that can draw itself in the 3-D view and tells when it must be drawn again.
''' </summary>
Friend Interface ISelectable
    Function DoesItNeedToRenderGraphics() As Boolean
    Sub Render(ByRef Display As ViewSettings, ByVal model As ModelData, ByVal xnaDevice As Microsoft.Xna.Framework.Graphics.GraphicsDevice, ByRef effect As Microsoft.Xna.Framework.Graphics.BasicEffect, ByVal time As Double, ByVal isActive As Boolean)
End Interface
