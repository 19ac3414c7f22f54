' Holds one background image file, loads it lazily on its first render as an XNA texture plus a
' six-vertex rectangle sized in pixels to the image, and draws it through a BasicEffect supplied
' by the caller. The constructor fixes the file path. DeepCopy copies only the path and the error
' flag, so a copy loads its own GPU resources when it is first drawn. ManagerTreeNode shows the
' file in the manager tree, with a warning if the last load found no file. WriteLimlFile saves the
' path relative to a reference folder.
Imports Microsoft.Xna.Framework.Graphics
Imports Microsoft.Xna.Framework

Friend Class BackgroundPicture

    ''' <summary>
    ''' Used for loading, for the tree-node label and, made relative, for saving.
    ''' </summary>
    Dim AbsolutePathFileName As String

    Dim GraphicsVertexBuffer As VertexBuffer
    Dim GraphicsTexture As Texture2D
    Dim GraphicsVertexDeclaration As VertexDeclaration
    ''' <summary>
    ''' Set only by Initialize, to True after a FileNotFoundException, and read by ManagerTreeNode.
    ''' </summary>
    Dim FileAccessError As Boolean

    ''' <summary>
    ''' An empty referencePath means fileName is used as given; otherwise the two are joined, so
    ''' "pics" and "a.png" give "pics\a.png", and a rooted fileName is kept unchanged by
    ''' Path.Combine.
    ''' </summary>
    Public Sub New(ByVal fileName As String, ByVal referencePath As String)

        ' determine absolute path of the file
        If referencePath = "" Then
            ' use filename as absolute path
            AbsolutePathFileName = fileName
        Else
            AbsolutePathFileName = System.IO.Path.Combine(referencePath, fileName)
        End If
    End Sub

    Public Sub New()

    End Sub

    ''' <summary>
    ''' The vertex buffer, texture and declaration are not copied, so the copy runs Initialize on
    ''' its first RenderGraphics.
    ''' </summary>
    Public Function DeepCopy() As BackgroundPicture
        Dim newBackgroundPicture As New BackgroundPicture
        newBackgroundPicture.AbsolutePathFileName = Me.AbsolutePathFileName
        ' FileAccessError
        newBackgroundPicture.FileAccessError = Me.FileAccessError

        Return newBackgroundPicture
    End Function

    ''' <summary>
    ''' The label is the file name alone, without its folder; the operations object gets both the
    ''' container and this picture so node actions can act on it within its collection.
    ''' </summary>
    Public Function ManagerTreeNode(ByVal container As BackgroundPictureCollection) As TreeNode
        ' Manager node
        Dim aTreeNode As New ManagerCustomTreeNode(System.IO.Path.GetFileName(Me.AbsolutePathFileName), New BackgroundPictureOperations(container, Me), 18)

        ' report errors, if any
        If FileAccessError = True Then
            aTreeNode.ReportError("File not found: " & Me.AbsolutePathFileName, ErrorType.Warning)
        End If

        Return aTreeNode
    End Function

    Private Sub Initialize()

        ' load the background file
        Dim originalBitmap As System.Drawing.Bitmap = Nothing

        ' make background plane variables
        Dim BackgroundPlane(5) As VertexPositionNormalTexture

        Try
            ' Cleared first so a later successful load removes an earlier error.
            FileAccessError = False
            ' The bitmap is used only for its pixel width and height; the texture is loaded from
            ' the same file on the next line.
            originalBitmap = CType(System.Drawing.Image.FromFile(Me.AbsolutePathFileName), System.Drawing.Bitmap)
            Me.GraphicsTexture = Texture2D.FromFile(CommonCode.XnaDevice, Me.AbsolutePathFileName)

            ' Triangles (0,1,2) and (3,4,5) cover the rectangle from the origin to (Width, Height)
            ' in the Z=0 plane; a 640x480 image gives corners (0,0), (640,0), (0,480) and
            ' (640,480), with two corners shared by both triangles.
            BackgroundPlane(0).Position.X = 0
            BackgroundPlane(0).Position.Y = 0
            BackgroundPlane(0).Position.Z = 0

            BackgroundPlane(1).Position.X = originalBitmap.Width
            BackgroundPlane(1).Position.Y = 0
            BackgroundPlane(1).Position.Z = 0

            BackgroundPlane(2).Position.X = 0
            BackgroundPlane(2).Position.Y = originalBitmap.Height
            BackgroundPlane(2).Position.Z = 0

            BackgroundPlane(3).Position.X = originalBitmap.Width
            BackgroundPlane(3).Position.Y = 0
            BackgroundPlane(3).Position.Z = 0

            BackgroundPlane(4).Position.X = originalBitmap.Width
            BackgroundPlane(4).Position.Y = originalBitmap.Height
            BackgroundPlane(4).Position.Z = 0

            BackgroundPlane(5).Position.X = 0
            BackgroundPlane(5).Position.Y = originalBitmap.Height
            BackgroundPlane(5).Position.Z = 0

            ' V runs opposite to Y: Y=0 takes V=1, the image's bottom row, and Y=Height takes V=0,
            ' its top row.
            BackgroundPlane(0).TextureCoordinate.X = 0
            BackgroundPlane(0).TextureCoordinate.Y = 1

            BackgroundPlane(1).TextureCoordinate.X = 1
            BackgroundPlane(1).TextureCoordinate.Y = 1

            BackgroundPlane(2).TextureCoordinate.X = 0
            BackgroundPlane(2).TextureCoordinate.Y = 0

            BackgroundPlane(3).TextureCoordinate.X = 1
            BackgroundPlane(3).TextureCoordinate.Y = 1

            BackgroundPlane(4).TextureCoordinate.X = 1
            BackgroundPlane(4).TextureCoordinate.Y = 0

            BackgroundPlane(5).TextureCoordinate.X = 0
            BackgroundPlane(5).TextureCoordinate.Y = 0


            ' Only Z is set, so every normal is (0,0,-1).
            BackgroundPlane(0).Normal.Z = -1
            BackgroundPlane(1).Normal.Z = -1
            BackgroundPlane(2).Normal.Z = -1
            BackgroundPlane(3).Normal.Z = -1
            BackgroundPlane(4).Normal.Z = -1
            BackgroundPlane(5).Normal.Z = -1

            ' load BackgroundPlaneVertexBuffer
            Me.GraphicsVertexBuffer = New VertexBuffer(CommonCode.XnaDevice, GetType(VertexPositionNormalTexture), 6, BufferUsage.None)
            Me.GraphicsVertexBuffer.SetData(Of VertexPositionNormalTexture)(BackgroundPlane)

        Catch e As System.IO.FileNotFoundException
            FileAccessError = True
        Finally
            ' Runs on success and failure alike, releasing the bitmap and the file it keeps open.
            If originalBitmap IsNot Nothing Then
                originalBitmap.Dispose()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Nothing is drawn unless both the buffer and the texture exist; the effect's texture and
    ''' vertex-color flags are changed for this draw and then set back.
    ''' </summary>
    Public Sub RenderGraphics(ByVal xnaDevice As GraphicsDevice, ByRef effect As BasicEffect)
        ' check to see if initialization needed
        If Me.GraphicsVertexBuffer Is Nothing Then
            Initialize()
        End If

        If Me.GraphicsVertexBuffer IsNot Nothing And Me.GraphicsTexture IsNot Nothing Then
            ' use effect to draw BackgroundPlane with texture
            ' since the planes were loaded as a BackgroundPlaneVertexBuffer, use 'basic effect'
            effect.TextureEnabled = True
            effect.VertexColorEnabled = False

            ' prepare to draw by setting the proper vertex format and source
            If Me.GraphicsVertexDeclaration Is Nothing Then
                ' Created once and reused on every later frame.
                Me.GraphicsVertexDeclaration = New VertexDeclaration(xnaDevice, VertexPositionNormalTexture.VertexElements)
            End If
            Dim vertexDeclaration As VertexDeclaration = Me.GraphicsVertexDeclaration
            xnaDevice.VertexDeclaration = vertexDeclaration
            xnaDevice.Vertices(0).SetSource(Me.GraphicsVertexBuffer, 0, _
                                         vertexDeclaration.GetVertexStrideSize(0))
            ' set the texture
            effect.Texture = Me.GraphicsTexture

            ' then draw
            Direct3D.DrawVertices(effect, PrimitiveType.TriangleList, _
                                      0, 6)

            ' reset basicEffect as needed.
            effect.TextureEnabled = False
            ' Leaves the effect with texturing off and vertex colors on for whatever draws next.
            effect.VertexColorEnabled = True

        End If

    End Sub

    ''' <summary>
    ''' Writes one empty image element; ReadLimlFile in the collection reads it back.
    ''' </summary>
    Public Sub WriteLimlFile(ByRef Writer As System.Xml.XmlWriter, ByVal referencePath As String)
        Writer.WriteStartElement("image")
        Writer.WriteAttributeString("filename", CommonCode.RelativizePath(Me.AbsolutePathFileName, referencePath))
        Writer.WriteEndElement()
    End Sub

End Class
