''' <summary>
''' Vector3D, Quaternion and AxisAngleRotation3D hold the 3D math: vectors with cross and dot
''' products, length, angle and an affine transform, and a W-X-Y-Z quaternion built from an axis and
''' angle, from the rotation block of a 4x4 matrix, or from raw components. Quaternion and
''' AngleBetween take and give angles in degrees and convert to radians inside. The axis-angle
''' constructor normalizes the Vector3D it receives in place, so the caller's vector changes. Axis
''' returns a fresh Vector3D, and RotationMatrix returns a new 4x4 array whose upper 3x3 block comes
''' from the quaternion.
''' </summary>
Public Class Vector3D
    Dim _x As Double = 0.0
    Dim _y As Double = 0
    Dim _z As Double = 0

    ''' <summary>
    ''' Gets or Sets the X coordinate
    ''' </summary>
    Public Property X() As Double
        Get
            Return _x
        End Get
        Set(ByVal Value As Double)
            _x = Value
        End Set
    End Property

    ''' <summary>
    ''' Gets or Sets the Y coordinate
    ''' </summary>
    Public Property Y() As Double
        Get
            Return _y
        End Get
        Set(ByVal Value As Double)
            _y = Value
        End Set
    End Property


    ''' <summary>
    ''' Gets or Sets the Z coordinate
    ''' </summary>
    Public Property Z() As Double
        Get
            Return _z
        End Get
        Set(ByVal Value As Double)
            _z = Value
        End Set
    End Property

    ''' <summary>
    ''' Creates a nullvector
    ''' </summary>
    Public Sub New()
        _x = 0
        _y = 0
        _z = 0
    End Sub

    ''' <summary>
    ''' Creates a new vector
    ''' </summary>
    ''' <param name="x">X coordinate</param>
    ''' <param name="y">Y coordinate</param>
    ''' <param name="z">Z coordinate</param>
    Public Sub New(ByVal x As Double, ByVal y As Double, ByVal z As Double)
        _x = x
        _y = y
        _z = z
    End Sub

    ''' <summary>
    ''' Determines the Cross product of 2 vectors
    ''' </summary>
    ''' <param name="v1">The first vector</param>
    ''' <param name="v2">The second vector</param>
    ''' <returns>New vector</returns>
    Public Shared Function CrossProduct(ByVal v1 As Vector3D, ByVal v2 As Vector3D) As Vector3D
        ' Right-handed cross product built in a fresh vector, so neither input changes; e.g.
        ' (1,0,0) x (0,1,0) gives (0,0,1), and parallel inputs give the null vector.
        Return New Vector3D() With {
            .X = v1.Y * v2.Z - v1.Z * v2.Y,
            .Y = v1.Z * v2.X - v1.X * v2.Z,
            .Z = v1.X * v2.Y - v1.Y * v2.X
        }
    End Function

    ''' <summary>
    ''' Gets the Scalar of a Vector
    ''' </summary>
    ''' <param name="v">The vector</param>
    ''' <returns>Length of the vector</returns>
    Public Shared Function Scalar(ByVal v As Vector3D) As Double
        ' Euclidean length, despite the name; e.g. (3,4,0) gives 5. Normalize and AngleBetween
        ' divide by this value.
        Return System.Math.Sqrt(System.Math.Pow(v.X, 2) + System.Math.Pow(v.Y, 2) + System.Math.Pow(v.Z, 2))
    End Function

    ''' <summary>
    ''' Gets the Scalar Product of 2 vectors
    ''' </summary>
    ''' <param name="v1">The First Vector</param>
    ''' <param name="v2">The second Vector</param>
    Public Shared Function ScalarProduct(ByVal v1 As Vector3D, ByVal v2 As Vector3D) As Double
        ' Dot product; it is 0 for perpendicular vectors such as (1,0,0) and (0,1,0).
        Return v1.X * v2.X + v1.Y * v2.Y + v1.Z * v2.Z
    End Function

    ''' <summary>
    ''' Gets the Angle between 2 vectors
    ''' </summary>
    ''' <param name="v1">The first vector</param>
    ''' <param name="v2">The second vector</param>
    Public Shared Function AngleBetween(ByVal v1 As Vector3D, ByVal v2 As Vector3D) As Double
        ' Arccosine of the dot product over both lengths, converted to degrees; (1,0,0) and
        ' (0,1,1) give acos(0/1.414) = 90. A null vector divides by zero and gives NaN, and so
        ' does a ratio that rounding pushes just past ±1.
        Return System.Math.Acos(ScalarProduct(v1, v2) / (Scalar(v1) * Scalar(v2))) * 180 / System.Math.PI
    End Function

    ''' <summary>
    ''' Normalize this vector. The vector will be 1 unit long
    ''' </summary>
    Public Sub Normalize()
        ' Divides each component in place by the current length; e.g. (0,0,2) becomes (0,0,1). A
        ' null vector gives 0/0, so all three components become NaN.
        Dim scale As Double = Scalar(Me)
        _x /= scale
        _y /= scale
        _z /= scale
    End Sub

    ''' <summary>
    ''' Applies Transformmatrix to the vector
    ''' </summary>
    ''' <param name="matrix">4x3 Matix</param>
    Public Sub Transformation(ByVal matrix(,) As Double)
        ' Rows 0 to 2 of the matrix are applied, with column 3 added as a translation; a fourth
        ' row is never read. The new X and Y wait in temporaries because the Z line still needs
        ' the old _x and _y.
        Dim x_ As Double = matrix(0, 0) * _x + matrix(0, 1) * _y + matrix(0, 2) * _z + matrix(0, 3)
        Dim y_ As Double = matrix(1, 0) * _x + matrix(1, 1) * _y + matrix(1, 2) * _z + matrix(1, 3)
        _z = matrix(2, 0) * _x + matrix(2, 1) * _y + matrix(2, 2) * _z + matrix(2, 3)
        _x = x_
        _y = y_
    End Sub

    ''' <summary>
    ''' Retuns the vectorvalues
    ''' </summary>
    Public Overrides Function ToString() As String
        ' String.Format uses the current culture, so the decimal separator follows the system
        ' settings.
        Return String.Format("{0}, {1}, {2}", _x, _y, _z)
    End Function
