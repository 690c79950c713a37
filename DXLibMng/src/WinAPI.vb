''' <summary>
''' Win32 structures in their native layout.
''' </summary>
Public Class WinAPI
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Native RECT: the right and bottom edges are exclusive.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> _
    Public Structure RECT
        Public Left As Integer
        Public Top As Integer
        Public Right As Integer
        Public Bottom As Integer

        Public Sub New(ByVal Location As Point, ByVal Size As Size)
            Left = Location.X
            Top = Location.Y
            Right = Location.X + Size.Width
            Bottom = Location.Y + Size.Height
        End Sub

        Public Sub New(ByVal Rect As Rectangle)
            Me.New(Rect.Location, Rect.Size)
        End Sub

        Public Function ToRectangle() As Rectangle
            Return Rectangle.FromLTRB(Left, Top, Right, Bottom)
        End Function
    End Structure

    ''' <summary>
    ''' Native RGNDATA: the RGNDATAHEADER fields, then the first byte of the rectangle buffer.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> _
    Public Structure RGNDATA
        Public dwSize As Integer
        Public iType As Integer
        Public nCount As Integer
        Public nRgnSize As Integer
        Public rcBound As RECT
        Public Buffer As Byte
    End Structure
End Class
