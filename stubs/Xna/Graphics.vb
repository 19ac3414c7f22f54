' Stand-in for XNA 3.1 (Microsoft.Xna.Framework.Graphics), a renderer not served by any registry:
' math types compute for real, device/effect/buffer calls keep what they are given and draw nothing.

Namespace Microsoft.Xna.Framework.Graphics

    Public Class GraphicsAdapter
        ''' <summary>
        ''' Always a single adapter, where XNA lists every adapter the machine has.
        ''' </summary>
        Public Shared ReadOnly Property Adapters As GraphicsAdapter() = {New GraphicsAdapter}
        Public ReadOnly Property CurrentDisplayMode As New DisplayMode
    End Class

    Public Class DisplayMode
        ''' <summary>
        ''' Fixed at Color, where XNA reports the format of the display's current mode.
        ''' </summary>
        Public ReadOnly Property Format As SurfaceFormat = SurfaceFormat.Color
    End Class

    Public Class PresentationParameters
        Public Property AutoDepthStencilFormat As DepthFormat
        Public Property BackBufferWidth As Integer
        Public Property BackBufferHeight As Integer
        Public Property DeviceWindowHandle As IntPtr
        Public Property EnableAutoDepthStencil As Boolean
        Public Property SwapEffect As SwapEffect
    End Class

    Public Class GraphicsDevice
        ''' <summary>
        ''' Nothing here assigns it, so it always reads Normal, the enum's first member; XNA's
        ''' device reports Lost or NotReset while the device is lost.
        ''' </summary>
        Public ReadOnly Property GraphicsDeviceStatus As GraphicsDeviceStatus
        Public ReadOnly Property RenderState As New RenderState
        Public ReadOnly Property SamplerStates As SamplerState() = System.Linq.Enumerable.Range(0, 16).Select(Function(i) New SamplerState).ToArray
        Public ReadOnly Property Vertices As VertexStream() = System.Linq.Enumerable.Range(0, 16).Select(Function(i) New VertexStream).ToArray
        Public Property VertexDeclaration As VertexDeclaration
        Public Property Viewport As Viewport

        Public Sub New(ByVal graphicsAdapter As GraphicsAdapter, ByVal deviceType As DeviceType, ByVal renderWindowHandle As IntPtr, ByVal presentationParameters As PresentationParameters)
            Reset(presentationParameters)
        End Sub

        ' The viewport covers the back buffer; a zero width or height takes the window's client size.
        Public Sub Reset(ByVal presentationParameters As PresentationParameters)
            Dim window = System.Windows.Forms.Control.FromHandle(presentationParameters.DeviceWindowHandle)
            Viewport = New Viewport With {
                .Width = If(presentationParameters.BackBufferWidth = 0, window.ClientSize.Width, presentationParameters.BackBufferWidth),
                .Height = If(presentationParameters.BackBufferHeight = 0, window.ClientSize.Height, presentationParameters.BackBufferHeight),
                .MaxDepth = 1}
        End Sub

        Public Sub Clear(ByVal options As ClearOptions, ByVal color As Color, ByVal depth As Single, ByVal stencil As Integer)
        End Sub

        Public Sub DrawPrimitives(ByVal primitiveType As PrimitiveType, ByVal startVertex As Integer, ByVal primitiveCount As Integer)
        End Sub

        Public Sub Present()
        End Sub

        ' Nothing is drawn, so the resolved texture stays blank.
        Public Sub ResolveBackBuffer(ByVal resolveTarget As ResolveTexture2D)
        End Sub
    End Class

    Public Structure Viewport
        Public X, Y, Width, Height As Integer
        Public MinDepth, MaxDepth As Single

        ' Screen position of a world point: source * world * view * projection, divided by w.
        Public Function Project(ByVal source As Vector3, ByVal projection As Matrix, ByVal view As Matrix, ByVal world As Matrix) As Vector3
            Dim m = Matrix.Multiply(Matrix.Multiply(world, view), projection)
            Dim v = Vector3.Transform(source, m)
            Dim w = source.X * m.M14 + source.Y * m.M24 + source.Z * m.M34 + m.M44
            Return New Vector3((v.X / w + 1) * 0.5F * Width + X,
                               (-v.Y / w + 1) * 0.5F * Height + Y,
                               v.Z / w * (MaxDepth - MinDepth) + MinDepth)
        End Function

        Public Function Unproject(ByVal source As Vector3, ByVal projection As Matrix, ByVal view As Matrix, ByVal world As Matrix) As Vector3
            Dim m = Matrix.Invert(Matrix.Multiply(Matrix.Multiply(world, view), projection))
            Dim s As New Vector3((source.X - X) / Width * 2 - 1,
                                 -((source.Y - Y) / Height * 2 - 1),
                                 (source.Z - MinDepth) / (MaxDepth - MinDepth))
            Dim v = Vector3.Transform(s, m)
            Dim w = s.X * m.M14 + s.Y * m.M24 + s.Z * m.M34 + m.M44
            Return New Vector3(v.X / w, v.Y / w, v.Z / w)
        End Function
    End Structure

    Public Class RenderState
        Public Property AlphaFunction As CompareFunction
        Public Property AlphaTestEnable As Boolean
        Public Property CullMode As CullMode
        Public Property DepthBias As Single
        Public Property DepthBufferEnable As Boolean
        Public Property DepthBufferFunction As CompareFunction
        Public Property PointSize As Single
        Public Property ReferenceAlpha As Integer
    End Class

    Public Class SamplerState
        Public Property MagFilter As TextureFilter
        Public Property MinFilter As TextureFilter
    End Class

    Public Class VertexStream
        Private vertexBuffer As VertexBuffer
        Private offsetInBytes, vertexStride As Integer

        Public Sub SetSource(ByVal vertexBuffer As VertexBuffer, ByVal offsetInBytes As Integer, ByVal vertexStride As Integer)
            Me.vertexBuffer = vertexBuffer : Me.offsetInBytes = offsetInBytes : Me.vertexStride = vertexStride
        End Sub
    End Class

    Public Class EffectPool
    End Class

    Public Class BasicEffect
        Public Property AmbientLightColor As Vector3
        Public ReadOnly Property CurrentTechnique As New EffectTechnique
        Public ReadOnly Property DirectionalLight0 As New BasicDirectionalLight
        Public ReadOnly Property DirectionalLight1 As New BasicDirectionalLight
        Public Property LightingEnabled As Boolean
        Public Property Projection As Matrix = Matrix.Identity
        Public Property Texture As Texture2D
        Public Property TextureEnabled As Boolean
        Public Property VertexColorEnabled As Boolean
        Public Property View As Matrix = Matrix.Identity
        Public Property World As Matrix = Matrix.Identity

        Public Sub New(ByVal device As GraphicsDevice, ByVal effectPool As EffectPool)
        End Sub

        Public Sub Begin()
        End Sub

        Public Sub [End]()
        End Sub
    End Class

    Public Class BasicDirectionalLight
        Public Property DiffuseColor As Vector3
        Public Property Direction As Vector3
        Public Property Enabled As Boolean
    End Class

    Public Class EffectTechnique
        Public ReadOnly Property Passes As EffectPass() = {New EffectPass}
    End Class

    Public Class EffectPass
        Public Sub Begin()
        End Sub

        Public Sub [End]()
        End Sub
    End Class

    ' Buffers, declarations and textures hold nothing here that needs releasing.
    Public MustInherit Class GraphicsResource
        Implements IDisposable

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class VertexBuffer
        Inherits GraphicsResource
        Private data As Array

        Public ReadOnly Property SizeInBytes As Integer

        Public Sub New(ByVal graphicsDevice As GraphicsDevice, ByVal vertexType As Type, ByVal elementCount As Integer, ByVal usage As BufferUsage)
            SizeInBytes = elementCount * System.Runtime.InteropServices.Marshal.SizeOf(vertexType)
        End Sub

        ''' <summary>
        ''' The caller's array itself is kept, where XNA copies the vertices into the buffer, so
        ''' later changes to that array show up here.
        ''' </summary>
        Public Sub SetData(Of T As Structure)(ByVal data() As T)
            Me.data = data
        End Sub
    End Class

    Public Structure VertexElement
        Friend Stream, Offset As Short
        Friend Format As VertexElementFormat
        Friend Method As VertexElementMethod
        Friend Usage As VertexElementUsage
        Friend UsageIndex As Byte

        Public Sub New(ByVal stream As Short, ByVal offset As Short, ByVal elementFormat As VertexElementFormat, ByVal elementMethod As VertexElementMethod, ByVal elementUsage As VertexElementUsage, ByVal usageIndex As Byte)
            Me.Stream = stream : Me.Offset = offset : Format = elementFormat : Method = elementMethod : Usage = elementUsage : Me.UsageIndex = usageIndex
        End Sub
    End Structure

    Public Class VertexDeclaration
        Inherits GraphicsResource
        Private ReadOnly elements() As VertexElement

        Public Sub New(ByVal graphicsDevice As GraphicsDevice, ByVal elements() As VertexElement)
            Me.elements = elements
        End Sub

        ' The stride is the end of the last element in the stream.
        Public Function GetVertexStrideSize(ByVal stream As Integer) As Integer
            Dim stride As Integer
            For Each element In elements
                If element.Stream = stream Then
                    Dim size As Integer
                    Select Case element.Format
                        Case VertexElementFormat.Vector2 : size = 8
                        Case VertexElementFormat.Vector3 : size = 12
                        Case VertexElementFormat.Color : size = 4
                    End Select
                    stride = System.Math.Max(stride, element.Offset + size)
                End If
            Next
            Return stride
        End Function
    End Class

    Public Structure VertexPositionColor
        Public Position As Vector3
        Public Color As Color

        Public Shared ReadOnly VertexElements As VertexElement() = {
            New VertexElement(0, 0, VertexElementFormat.Vector3, VertexElementMethod.Default, VertexElementUsage.Position, 0),
            New VertexElement(0, 12, VertexElementFormat.Color, VertexElementMethod.Default, VertexElementUsage.Color, 0)}
    End Structure

    Public Structure VertexPositionNormalTexture
        Public Position As Vector3
        Public Normal As Vector3
        Public TextureCoordinate As Vector2

        Public Shared ReadOnly VertexElements As VertexElement() = {
            New VertexElement(0, 0, VertexElementFormat.Vector3, VertexElementMethod.Default, VertexElementUsage.Position, 0),
            New VertexElement(0, 12, VertexElementFormat.Vector3, VertexElementMethod.Default, VertexElementUsage.Normal, 0),
            New VertexElement(0, 24, VertexElementFormat.Vector2, VertexElementMethod.Default, VertexElementUsage.TextureCoordinate, 0)}
    End Structure

    Public Class OutOfVideoMemoryException
        Inherits Exception
    End Class

    Public Class DeviceLostException
        Inherits Exception
    End Class

    Public Enum VertexElementFormat
        Vector2
        Vector3
        Color
    End Enum

    Public Enum VertexElementMethod
        [Default]
    End Enum

    Public Enum VertexElementUsage
        Position
        Normal
        TextureCoordinate
        Color
    End Enum

    Public Enum PrimitiveType
        PointList = 1
        LineList = 2
        TriangleList = 4
    End Enum

    Public Enum BufferUsage
        None = 0
        Points = 64
    End Enum

    Public Enum CullMode
        None = 1
        CullClockwiseFace = 2
    End Enum

    Public Enum CompareFunction
        LessEqual = 4
        GreaterEqual = 7
    End Enum

    <Flags>
    Public Enum ClearOptions
        Target = 1
        DepthBuffer = 2
    End Enum

    Public Enum SwapEffect
        Discard = 1
    End Enum

    Public Enum DepthFormat
        Depth16
    End Enum

    Public Enum DeviceType
        Hardware = 1
    End Enum

    Public Enum SurfaceFormat
        Color = 1
    End Enum

    Public Enum TextureUsage
        None = 0
    End Enum

    Public Enum SetDataOptions
        None = 0
    End Enum

    Public Enum TextureFilter
        Point = 1
    End Enum

    Public Enum ImageFileFormat
        Bmp
        Png
    End Enum

    Public Enum GraphicsDeviceStatus
        Normal
        Lost
        NotReset
    End Enum

End Namespace
