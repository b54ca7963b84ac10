''' <summary>
''' Keeps a tool window with the window of its host.
''' </summary>
Public Class FormHelper

    ''' <summary>
    ''' The form whose window has the given handle becomes the owner of frm, so frm stays above it,
    ''' and minimizes and closes with it. A handle of no form leaves frm without an owner.
    ''' </summary>
    Public Shared Sub MakeTopOnOwner(ByVal frm As Form, ByVal hWndOwner As Integer)
        frm.Owner = TryCast(Control.FromHandle(New IntPtr(hWndOwner)), Form)
    End Sub

End Class
