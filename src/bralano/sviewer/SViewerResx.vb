' Looks up localized viewer strings by key from one shared resource manager, logging and
' rethrowing any lookup failure as a configuration error.
Imports org.talrora.util

Namespace bralano.sviewer
''' <summary>
''' Internationalization resources
''' </summary>
Public Class SViewerResx
    Inherits XResx

    ''' <summary>
    ''' Built once, through initMgr with the "sulviewer" base name, when the class is first used.
    ''' </summary>
    Private Shared resMgr As Resources.ResourceManager = XResx.initMgr("sulviewer")

    Public Shared Function getString(ByVal name As String) As String
        Try
            ' A missing key returns Nothing instead of reaching the Catch.
            Return resMgr.GetString(name)
        Catch e As Exception
            XSysLog.writeLn(Diagnostics.TraceLevel.Error, "Failed to retrieve resource: " & name)
            ' Wraps the original exception after logging the key.
            Throw New talrora.excep.XConfigErrorException("Failed to retrieve resource.", e)
        End Try
    End Function

End Class
End Namespace