End Class

''' <summary>
''' The components are stored as W, X, Y, Z at mqElement indices 0 to 3, but the four-number
''' constructor takes them in X, Y, Z, W order, and the * operator relies on that order.
''' </summary>
Public Class Quaternion
    'Constructors, Accessors, Operators, Threaded Mathematical Library
    Private mqElement(4) As Double
    ' mqElement(0,1,2,3) = (W,X,Y,Z)

    '***********************************************************************************************************************
    'Constructors, Accessors etc
    Public ReadOnly Property X() As Double
        Get
            X = mqElement(1)
        End Get
    End Property

    Public ReadOnly Property Y() As Double
        Get
            Y = mqElement(2)
        End Get
    End Property

    Public ReadOnly Property Z() As Double
        Get
            Z = mqElement(3)
        End Get
    End Property

    Public ReadOnly Property W() As Double
        Get
            W = mqElement(0)
        End Get
    End Property

    ''' <summary>
    ''' Default is W=0 and Y=1, a half turn about the Y axis, so Angle reports 180 and Axis returns
    ''' (0,1,0).
    ''' </summary>
    Public Sub New()
        mqElement(0) = 0 'W
        mqElement(1) = 0 'X
        mqElement(2) = 1 'Y
        mqElement(3) = 0 'Z
    End Sub

    Public Sub New(ByVal x As Double, ByVal y As Double, ByVal z As Double, ByVal w As Double)
        'Initialise to given quaternion
        mqElement(0) = w
        mqElement(1) = x
        mqElement(2) = y
        mqElement(3) = z
    End Sub

    ''' <summary>
    ''' The angle comes in degrees and is halved: W = cos(a/2), and X, Y, Z are the unit axis times
    ''' sin(a/2). E.g. axis (0,0,2) with 90 gives W = Z ≈ 0.7071. The passed axis object is left
    ''' normalized, and a null axis gives NaN components.
    ''' </summary>
    Public Sub New(ByVal axis As Vector3D, ByVal angle As Double)
        ' Initialize from angle-axis
        angle *= (System.Math.PI / 180)
        Dim sinTheta As Double

        sinTheta = System.Math.Sin(angle / 2.0)
        axis.Normalize()
        mqElement(0) = System.Math.Cos(angle / 2.0)
        mqElement(1) = axis.X * sinTheta
        mqElement(2) = axis.Y * sinTheta
        mqElement(3) = axis.Z * sinTheta
    End Sub

    ''' <summary>
    ''' Only the upper-left 3x3 block of m is read. With a non-negative trace, W = sqrt(trace+1)/2
    ''' and X, Y, Z are off-diagonal differences times 0.5/s; the identity gives trace 3, s = 2, W =
    ''' 1 and X = Y = Z = 0. Otherwise the largest diagonal entry gives the largest square-root
    ''' argument, and so the largest divisor. s and the trace are Single. A NaN W at the end becomes
    ''' 0, since NaN = 1 is False and CInt(False) is 0.
    ''' </summary>
    Public Sub New(ByVal m(,) As Double)
        'Initialise from given 4*4 homogeneous transformation starting at element (0,0)
        Dim s As Single
        Dim tr As Single = CSng(m(0, 0) + m(1, 1) + m(2, 2))

        If tr >= 0.0 Then
            s = CSng(System.Math.Sqrt((tr + 1)))
            mqElement(0) = 0.5F * s
            s = 0.5F / s
            mqElement(1) = (m(2, 1) - m(1, 2)) * s
            mqElement(2) = (m(0, 2) - m(2, 0)) * s
            mqElement(3) = (m(1, 0) - m(0, 1)) * s
        Else
            Dim i As Integer = 0
            If m(1, 1) > m(0, 0) Then i = 1
            If m(2, 2) > m(i, i) Then i = 2
            Select Case i
                Case 0
                    s = CSng(System.Math.Sqrt((m(0, 0) - (m(1, 1) + m(2, 2))) + 1))
                    mqElement(1) = 0.5F * s
                    s = 0.5F / s
                    mqElement(2) = (m(0, 1) + m(1, 0)) * s
                    mqElement(3) = (m(2, 0) + m(0, 2)) * s
                    mqElement(0) = (m(2, 1) - m(1, 2)) * s
                Case 1
                    s = CSng(System.Math.Sqrt((m(1, 1) - (m(2, 2) + m(0, 0))) + 1))
                    mqElement(2) = 0.5F * s
                    s = 0.5F / s
                    mqElement(3) = (m(1, 2) + m(2, 1)) * s
                    mqElement(1) = (m(0, 1) + m(1, 0)) * s
                    mqElement(0) = (m(0, 2) - m(2, 0)) * s
                Case 2
                    s = CSng(System.Math.Sqrt((m(2, 2) - (m(0, 0) + m(1, 1))) + 1))
                    mqElement(3) = 0.5F * s
                    s = 0.5F / s
                    mqElement(1) = (m(2, 0) + m(0, 2)) * s
                    mqElement(2) = (m(1, 2) + m(2, 1)) * s
                    mqElement(0) = (m(1, 0) - m(0, 1)) * s

            End Select
        End If
        'Improve possible invalid initialisation
        If Double.IsNaN(mqElement(0)) Then mqElement(0) = CInt(mqElement(0) = 1)
    End Sub

    '***********************************************************************************************************************
    ' Conjugate, length etc
    '
    Public Function GetModulusSquared() As Double
        'Returns the modulus of a quaternion
        Return System.Math.Pow(mqElement(0), 2) +
               System.Math.Pow(mqElement(1), 2) +
               System.Math.Pow(mqElement(2), 2) +
               System.Math.Pow(mqElement(3), 2)
    End Function

    ''' <summary>
    ''' The conjugate (X, Y, Z negated) is divided by GetModulusSquared, so a unit quaternion only
    ''' has its vector part negated. The divisor is computed in Single precision, and a zero
    ''' quaternion throws.
    ''' </summary>
    Public Sub Inverse()
        'Transform this to inverse quaternion if valid
        Dim fNorm As Single = CSng(GetModulusSquared)

        If fNorm > 0.0 Then
            Dim fInvNorm As Single = 1.0F / fNorm
            mqElement(0) *= fInvNorm
            mqElement(1) *= -fInvNorm
            mqElement(2) *= -fInvNorm
            mqElement(3) *= -fInvNorm
            Return
        Else
            Throw New System.Exception("Quaternion " & ToString() & " is not invertable")
        End If
    End Sub

    ''' <summary>
    ''' Divides the X, Y, Z part by its own length; fInvLength holds the length, not its inverse. A
    ''' zero vector part, as in the identity, returns (1,0,0) instead of dividing by zero.
    ''' </summary>
    Public Function Axis() As Vector3D
        Dim fSqLength As Double = mqElement(1) * mqElement(1) + mqElement(2) * mqElement(2) + mqElement(3) * _
                                mqElement(3)
        Dim v3dAxis As New Vector3D
        Dim fInvLength As Double = 0

        If fSqLength = 0 Then
            v3dAxis.X = 1
            v3dAxis.Y = 0
            v3dAxis.Z = 0
        Else
            fInvLength = System.Math.Sqrt(fSqLength)
            v3dAxis.X = mqElement(1) / fInvLength
            v3dAxis.Y = mqElement(2) / fInvLength
            v3dAxis.Z = mqElement(3) / fInvLength
        End If
        Return v3dAxis
    End Function

    ''' <summary>
    ''' Returns 2·acos(W) in degrees; W = 0.7071 gives 90. A zero vector part gives 0, and so does a
    ''' W outside [-1, 1], for which Acos returns NaN.
    ''' </summary>
    Public Function Angle() As Double
        Dim fSqLength As Double = mqElement(1) * mqElement(1) + mqElement(2) * mqElement(2) + mqElement(3) * _
                                mqElement(3)
        Dim rfAngle As Double = 0
        If fSqLength = 0 Then
            rfAngle = 0
        Else
            rfAngle = 2 * System.Math.Acos(mqElement(0))
        End If

        If Double.IsNaN(rfAngle) Then rfAngle = 0
        ' Returneen Grad
        Return rfAngle * 180.0 / System.Math.PI
    End Function

    ''' <summary>
    ''' Hamilton product, which does not commute: i·j computes X=0, Y=0, Z=1, W=0 (k), while j·i
    ''' gives -k.
    ''' </summary>
    Public Shared Operator *(ByVal lhs As Quaternion, ByVal rhs As Quaternion) As Quaternion
        Return New Quaternion(
                    lhs.X * rhs.W + lhs.W * rhs.X + lhs.Y * rhs.Z - lhs.Z * rhs.Y,
                  lhs.Y * rhs.W + lhs.W * rhs.Y + lhs.Z * rhs.X - lhs.X * rhs.Z,
                  lhs.Z * rhs.W + lhs.W * rhs.Z + lhs.X * rhs.Y - lhs.Y * rhs.X,
                  lhs.W * rhs.W - lhs.X * rhs.X - lhs.Y * rhs.Y - lhs.Z * rhs.Z)
    End Operator

    ''' <summary>
    ''' Starting from a 4x4 identity keeps the fourth row and column at 0,0,0,1. getRotationMatrix
    ''' then overwrites only the upper 3x3 block.
    ''' </summary>
    Public Function RotationMatrix() As Double(,)
        Dim matrix(3, 3) As Double

        matrix(0, 0) = 1.0
        matrix(1, 1) = 1.0
        matrix(2, 2) = 1.0
        matrix(3, 3) = 1.0
        getRotationMatrix(matrix)
        Return matrix
    End Function

    ''' <summary>
    ''' Uses the unit-quaternion formula, so the quaternion is assumed to have length 1. Each
    ''' off-diagonal pair shares its product term and differs in the sign of the W term; e.g. W = Z
    ''' = 0.7071 gives (0,0)=0, (0,1)=1, (1,0)=-1, (1,1)=0.
    ''' </summary>
    Private Sub getRotationMatrix(ByRef matrix(,) As Double)
        matrix(0, 0) = 1 - 2 * (mqElement(2) * mqElement(2) + mqElement(3) * mqElement(3))
        matrix(0, 1) = 2 * (mqElement(1) * mqElement(2) + mqElement(3) * mqElement(0))
        matrix(0, 2) = 2 * (mqElement(3) * mqElement(1) - mqElement(2) * mqElement(0))

        matrix(1, 0) = 2 * (mqElement(1) * mqElement(2) - mqElement(3) * mqElement(0))
        matrix(1, 1) = 1 - 2 * (mqElement(3) * mqElement(3) + mqElement(1) * mqElement(1))
        matrix(1, 2) = 2 * (mqElement(2) * mqElement(3) + mqElement(1) * mqElement(0))

        matrix(2, 0) = 2 * (mqElement(3) * mqElement(1) + mqElement(2) * mqElement(0))
        matrix(2, 1) = 2 * (mqElement(2) * mqElement(3) - mqElement(1) * mqElement(0))
        matrix(2, 2) = 1 - 2 * (mqElement(2) * mqElement(2) + mqElement(1) * mqElement(1))
    End Sub
End Class

''' <summary>
''' Holds an axis and an angle; the default axis is (0,1,0) with angle 0. The constructor and the
''' setter keep the given Vector3D reference, so later changes to that vector show through Axis.
''' </summary>
Public Class AxisAngleRotation3D
    Private _Angle As Double
    Private _Axis As New Vector3D(0, 1, 0)


    Public Property Angle() As Double
        Get
            Return _Angle
        End Get
        Set(ByVal Value As Double)
            _Angle = Value
        End Set
    End Property

    Public Property Axis() As Vector3D
        Get
            Return _Axis
        End Get
        Set(ByVal Value As Vector3D)
            _Axis = Value
        End Set
    End Property

    Public Sub New()
    End Sub
    Public Sub New(ByVal axis As Vector3D, ByVal angle As Double)
        _Axis = axis
        _Angle = angle
    End Sub
End Class
