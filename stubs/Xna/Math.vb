' Stand-in for XNA 3.1 (Microsoft.Xna.Framework), a renderer not served by any registry: math types
' compute for real, device/effect/buffer calls keep what they are given and draw nothing.
' Vectors are rows: Vector3.Transform(v, M) = v * M, with the translation in M41..M43.

Namespace Microsoft.Xna.Framework

    Public Structure Vector2
        Public X, Y As Single
    End Structure

    Public Structure Vector3
        Public X, Y, Z As Single

        Public Sub New(ByVal x As Single, ByVal y As Single, ByVal z As Single)
            Me.X = x : Me.Y = y : Me.Z = z
        End Sub

        Public Shared Function Add(ByVal value1 As Vector3, ByVal value2 As Vector3) As Vector3
            Return New Vector3(value1.X + value2.X, value1.Y + value2.Y, value1.Z + value2.Z)
        End Function

        Public Shared Function Subtract(ByVal value1 As Vector3, ByVal value2 As Vector3) As Vector3
            Return New Vector3(value1.X - value2.X, value1.Y - value2.Y, value1.Z - value2.Z)
        End Function

        Public Shared Function Multiply(ByVal value1 As Vector3, ByVal scaleFactor As Single) As Vector3
            Return New Vector3(value1.X * scaleFactor, value1.Y * scaleFactor, value1.Z * scaleFactor)
        End Function

        Public Shared Function Cross(ByVal vector1 As Vector3, ByVal vector2 As Vector3) As Vector3
            Return New Vector3(vector1.Y * vector2.Z - vector1.Z * vector2.Y,
                               vector1.Z * vector2.X - vector1.X * vector2.Z,
                               vector1.X * vector2.Y - vector1.Y * vector2.X)
        End Function

        Public Shared Function Dot(ByVal vector1 As Vector3, ByVal vector2 As Vector3) As Single
            Return vector1.X * vector2.X + vector1.Y * vector2.Y + vector1.Z * vector2.Z
        End Function

        Public Shared Function Normalize(ByVal value As Vector3) As Vector3
            value.Normalize()
            Return value
        End Function

        Public Shared Function Transform(ByVal position As Vector3, ByVal matrix As Matrix) As Vector3
            Return New Vector3(position.X * matrix.M11 + position.Y * matrix.M21 + position.Z * matrix.M31 + matrix.M41,
                               position.X * matrix.M12 + position.Y * matrix.M22 + position.Z * matrix.M32 + matrix.M42,
                               position.X * matrix.M13 + position.Y * matrix.M23 + position.Z * matrix.M33 + matrix.M43)
        End Function

        Public Shared Function TransformNormal(ByVal normal As Vector3, ByVal matrix As Matrix) As Vector3
            Return New Vector3(normal.X * matrix.M11 + normal.Y * matrix.M21 + normal.Z * matrix.M31,
                               normal.X * matrix.M12 + normal.Y * matrix.M22 + normal.Z * matrix.M32,
                               normal.X * matrix.M13 + normal.Y * matrix.M23 + normal.Z * matrix.M33)
        End Function

        ' A zero vector comes out as NaN, as in XNA.
        Public Sub Normalize()
            Dim factor As Single = 1.0F / Length()
            X *= factor : Y *= factor : Z *= factor
        End Sub

        Public Function Length() As Single
            Return CSng(System.Math.Sqrt(LengthSquared()))
        End Function

        Public Function LengthSquared() As Single
            Return X * X + Y * Y + Z * Z
        End Function

        Public Shared Operator +(ByVal value1 As Vector3, ByVal value2 As Vector3) As Vector3
            Return Add(value1, value2)
        End Operator

        Public Shared Operator -(ByVal value1 As Vector3, ByVal value2 As Vector3) As Vector3
            Return Subtract(value1, value2)
        End Operator
    End Structure

    Public Structure Matrix
        Public M11, M12, M13, M14, M21, M22, M23, M24, M31, M32, M33, M34, M41, M42, M43, M44 As Single

        Public Shared ReadOnly Property Identity As Matrix
            Get
                Return FromArray(New Single(,) {{1, 0, 0, 0}, {0, 1, 0, 0}, {0, 0, 1, 0}, {0, 0, 0, 1}})
            End Get
        End Property

        Public Shared Function CreateFromAxisAngle(ByVal axis As Vector3, ByVal angle As Single) As Matrix
            Dim x = axis.X, y = axis.Y, z = axis.Z
            Dim s = CSng(System.Math.Sin(angle)), c = CSng(System.Math.Cos(angle))
            Dim xx = x * x, yy = y * y, zz = z * z, xy = x * y, xz = x * z, yz = y * z
            Return FromArray(New Single(,) {{xx + c * (1 - xx), xy - c * xy + s * z, xz - c * xz - s * y, 0},
                                            {xy - c * xy - s * z, yy + c * (1 - yy), yz - c * yz + s * x, 0},
                                            {xz - c * xz + s * y, yz - c * yz - s * x, zz + c * (1 - zz), 0},
                                            {0, 0, 0, 1}})
        End Function

        Public Shared Function CreateLookAt(ByVal cameraPosition As Vector3, ByVal cameraTarget As Vector3, ByVal cameraUpVector As Vector3) As Matrix
            Dim zAxis = Vector3.Normalize(cameraPosition - cameraTarget)
            Dim xAxis = Vector3.Normalize(Vector3.Cross(cameraUpVector, zAxis))
            Dim yAxis = Vector3.Cross(zAxis, xAxis)
            Return FromArray(New Single(,) {{xAxis.X, yAxis.X, zAxis.X, 0},
                                            {xAxis.Y, yAxis.Y, zAxis.Y, 0},
                                            {xAxis.Z, yAxis.Z, zAxis.Z, 0},
                                            {-Vector3.Dot(xAxis, cameraPosition), -Vector3.Dot(yAxis, cameraPosition), -Vector3.Dot(zAxis, cameraPosition), 1}})
        End Function

        Public Shared Function CreateOrthographic(ByVal width As Single, ByVal height As Single, ByVal zNearPlane As Single, ByVal zFarPlane As Single) As Matrix
            Return FromArray(New Single(,) {{2 / width, 0, 0, 0},
                                            {0, 2 / height, 0, 0},
                                            {0, 0, 1 / (zNearPlane - zFarPlane), 0},
                                            {0, 0, zNearPlane / (zNearPlane - zFarPlane), 1}})
        End Function

        Public Shared Function CreateRotationX(ByVal radians As Single) As Matrix
            Dim s = CSng(System.Math.Sin(radians)), c = CSng(System.Math.Cos(radians))
            Return FromArray(New Single(,) {{1, 0, 0, 0}, {0, c, s, 0}, {0, -s, c, 0}, {0, 0, 0, 1}})
        End Function

        Public Shared Function CreateRotationY(ByVal radians As Single) As Matrix
            Dim s = CSng(System.Math.Sin(radians)), c = CSng(System.Math.Cos(radians))
            Return FromArray(New Single(,) {{c, 0, -s, 0}, {0, 1, 0, 0}, {s, 0, c, 0}, {0, 0, 0, 1}})
        End Function

        Public Shared Function CreateRotationZ(ByVal radians As Single) As Matrix
            Dim s = CSng(System.Math.Sin(radians)), c = CSng(System.Math.Cos(radians))
            Return FromArray(New Single(,) {{c, s, 0, 0}, {-s, c, 0, 0}, {0, 0, 1, 0}, {0, 0, 0, 1}})
        End Function

        Public Shared Function Multiply(ByVal matrix1 As Matrix, ByVal matrix2 As Matrix) As Matrix
            Dim a = matrix1.ToArray(), b = matrix2.ToArray()
            Dim result(3, 3) As Single
            For i = 0 To 3
                For j = 0 To 3
                    result(i, j) = a(i, 0) * b(0, j) + a(i, 1) * b(1, j) + a(i, 2) * b(2, j) + a(i, 3) * b(3, j)
                Next
            Next
            Return FromArray(result)
        End Function

        Public Shared Operator *(ByVal matrix1 As Matrix, ByVal matrix2 As Matrix) As Matrix
            Return Multiply(matrix1, matrix2)
        End Operator

        Public Function Determinant() As Single
            Dim a = ToArray()
            Return a(0, 0) * Minor(a, 0, 0) - a(0, 1) * Minor(a, 0, 1) + a(0, 2) * Minor(a, 0, 2) - a(0, 3) * Minor(a, 0, 3)
        End Function

        ' Adjugate over determinant; Viewport.Unproject uses it.
        Friend Shared Function Invert(ByVal matrix As Matrix) As Matrix
            ' Invert is Friend here, so only this assembly can call it, where XNA's Matrix.Invert
            ' is public.
            Dim a = matrix.ToArray(), det = matrix.Determinant()
            Dim result(3, 3) As Single
            For i = 0 To 3
                For j = 0 To 3
                    result(i, j) = If((i + j) Mod 2 = 0, 1, -1) * Minor(a, j, i) / det
                Next
            Next
            Return FromArray(result)
        End Function

        ' Determinant of the 3x3 matrix left when row and col are struck out.
        Private Shared Function Minor(ByVal a As Single(,), ByVal row As Integer, ByVal col As Integer) As Single
            Dim r(2), c(2) As Integer, nr, nc As Integer
            For k = 0 To 3
                If k <> row Then r(nr) = k : nr += 1
                If k <> col Then c(nc) = k : nc += 1
            Next
            Return a(r(0), c(0)) * (a(r(1), c(1)) * a(r(2), c(2)) - a(r(1), c(2)) * a(r(2), c(1))) -
                   a(r(0), c(1)) * (a(r(1), c(0)) * a(r(2), c(2)) - a(r(1), c(2)) * a(r(2), c(0))) +
                   a(r(0), c(2)) * (a(r(1), c(0)) * a(r(2), c(1)) - a(r(1), c(1)) * a(r(2), c(0)))
        End Function

        Private Function ToArray() As Single(,)
            Return New Single(,) {{M11, M12, M13, M14}, {M21, M22, M23, M24}, {M31, M32, M33, M34}, {M41, M42, M43, M44}}
        End Function

        Private Shared Function FromArray(ByVal a As Single(,)) As Matrix
            Return New Matrix With {.M11 = a(0, 0), .M12 = a(0, 1), .M13 = a(0, 2), .M14 = a(0, 3),
                                    .M21 = a(1, 0), .M22 = a(1, 1), .M23 = a(1, 2), .M24 = a(1, 3),
                                    .M31 = a(2, 0), .M32 = a(2, 1), .M33 = a(2, 2), .M34 = a(2, 3),
                                    .M41 = a(3, 0), .M42 = a(3, 1), .M43 = a(3, 2), .M44 = a(3, 3)}
        End Function
    End Structure

End Namespace
