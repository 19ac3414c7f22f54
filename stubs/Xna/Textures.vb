' Stand-in for XNA 3.1 (Microsoft.Xna.Framework.Graphics), a renderer not served by any registry:
' math types compute for real, device/effect/buffer calls keep what they are given and draw nothing.
' Color packs as XNA 3.1 does (A, R, G, B from the high byte down, as System.Drawing's ToArgb);
' textures keep the pixels they are given and Save writes them with System.Drawing.

Namespace Microsoft.Xna.Framework.Graphics

    Public Structure Color
        Public Property PackedValue As UInteger

        Public Sub New(ByVal r As Byte, ByVal g As Byte, ByVal b As Byte)
            PackedValue = &HFF000000UI Or CUInt(r) << 16 Or CUInt(g) << 8 Or b
        End Sub

        Public Property A As Byte
            Get
                Return GetByte(24)
            End Get
            Set(ByVal value As Byte)
                SetByte(24, value)
            End Set
        End Property

        Public Property R As Byte
            Get
                Return GetByte(16)
            End Get
            Set(ByVal value As Byte)
                SetByte(16, value)
            End Set
        End Property

        Public Property G As Byte
            Get
                Return GetByte(8)
            End Get
            Set(ByVal value As Byte)
                SetByte(8, value)
            End Set
        End Property

        Public Property B As Byte
            Get
                Return GetByte(0)
            End Get
            Set(ByVal value As Byte)
                SetByte(0, value)
            End Set
        End Property

        Private Function GetByte(ByVal shift As Integer) As Byte
            Return CByte((PackedValue >> shift) And 255UI)
        End Function

        Private Sub SetByte(ByVal shift As Integer, ByVal value As Byte)
            PackedValue = (PackedValue And Not (255UI << shift)) Or (CUInt(value) << shift)
        End Sub

        Public Function ToVector3() As Vector3
            Return New Vector3(R / 255.0F, G / 255.0F, B / 255.0F)
        End Function

        Public Shared Operator =(ByVal a As Color, ByVal b As Color) As Boolean
            Return a.PackedValue = b.PackedValue
        End Operator

        Public Shared Operator <>(ByVal a As Color, ByVal b As Color) As Boolean
            Return a.PackedValue <> b.PackedValue
        End Operator

        Public Shared ReadOnly Black As New Color With {.PackedValue = &HFF000000UI}
        Public Shared ReadOnly Blue As New Color With {.PackedValue = &HFF0000FFUI}
        Public Shared ReadOnly DarkRed As New Color With {.PackedValue = &HFF8B0000UI}
        Public Shared ReadOnly Fuchsia As New Color With {.PackedValue = &HFFFF00FFUI}
        Public Shared ReadOnly Goldenrod As New Color With {.PackedValue = &HFFDAA520UI}
        Public Shared ReadOnly White As New Color With {.PackedValue = &HFFFFFFFFUI}
    End Structure

    Public Class Texture2D
        Inherits GraphicsResource
        Private ReadOnly width, height As Integer
        ' Texels as packed colours, row by row; Nothing until SetData or FromFile fills them.
        Private pixels() As UInteger

        Public Sub New(ByVal graphicsDevice As GraphicsDevice, ByVal width As Integer, ByVal height As Integer)
            Me.width = width : Me.height = height
        End Sub

        ''' <summary>
        ''' numberLevels, usage and format are ignored and the texture keeps a single level of
        ''' packed colours, where XNA creates the mipmap levels asked for in the given format.
        ''' </summary>
        Public Sub New(ByVal graphicsDevice As GraphicsDevice, ByVal width As Integer, ByVal height As Integer, ByVal numberLevels As Integer, ByVal usage As TextureUsage, ByVal format As SurfaceFormat)
            Me.New(graphicsDevice, width, height)
        End Sub

        Public Shared Function FromFile(ByVal graphicsDevice As GraphicsDevice, ByVal filename As String) As Texture2D
            Using bitmap As New System.Drawing.Bitmap(filename)
                Dim texture As New Texture2D(graphicsDevice, bitmap.Width, bitmap.Height)
                ReDim texture.pixels(bitmap.Width * bitmap.Height - 1)
                For i = 0 To texture.pixels.Length - 1
                    texture.pixels(i) = CUInt(bitmap.GetPixel(i Mod bitmap.Width, i \ bitmap.Width).ToArgb And &HFFFFFFFFL)
                Next
                Return texture
            End Using
        End Function

        ' Color and UInteger (packed colour) data are kept; the surface format is always Color here.
        Public Sub SetData(Of T As Structure)(ByVal data() As T)
            SetData(data, 0, data.Length, SetDataOptions.None)
        End Sub

        Public Sub SetData(Of T As Structure)(ByVal data() As T, ByVal startIndex As Integer, ByVal elementCount As Integer, ByVal options As SetDataOptions)
            ReDim pixels(elementCount - 1)
            For i = 0 To elementCount - 1
                Dim value As Object = data(startIndex + i)
                pixels(i) = If(TypeOf value Is Color, CType(value, Color).PackedValue, CUInt(value))
            Next
        End Sub

        Public Sub Save(ByVal filename As String, ByVal format As ImageFileFormat)
            Using bitmap As New System.Drawing.Bitmap(width, height)
                If pixels IsNot Nothing Then
                    For i = 0 To System.Math.Min(pixels.Length, width * height) - 1
                        Dim c As New Color With {.PackedValue = pixels(i)}
                        bitmap.SetPixel(i Mod width, i \ width, System.Drawing.Color.FromArgb(c.A, c.R, c.G, c.B))
                    Next
                End If
                bitmap.Save(filename, If(format = ImageFileFormat.Png, System.Drawing.Imaging.ImageFormat.Png, System.Drawing.Imaging.ImageFormat.Bmp))
            End Using
        End Sub
    End Class

    Public Class ResolveTexture2D
        Inherits Texture2D

        Public Sub New(ByVal graphicsDevice As GraphicsDevice, ByVal width As Integer, ByVal height As Integer, ByVal numberLevels As Integer, ByVal format As SurfaceFormat)
            MyBase.New(graphicsDevice, width, height)
        End Sub
    End Class

End Namespace
