''' <summary>
''' Keeps a 4×4 affine transform that rotates 3D points about a movable Center, together with an
''' axis-angle copy of its rotation in _rotation. RotX, RotY and RotZ post-multiply
''' T(center)·R·T(−center) onto the current matrix and then refresh _rotation from it. Track
''' composes a trackball step from two mouse positions into _rotation and rebuilds the matrix from
''' that rotation alone. Rot3D applies the matrix to a point in place. Setting Center or calling
''' Track rebuilds the matrix, which discards any translation added by Move.
''' </summary>
Public Class Rotation3D
    Private _Center As vp_Point
    ''' <summary>
    ''' Row-major and applied to column vectors: the translation sits in column 3, and Rot3D never
    ''' reads row 3.
    ''' </summary>
    Private _TransformationMatrix(3, 3) As Double
    Private _rotation As AxisAngleRotation3D = New AxisAngleRotation3D
    Public Property Center As vp_Point
        Get
            Return _Center
        End Get
        Set(ByVal value As vp_Point)
            _Center = value
            Dim q As SellaVia.ViewGraphic.Quaternion = New SellaVia.ViewGraphic.Quaternion(_rotation.Axis, _rotation.Angle)
            ' The matrix restarts from identity with only the stored rotation, so the new centre
            ' applies to the whole accumulated rotation.
            ClearMatrix(_TransformationMatrix)
            Multiply(GetTranslationMatrix(_Center.X, _Center.Y, _Center.Z))
            Multiply(q.RotationMatrix())
            Multiply(GetTranslationMatrix(-_Center.X, -_Center.Y, -_Center.Z))
        End Set
    End Property
    Public Sub New()
        _Center = New vp_Point
        Init()
    End Sub
    ''' <summary>
    ''' Sets the matrix to identity and derives _rotation from it through the Quaternion type.
    ''' </summary>
    Sub Init()
        ClearMatrix(_TransformationMatrix)
        Dim quat As SellaVia.ViewGraphic.Quaternion = New SellaVia.ViewGraphic.Quaternion(_TransformationMatrix)
        _rotation.Axis = quat.Axis()
        _rotation.Angle = quat.Angle()
    End Sub
    Private Sub ClearMatrix(ByRef A(,) As Double)
        For i As Integer = 0 To 3
            For j As Integer = 0 To 3
                If (i = j) Then
                    A(i, j) = 1
                Else
                    A(i, j) = 0
                End If
            Next
        Next

    End Sub
    ''' <summary>
    ''' fNewX and fNewY hold the new values because x and y are still needed by the later rows. Z is
    ''' written before x and y change, so all three rows use the old values. For example, with
    ''' Center (1, 0, 0), RotZ(90) applied from identity maps (2, 0, 0) to (1, 1, 0).
    ''' </summary>
    Public Sub Rot3D(ByRef x As Double, ByRef y As Double, ByRef Z As Double)
        Dim fNewX As Double
        Dim fNewY As Double

        fNewX = _TransformationMatrix(0, 0) * x + _TransformationMatrix(0, 1) * y + _TransformationMatrix(0, 2) * Z + _TransformationMatrix(0, 3)
        fNewY = _TransformationMatrix(1, 0) * x + _TransformationMatrix(1, 1) * y + _TransformationMatrix(1, 2) * Z + _TransformationMatrix(1, 3)

        Z = _TransformationMatrix(2, 0) * x + _TransformationMatrix(2, 1) * y + _TransformationMatrix(2, 2) * Z + _TransformationMatrix(2, 3)

        x = fNewX
        y = fNewY
    End Sub
    Public Sub RotX(ByVal Degrees As Double)
        Dim RotXMatrix(3, 3) As Double

        ClearMatrix(RotXMatrix)
        Degrees = Degrees * (System.Math.PI / 180.0)
        RotXMatrix(0, 0) = 1
        RotXMatrix(1, 1) = System.Math.Cos(Degrees)
        RotXMatrix(1, 2) = -System.Math.Sin(Degrees)
        RotXMatrix(2, 1) = System.Math.Sin(Degrees)
        RotXMatrix(2, 2) = System.Math.Cos(Degrees)

        ' Because Multiply post-multiplies, a point is first shifted by −Center, then rotated,
        ' then shifted back, so the rotation turns about Center.
        Multiply(GetTranslationMatrix(_Center.X, _Center.Y, _Center.Z))
        Multiply(RotXMatrix)
        Multiply(GetTranslationMatrix(-_Center.X, -_Center.Y, -_Center.Z))

        ' _rotation is refreshed from the accumulated matrix through the Quaternion type,
        ' inverted, so that later calls to Track or the Center setter continue from this
        ' orientation.
        Dim quat As SellaVia.ViewGraphic.Quaternion = New SellaVia.ViewGraphic.Quaternion(_TransformationMatrix)
        quat.Inverse()
        _rotation.Axis = quat.Axis()
        _rotation.Angle = quat.Angle()

    End Sub
    Public Sub RotY(ByVal Degrees As Double)
        Dim RotYMatrix(3, 3) As Double

        ClearMatrix(RotYMatrix)
        Degrees = Degrees * (System.Math.PI / 180.0)
        RotYMatrix(0, 0) = System.Math.Cos(Degrees)
        RotYMatrix(0, 2) = -System.Math.Sin(Degrees)
        RotYMatrix(1, 1) = 1
        RotYMatrix(2, 0) = System.Math.Sin(Degrees)
        RotYMatrix(2, 2) = System.Math.Cos(Degrees)

        Multiply(GetTranslationMatrix(_Center.X, _Center.Y, _Center.Z))
        Multiply(RotYMatrix)
        Multiply(GetTranslationMatrix(-_Center.X, -_Center.Y, -_Center.Z))

        Dim quat As SellaVia.ViewGraphic.Quaternion = New SellaVia.ViewGraphic.Quaternion(_TransformationMatrix)
        quat.Inverse()
        _rotation.Axis = quat.Axis()
        _rotation.Angle = quat.Angle()

    End Sub
    Public Sub RotZ(ByVal Degrees As Double)
        Dim RotZMatrix(3, 3) As Double
        ClearMatrix(RotZMatrix)
        Degrees = Degrees * (System.Math.PI / 180.0)
        RotZMatrix(0, 0) = System.Math.Cos(Degrees)
        RotZMatrix(0, 1) = -System.Math.Sin(Degrees)
        RotZMatrix(1, 0) = System.Math.Sin(Degrees)
        RotZMatrix(1, 1) = System.Math.Cos(Degrees)

        Multiply(GetTranslationMatrix(_Center.X, _Center.Y, _Center.Z))
        Multiply(RotZMatrix)
        Multiply(GetTranslationMatrix(-_Center.X, -_Center.Y, -_Center.Z))

        Dim quat As SellaVia.ViewGraphic.Quaternion = New SellaVia.ViewGraphic.Quaternion(_TransformationMatrix)
        quat.Inverse()
        _rotation.Axis = quat.Axis()
        _rotation.Angle = quat.Angle()
    End Sub

    ''' <summary>
    ''' Post-multiplies a translation, so it acts on a point before any transform already stored.
    ''' The next Center assignment or successful Track drops it.
    ''' </summary>
    Public Sub Move(ByVal x As Double, ByVal y As Double, ByVal z As Double)
        Multiply(GetTranslationMatrix(x, y, z))
    End Sub
    Private Function GetTranslationMatrix(ByVal X As Double, ByVal Y As Double, ByVal Z As Double) As Double(,)
        Dim TranslationMatrix(3, 3) As Double
        ClearMatrix(TranslationMatrix)
        TranslationMatrix(0, 3) = X
        TranslationMatrix(1, 3) = Y
        TranslationMatrix(2, 3) = Z

        Return TranslationMatrix
    End Function
    ''' <summary>
    ''' The current matrix is copied first because the product is written back into
    ''' _TransformationMatrix while its old entries are still being read.
    ''' </summary>
    Private Sub Multiply(ByVal B(,) As Double)
        Dim sum As Double
        Dim m_tmpMatrix As Double(,) = DirectCast(_TransformationMatrix.Clone(), Double(,))
        For i As Integer = 0 To 3
            For j As Integer = 0 To 3
                sum = 0.0
                For k As Integer = 0 To 3
                    sum += m_tmpMatrix(i, k) * B(k, j)
                Next
                _TransformationMatrix(i, j) = sum
            Next
        Next
    End Sub

    ''' <summary>
    ''' Pixel coordinates are scaled to −1..1 with y pointing up, then lifted onto a unit sphere;
    ''' points outside the sphere get z = 0. For example, width 200, height 100 and point (150, 25)
    ''' give x = 0.5, y = 0.5 and z = √0.5 ≈ 0.707.
    ''' </summary>
    Public Overloads Function ProjectToTrackball(ByVal width As Double, ByVal height As Double, ByVal point As PointF) As Vector3D
        Dim x As Double = point.X / (width / 2)
        Dim y As Double = point.Y / (height / 2)
        x -= 1
        y = 1 - y
        Dim z As Double = 1 - x * x - y * y

        Dim z2 As Double = 0
        If z > 0 Then
            z2 = System.Math.Sqrt(z)
        End If

        Return New Vector3D(x, y, z2)
    End Function
    ''' <summary>
    ''' previousPosition3D must hold the projection of the last mouse position, and it advances only
    ''' when the rotation is applied.
    ''' </summary>
    Sub Track(ByVal currentPosition As PointF, ByRef previousPosition3D As Vector3D, ByVal ActualWidth As Double, ByVal ActualHeight As Double)
        Dim currentPosition3D As Vector3D = ProjectToTrackball(ActualWidth, ActualHeight, currentPosition)
        Dim axis As Vector3D
        axis = Vector3D.CrossProduct(previousPosition3D, currentPosition3D)
        Dim angleDegree As Double = Vector3D.AngleBetween(previousPosition3D, currentPosition3D)
        ' The step turns about the cross product of the two sphere points by their angle, negated,
        ' and is composed onto the stored rotation.
        Dim delta As SellaVia.ViewGraphic.Quaternion = New SellaVia.ViewGraphic.Quaternion(axis, -angleDegree)
        Dim q As SellaVia.ViewGraphic.Quaternion
        q = New SellaVia.ViewGraphic.Quaternion(_rotation.Axis, _rotation.Angle)
        q *= delta
        axis = q.Axis()
        angleDegree = q.Angle()

        ' If the composed axis or angle is infinite or NaN, the call returns with the matrix,
        ' _rotation and previousPosition3D all unchanged.
        If Double.IsInfinity(axis.X) Or Double.IsInfinity(axis.Y) Or Double.IsInfinity(axis.Z) Or Double.IsInfinity(angleDegree) Then
            Return
        End If

        If Double.IsNaN(axis.X) Or Double.IsNaN(axis.Y) Or Double.IsNaN(axis.Z) Or Double.IsNaN(angleDegree) Then
            Return
        End If

        _rotation.Axis = axis
        _rotation.Angle = angleDegree

        ClearMatrix(_TransformationMatrix)
        Multiply(GetTranslationMatrix(_Center.X, _Center.Y, _Center.Z))
        Multiply(q.RotationMatrix())
        Multiply(GetTranslationMatrix(-_Center.X, -_Center.Y, -_Center.Z))

        previousPosition3D = currentPosition3D
    End Sub
End Class
