Namespace DirectDraw
''' <summary>
''' One display mode: size, bits per pixel and refresh rate.
''' </summary>
Public Class DisplayMode
     ''' <summary>
     ''' Set only in the constructor, so each instance keeps the mode it was built with.
     ''' GetDisplayModes fills them from one enumerated mode's width, height, RGB bit count and
     ''' refresh rate.
     ''' </summary>
     Private ReadOnly _Width, _Height, _BPP, _RefreshRate As Integer

     ''' <summary>
     ''' Values are stored as given with no range check. SetDisplayMode passes all four straight to
     ''' the device.
     ''' </summary>
     Public Sub New(ByVal Width As Integer, ByVal Height As Integer, ByVal BPP As Integer, ByVal RefreshRate As Integer)
          _Width = Width
          _Height = Height
          _BPP = BPP
          _RefreshRate = RefreshRate
     End Sub

     Public ReadOnly Property Width() As Integer
          Get
               Return _Width
          End Get
     End Property

     Public ReadOnly Property Height() As Integer
          Get
               Return _Height
          End Get
     End Property

     Public ReadOnly Property BPP() As Integer
          Get
               Return _BPP
          End Get
     End Property

     Public ReadOnly Property RefreshRate() As Integer
          Get
               Return _RefreshRate
          End Get
     End Property
End Class
End Namespace
