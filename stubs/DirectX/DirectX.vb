' A stand-in for Managed DirectX (namespace Microsoft.DirectX): no package serves it and it cannot
' run here. Matrix and Vector3 compute for real, in Direct3D's left-handed, row-vector convention.
Namespace Microsoft.DirectX

    ''' <summary>
    ''' A 4 x 4 matrix. Points are row vectors multiplied on the left, so in Multiply(A, B) the
    ''' transform A applies first and B after it; the translation sits in the fourth row.
    ''' </summary>
    Public Structure Matrix
        Public M11 As Single, M12 As Single, M13 As Single, M14 As Single
        Public M21 As Single, M22 As Single, M23 As Single, M24 As Single
        Public M31 As Single, M32 As Single, M33 As Single, M34 As Single
        Public M41 As Single, M42 As Single, M43 As Single, M44 As Single

        Public Shared ReadOnly Property Identity As Matrix
            Get
                Dim m As Matrix
                m.M11 = 1 : m.M22 = 1 : m.M33 = 1 : m.M44 = 1
                Return m
            End Get
        End Property

        Private Function Row(ByVal i As Integer) As Single()
            Select Case i
                Case 0 : Return {M11, M12, M13, M14}
                Case 1 : Return {M21, M22, M23, M24}
                Case 2 : Return {M31, M32, M33, M34}
                Case Else : Return {M41, M42, M43, M44}
            End Select
        End Function

        Public Shared Function Multiply(ByVal left As Matrix, ByVal right As Matrix) As Matrix
            Dim r(3)() As Single, c(3, 3) As Single
            For i As Integer = 0 To 3
                r(i) = right.Row(i)
            Next
            For i As Integer = 0 To 3
                Dim a() As Single = left.Row(i)
                For j As Integer = 0 To 3
                    c(i, j) = a(0) * r(0)(j) + a(1) * r(1)(j) + a(2) * r(2)(j) + a(3) * r(3)(j)
                Next
            Next
            Return FromRows(c(0, 0), c(0, 1), c(0, 2), c(0, 3), c(1, 0), c(1, 1), c(1, 2), c(1, 3), _
                            c(2, 0), c(2, 1), c(2, 2), c(2, 3), c(3, 0), c(3, 1), c(3, 2), c(3, 3))
        End Function

        Private Shared Function FromRows(ByVal ParamArray v() As Single) As Matrix
            Dim m As Matrix
            m.M11 = v(0) : m.M12 = v(1) : m.M13 = v(2) : m.M14 = v(3)
            m.M21 = v(4) : m.M22 = v(5) : m.M23 = v(6) : m.M24 = v(7)
            m.M31 = v(8) : m.M32 = v(9) : m.M33 = v(10) : m.M34 = v(11)
            m.M41 = v(12) : m.M42 = v(13) : m.M43 = v(14) : m.M44 = v(15)
            Return m
        End Function

        Public Shared Function Translation(ByVal x As Single, ByVal y As Single, ByVal z As Single) As Matrix
            Dim m As Matrix = Identity
            m.M41 = x : m.M42 = y : m.M43 = z
            Return m
        End Function

        Public Shared Function Scaling(ByVal x As Single, ByVal y As Single, ByVal z As Single) As Matrix
            Return FromRows(x, 0, 0, 0, 0, y, 0, 0, 0, 0, z, 0, 0, 0, 0, 1)
        End Function

        ''' <summary>Turns by angle radians about X: Y goes towards Z.</summary>
        Public Shared Function RotationX(ByVal angle As Single) As Matrix
            Dim c As Single = Math.Cos(angle), s As Single = Math.Sin(angle)
            Return FromRows(1, 0, 0, 0, 0, c, s, 0, 0, -s, c, 0, 0, 0, 0, 1)
        End Function

        ''' <summary>Turns by angle radians about Y: Z goes towards X.</summary>
        Public Shared Function RotationY(ByVal angle As Single) As Matrix
            Dim c As Single = Math.Cos(angle), s As Single = Math.Sin(angle)
            Return FromRows(c, 0, -s, 0, 0, 1, 0, 0, s, 0, c, 0, 0, 0, 0, 1)
        End Function

        ''' <summary>Turns by angle radians about Z: X goes towards Y.</summary>
        Public Shared Function RotationZ(ByVal angle As Single) As Matrix
            Dim c As Single = Math.Cos(angle), s As Single = Math.Sin(angle)
            Return FromRows(c, s, 0, 0, -s, c, 0, 0, 0, 0, 1, 0, 0, 0, 0, 1)
        End Function

        ''' <summary>Roll about Z first, then pitch about X, then yaw about Y.</summary>
        Public Shared Function RotationYawPitchRoll(ByVal yaw As Single, ByVal pitch As Single, ByVal roll As Single) As Matrix
            Return Multiply(Multiply(RotationZ(roll), RotationX(pitch)), RotationY(yaw))
        End Function

        ''' <summary>
        ''' The view from cameraPosition towards cameraTarget: the target direction becomes +Z and
        ''' cameraUpVector (made square to it) +Y.
        ''' </summary>
        Public Shared Function LookAtLH(ByVal cameraPosition As Vector3, ByVal cameraTarget As Vector3, ByVal cameraUpVector As Vector3) As Matrix
            Dim z As Vector3 = Vector3.Normalize(Vector3.Subtract(cameraTarget, cameraPosition))
            Dim x As Vector3 = Vector3.Normalize(Vector3.Cross(cameraUpVector, z))
            Dim y As Vector3 = Vector3.Cross(z, x)
            Return FromRows(x.X, y.X, z.X, 0, x.Y, y.Y, z.Y, 0, x.Z, y.Z, z.Z, 0, _
                -Vector3.Dot(x, cameraPosition), -Vector3.Dot(y, cameraPosition), -Vector3.Dot(z, cameraPosition), 1)
        End Function

        ''' <summary>
        ''' Perspective projection with vertical field of view fieldOfViewY (radians) and
        ''' width / height aspectRatio; view depth znearPlane maps to 0 and zfarPlane to 1.
        ''' </summary>
        Public Shared Function PerspectiveFovLH(ByVal fieldOfViewY As Single, ByVal aspectRatio As Single, ByVal znearPlane As Single, ByVal zfarPlane As Single) As Matrix
            Dim yScale As Single = 1 / Math.Tan(fieldOfViewY / 2)
            Dim q As Single = zfarPlane / (zfarPlane - znearPlane)
            Return FromRows(yScale / aspectRatio, 0, 0, 0, 0, yScale, 0, 0, 0, 0, q, 1, 0, 0, -znearPlane * q, 0)
        End Function
    End Structure

    Public Structure Vector3
        Public X As Single
        Public Y As Single
        Public Z As Single

        Public Sub New(ByVal valueX As Single, ByVal valueY As Single, ByVal valueZ As Single)
            X = valueX : Y = valueY : Z = valueZ
        End Sub

        Public Shared Function Subtract(ByVal left As Vector3, ByVal right As Vector3) As Vector3
            Return New Vector3(left.X - right.X, left.Y - right.Y, left.Z - right.Z)
        End Function

        Public Shared Function Dot(ByVal left As Vector3, ByVal right As Vector3) As Single
            Return left.X * right.X + left.Y * right.Y + left.Z * right.Z
        End Function

        Public Shared Function Cross(ByVal left As Vector3, ByVal right As Vector3) As Vector3
            Return New Vector3(left.Y * right.Z - left.Z * right.Y, left.Z * right.X - left.X * right.Z, left.X * right.Y - left.Y * right.X)
        End Function

        Public Shared Function Normalize(ByVal source As Vector3) As Vector3
            Dim l As Single = Math.Sqrt(Dot(source, source))
            Return New Vector3(source.X / l, source.Y / l, source.Z / l)
        End Function
    End Structure

    ''' <summary>A failed device call, with its code and the name of the error.</summary>
    Public Class DirectXException
        Inherits ApplicationException
        Public ErrorCode As Integer
        Public ErrorString As String

        Public Sub New(ByVal message As String, ByVal code As Integer, ByVal name As String)
            MyBase.New(message)
            ErrorCode = code
            ErrorString = name
        End Sub
    End Class

    ''' <summary>The buffer a mesh load hands back (adjacency, materials): a memory stream here.</summary>
    Public Class GraphicsStream
        Inherits System.IO.MemoryStream
    End Class

End Namespace
