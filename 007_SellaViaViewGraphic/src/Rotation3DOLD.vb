''' <summary>
''' Builds a 3x3 rotation matrix by multiplying in single-axis rotations given in degrees (RotXY,
''' RotXZ, RotYZ) and applies it to points with Rot3D, measured from the center set by Center. Init
''' resets the matrix to identity, and Save and Restore copy it to and from a snapshot. Each new
''' rotation is multiplied on the right, so in Rot3D it acts on the point before the rotations
''' already stored.
''' </summary>
Public Class Rotation3DOLD
    Public Xc As Double
    Public Yc As Double
    Public Zc As Double
    Public Rotation As Boolean
    Private Matrix(2, 2) As Double
    Private M(2, 2) As Double
    Private Save_Matrix(2, 2) As Double
    Private Pi4 As Double

    Property Value() As Double(,)
        Get
            ' The getter returns, and the setter stores, the array reference itself, not a copy.
            Value = Matrix
        End Get
        Set(ByVal Value As Double(,))
            Matrix = Value
        End Set
    End Property

    Public Sub Rot3D(ByRef x As Double, ByRef y As Double, ByRef Z As Double)
        Dim X1 As Double
        Dim Y1 As Double
        ' The result is the rotated offset from the center; the center is not added back. X and Y
        ' go to temporaries because the Z line still needs the original x and y.
        X1 = Matrix(0, 0) * (x - Xc) + Matrix(0, 1) * (y - Yc) + Matrix(0, 2) * (Z - Zc)
        Y1 = Matrix(1, 0) * (x - Xc) + Matrix(1, 1) * (y - Yc) + Matrix(1, 2) * (Z - Zc)
        Z = Matrix(2, 0) * (x - Xc) + Matrix(2, 1) * (y - Yc) + Matrix(2, 2) * (Z - Zc)
        x = X1
        y = Y1
    End Sub

    Private Sub ClearMatrix(ByRef M(,) As Double)
        Dim X As Integer, Y As Integer
        For X = 0 To M.GetUpperBound(0)
            For Y = 0 To M.GetUpperBound(1)
                M(X, Y) = 0
            Next Y
        Next X
    End Sub
    ''' <summary>
    ''' M is a shared scratch matrix, cleared first. E.g. RotXY(90) from identity sends (1,0,0) to
    ''' (0,1,0).
    ''' </summary>
    Public Sub RotXY(ByVal Degrees As Double)
        Call ClearMatrix(M)
        Call DegToRad(Degrees)
        M(0, 0) = System.Math.Cos(Degrees)
        M(0, 1) = -System.Math.Sin(Degrees)
        M(1, 0) = System.Math.Sin(Degrees)
        M(1, 1) = System.Math.Cos(Degrees)
        M(2, 2) = 1
        Call RotXYZ(M)
    End Sub

    Public Sub RotXZ(ByVal Degrees As Double)
        Call ClearMatrix(M)
        Call DegToRad(Degrees)
        M(0, 0) = System.Math.Cos(Degrees)
        M(0, 2) = -System.Math.Sin(Degrees)
        M(1, 1) = 1
        M(2, 0) = System.Math.Sin(Degrees)
        M(2, 2) = System.Math.Cos(Degrees)
        Call RotXYZ(M)
    End Sub
    Public Sub RotYZ(ByVal Degrees As Double)
        Call ClearMatrix(M)
        Call DegToRad(Degrees)
        M(0, 0) = 1
        M(1, 1) = System.Math.Cos(Degrees)
        M(1, 2) = -System.Math.Sin(Degrees)
        M(2, 1) = System.Math.Sin(Degrees)
        M(2, 2) = System.Math.Cos(Degrees)
        Call RotXYZ(M)
    End Sub

    Private Sub DegToRad(ByRef Degrees As Double)
        ' Pi4 is atan(1) = π/4, so degrees·Pi4/45 = degrees·π/180; 90 becomes π/2.
        Degrees = Degrees * Pi4 / 45
    End Sub

    Public Sub New()
        Pi4 = System.Math.Atan(1)
        Rotation = True
        Dim X As Double = 0
        Dim Y As Double = 0
        Dim Z As Double = 0
        Call Center(X, Y, Z)
        Call Init()
    End Sub

    Public Sub Init()
        ClearMatrix(Matrix)
        Matrix(0, 0) = 1
        Matrix(1, 1) = 1
        Matrix(2, 2) = 1
    End Sub
    Public Sub RotXYZ(ByRef Matrix1(,) As Double)
        'Multiplication of two matrices
        Dim N(2, 2) As Double
        Dim X As Integer
        Dim Y As Integer
        Dim Z As Integer
        For X = 0 To 2
            For Y = 0 To 2
                For Z = 0 To 2
                    ' Matrix = Matrix × Matrix1. N starts at zeros, so each cell sums exactly
                    ' three products.
                    N(X, Y) = N(X, Y) + Matrix(X, Z) * Matrix1(Z, Y)
                Next Z
            Next Y
        Next X
        Matrix = N
    End Sub

    Public Sub Center(ByRef Cx As Double, ByRef Cy As Double, ByRef CZ As Double)
        'Rotation-Center
        Xc = Cx
        Yc = Cy
        Zc = CZ
    End Sub

    Public Sub Save()
        ClearMatrix(Save_Matrix)
        ' Clone copies the array, so later rotations leave the snapshot unchanged; Restore clones
        ' back for the same reason.
        Save_Matrix = CType(Matrix.Clone(), Double(,))
    End Sub
    Public Sub Restore()
        Matrix = CType(Save_Matrix.Clone(), Double(,))
    End Sub
End Class
