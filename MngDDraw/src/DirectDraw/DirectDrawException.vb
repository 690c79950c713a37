Namespace DirectDraw
''' <summary>
''' Raised for a failing DirectDraw result; Result holds that result.
''' </summary>
Public Class DirectDrawException
     Inherits Exception

     Private ReadOnly _Result As DDResult

     Public Sub New(ByVal hr As DDResult)
          MyBase.New("DirectDraw failed: " & hr.ToString())
          _Result = hr
     End Sub

     Public ReadOnly Property Result() As DDResult
          Get
               Return _Result
          End Get
     End Property

     ''' <summary>
     ''' Every DDERR value is negative, so a negative result raises and DD_OK passes.
     ''' </summary>
     Public Shared Sub CheckDDHRESULT(ByVal hr As DDResult)
          If hr < 0 Then Throw New DirectDrawException(hr)
     End Sub
End Class
End Namespace
