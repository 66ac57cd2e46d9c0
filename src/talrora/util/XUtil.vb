Imports System.Globalization
Imports System.Threading

Namespace talrora.util
    Public Class XUtil
        ''' <summary>
        ''' Sets the UI culture of the current thread; an empty name leaves it as it is.
        ''' </summary>
        Public Shared Sub setCurrentUICulture(ByVal name As String)
            If Not nullOrEmpty(name) Then
                Thread.CurrentThread.CurrentUICulture = New CultureInfo(name)
            End If
        End Sub

        Public Shared Function nullOrEmpty(ByVal s As String) As Boolean
            Return s Is Nothing OrElse s.Length = 0
        End Function
    End Class

    ''' <summary>
    ''' Writes to the System.Diagnostics trace, with the level as the category.
    ''' </summary>
    Public Class XSysLog
        Public Shared Sub writeLn(ByVal level As TraceLevel, ByVal message As String, Optional ByVal ex As Exception = Nothing)
            If ex IsNot Nothing Then
                message = If(message Is Nothing, "", message + " ") + ex.ToString()
            End If
            Trace.WriteLine(message, level.ToString())
        End Sub
    End Class
End Namespace
