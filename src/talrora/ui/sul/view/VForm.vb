Namespace talrora.ui.sul.view
    ''' <summary>
    ''' The window of a shell.
    ''' </summary>
    Public Class VForm
        Inherits Form

        Private Const WM_CLOSE As Integer = &H10

        ''' <summary>
        ''' Raised when the window is asked to close, before it closes.
        ''' </summary>
        Public Event WMClose(ByVal sender As VForm)

        Public Sub New(ByVal shell As SShell)
            Me.shell = shell
        End Sub

        Public ReadOnly Property shell As SShell

        Protected Overrides Sub WndProc(ByRef m As Message)
            If m.Msg = WM_CLOSE Then
                RaiseEvent WMClose(Me)
                ' A handler that closed the template has disposed the window already.
                If Me.IsDisposed Then
                    Return
                End If
            End If
            MyBase.WndProc(m)
        End Sub
    End Class
End Namespace
