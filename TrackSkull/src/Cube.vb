''' <summary>
''' A wireframe cube turned by RotateX, RotateY and RotateZ (degrees) through Math3D and drawn
''' about an origin, which is the middle of the returned bitmap.
''' </summary>
Public Class Cube
    Public RotateX As Double
    Public RotateY As Double
    Public RotateZ As Double

    Private _half As Double

    Public Sub New(ByVal width As Integer)
        _half = width / 2
    End Sub

    Public Function drawCube(ByVal origin As Point) As Bitmap
        Dim corners(7) As Math3D.Point3D
        Dim bmp As New Bitmap(origin.X * 2, origin.Y * 2)

        ' Bits 0, 1 and 2 of the index choose the corner's side on X, Y and Z.
        For i = 0 To 7
            corners(i) = New Math3D.Point3D(If(i And 1, _half, -_half), If(i And 2, _half, -_half), If(i And 4, _half, -_half))
        Next
        Math3D.RotateX(corners, RotateX)
        Math3D.RotateY(corners, RotateY)
        Math3D.RotateZ(corners, RotateZ)
        Math3D.Translate(corners, New Math3D.Point3D, New Math3D.Point3D(origin.X, origin.Y, 0))

        Using g As Graphics = Graphics.FromImage(bmp)
            g.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
            ' An edge joins two corners whose indexes differ in one bit.
            For i = 0 To 7
                For bit = 0 To 2
                    Dim j As Integer = i Or (1 << bit)
                    If j <> i Then g.DrawLine(Pens.Black, CSng(corners(i).X), CSng(corners(i).Y), CSng(corners(j).X), CSng(corners(j).Y))
                Next
            Next
        End Using
        Return bmp
    End Function
End Class
