Imports System.Resources

Namespace talrora.util
    ''' <summary>
    ''' Localized strings: each subclass reads its own resources through initMgr; this class reads
    ''' the library's own ("xresx").
    ''' </summary>
    Public Class XResx
        Private Shared resMgr As ResourceManager = initMgr("xresx")

        ''' <summary>
        ''' The manager of the resources embedded in this assembly under the base name.
        ''' </summary>
        Public Shared Function initMgr(ByVal baseName As String) As ResourceManager
            Return New ResourceManager(baseName, GetType(XResx).Assembly)
        End Function

        Public Shared Function getString(ByVal name As String) As String
            Return resMgr.GetString(name)
        End Function
    End Class
End Namespace
