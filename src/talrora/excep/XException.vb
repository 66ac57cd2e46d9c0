Namespace talrora.excep
    ''' <summary>
    ''' A failure of the library that the user is told about, such as a template that cannot be
    ''' read or shown.
    ''' </summary>
    Public Class XException
        Inherits Exception

        Public Sub New(ByVal message As String, Optional ByVal inner As Exception = Nothing)
            MyBase.New(message, inner)
        End Sub
    End Class

    ''' <summary>
    ''' A missing or broken setting or resource of the program itself.
    ''' </summary>
    Public Class XConfigErrorException
        Inherits XException

        Public Sub New(ByVal message As String, ByVal inner As Exception)
            MyBase.New(message, inner)
        End Sub
    End Class
End Namespace
