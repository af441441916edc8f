Partial Class mFrmLD0904
    ''' <summary>Mono raises Shown even for a form that Load closed (definition file error); .NET does not.</summary>
    Protected Overrides Sub OnShown(ByVal e As EventArgs)
        If Not IsDisposed Then MyBase.OnShown(e)
    End Sub
End Class
