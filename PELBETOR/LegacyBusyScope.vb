''' <summary>
''' Shows the wait cursor on a control while the object is alive. Dispose restores the earlier
''' setting once, and skips it if the control has already been disposed.
''' </summary>
Friend NotInheritable Class LegacyBusyScope
    Implements IDisposable

    Private ReadOnly owner As Control, previous As Boolean
    Private disposed As Boolean

    Friend Sub New(ByVal window As Control)
        owner = window
        previous = window.UseWaitCursor
        window.UseWaitCursor = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If disposed Then Return
        disposed = True
        If Not owner.IsDisposed Then owner.UseWaitCursor = previous
    End Sub

End Class
