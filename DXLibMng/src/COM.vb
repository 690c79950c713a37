''' <summary>
''' Helpers for the COM objects that the DirectX wrappers hold.
''' </summary>
Public Class COM
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Releases the reference that the runtime wrapper holds on a COM object. Nothing, or an
    ''' object that is not a COM object, is left alone.
    ''' </summary>
    Public Shared Sub ReleaseInstance(ByVal obj As Object)
        If obj IsNot Nothing AndAlso Marshal.IsComObject(obj) Then Marshal.ReleaseComObject(obj)
    End Sub
End Class
