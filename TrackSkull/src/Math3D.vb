''' <summary>
''' Rotates 3D points about the X, Y or Z axis by an angle in degrees and shifts them from one
''' origin to another. Each rotation builds new coordinates from the angle's cosine and sine and
''' returns a fresh Point3D, leaving its input untouched, while Translate changes the point it is
''' given. The array overloads run the single-point versions over every element and store the
''' results back into the same array, so several operations can be chained over one point list.
''' </summary>
Public Class Math3D
    ''' <summary>
    ''' Holds coordinates as Double; the Integer and Single constructors widen their arguments, and
    ''' the empty constructor leaves all three at zero.
    ''' </summary>
    Public Class Point3D
        Public X As Double
        Public Y As Double
        Public Z As Double

        Public Sub New(ByVal x As Integer, ByVal y As Integer, ByVal z As Integer)
            Me.X = x
            Me.Y = y
            Me.Z = z
        End Sub

        Public Sub New(ByVal x As Single, ByVal y As Single, ByVal z As Single)
            Me.X = x
            Me.Y = y
            Me.Z = z
        End Sub

        Public Sub New(ByVal x As Double, ByVal y As Double, ByVal z As Double)
            Me.X = x
            Me.Y = y
            Me.Z = z
        End Sub

        Public Sub New()
        End Sub

        Public Overrides Function ToString() As String
            Return "(" & X.ToString & ", " & Y.ToString & ", " & Z.ToString & ")"
        End Function
    End Class    '3D point

    Public Class Camera
        Public Position As Point3D
        Public Sub New()
            Position = New Point3D
        End Sub
    End Class

    Public Shared Function RotateX(ByVal point3D As Point3D, ByVal degrees As Double) As Point3D
        Dim radians As Double = Math.PI * degrees / 180.0 ' convert degrees to radians
        Dim CosineOfTheta As Double = Math.Cos(radians)
        Dim SineOfTheta As Double = Math.Sin(radians)
        'rotate this single point
        Dim y As Double = (point3D.Y * CosineOfTheta) + (point3D.Z * SineOfTheta)
        ' X stays fixed while Y and Z turn: at 90 degrees (0, 1, 0) gives y = 1*cos, about 0, and
        ' z = 1*-1 = -1, so about (0, 0, -1), with a tiny rounding residue instead of an exact
        ' zero.
        Dim z As Double = (point3D.Y * -SineOfTheta) + (point3D.Z * CosineOfTheta)
        Return New Point3D(point3D.X, y, z)
    End Function ' end rotate X

    Public Shared Function RotateY(ByVal point3D As Point3D, ByVal degrees As Double) As Point3D
        Dim radians As Double = Math.PI * degrees / 180.0 'convert degrees to radians
        Dim CosineOfTheta As Double = Math.Cos(radians)
        Dim SineOfTheta As Double = Math.Sin(radians)
        'rotate this single point
        Dim x As Double = (point3D.X * CosineOfTheta) + (point3D.Z * SineOfTheta)
        Dim z As Double = (point3D.X * -SineOfTheta) + (point3D.Z * CosineOfTheta)
        Return New Point3D(x, point3D.Y, z)
    End Function '' end rotate Y

    Public Shared Function RotateZ(ByVal point3D As Point3D, ByVal degrees As Double) As Point3D
        Dim radians As Double = Math.PI * degrees / 180.0 ' convert degrees to radians
        Dim CosineOfTheta As Double = Math.Cos(radians)
        Dim SineOfTheta As Double = Math.Sin(radians)
        'rotate
        Dim x As Double = (point3D.X * CosineOfTheta) + (point3D.Y * SineOfTheta)
        ' X and Y turn while Z is kept; at 90 degrees (1, 0, 0) becomes about (0, -1, 0).
        Dim y As Double = (point3D.X * -SineOfTheta) + (point3D.Y * CosineOfTheta)
        Return New Point3D(x, y, point3D.Z)
    End Function '' end rotate Z

    Public Shared Function Translate(ByVal points3D As Point3D, ByVal oldOrigin As Point3D, ByVal newOrigin As Point3D) As Point3D
        ' Only the difference between the origins matters: with old (0, 0, 0) and new (1, 2, 3),
        ' the point (5, 5, 5) becomes (6, 7, 8).
        Dim delta As Point3D = New Point3D(newOrigin.X - oldOrigin.X, newOrigin.Y - oldOrigin.Y, newOrigin.Z - oldOrigin.Z)
        ' Modifies the caller's point object itself, so every other reference to it sees the
        ' shift; the array overload relies on this.
        points3D.X += delta.X
        points3D.Y += delta.Y
        points3D.Z += delta.Z
        Return points3D
    End Function

#Region "arrayRotations"
    Public Shared Function RotateX(ByVal points3D As Point3D(), ByVal degrees As Double) As Point3D()
        Dim index As Integer
        For index = 0 To points3D.Length - 1
            ' Replaces each slot with the new point returned by the single-point overload, so the
            ' passed array is changed in place and also returned; an empty array comes back
            ' unchanged.
            points3D(index) = RotateX(points3D(index), degrees)
        Next
        Return points3D
    End Function ' end rotate X

    Public Shared Function RotateY(ByVal points3D As Point3D(), ByVal degrees As Double) As Point3D()
        Dim index As Integer
        For index = 0 To points3D.Length - 1
            points3D(index) = RotateY(points3D(index), degrees)
        Next
        Return points3D
    End Function '' end rotate Y

    Public Shared Function RotateZ(ByVal points3D As Point3D(), ByVal degrees As Double) As Point3D()
        Dim index As Integer
        For index = 0 To points3D.Length - 1
            points3D(index) = RotateZ(points3D(index), degrees)
        Next
        Return points3D
    End Function '' end rotate Z

    Public Shared Function Translate(ByVal points3D As Point3D(), ByVal oldOrigin As Point3D, ByVal newOrigin As Point3D) As Point3D()
        Dim index As Integer
        For index = 0 To points3D.Length - 1
            points3D(index) = Translate(points3D(index), oldOrigin, newOrigin)
        Next
        Return points3D
    End Function
#End Region

End Class
