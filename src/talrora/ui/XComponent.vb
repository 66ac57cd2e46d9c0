Imports org.talrora.ui.template

Namespace talrora.ui
    ''' <summary>
    ''' One element of a template: its children, and the view (a control, form or menu) that
    ''' initializeView makes for it.
    ''' </summary>
    Public MustInherit Class XComponent
        Public Sub New(ByVal element As XElement, ByVal template As UITemplate)
            Me.element = element
            Me.template = template
        End Sub

        Public ReadOnly Property element As XElement

        Public ReadOnly Property template As UITemplate

        Public ReadOnly Property children As New List(Of XComponent)

        Public Property view As Object = Nothing

        Public MustOverride Sub initializeView()

        ''' <summary>
        ''' Resolves what the elements name by id, such as an image's resource.
        ''' </summary>
        Public Overridable Sub processIDRefs()
            For Each child As XComponent In Me.children
                child.processIDRefs()
            Next
        End Sub

        ''' <summary>
        ''' Disposes the views of the whole tree.
        ''' </summary>
        Public Sub finalizeView()
            For Each child As XComponent In Me.children
                child.finalizeView()
            Next
            If TypeOf Me.view Is IDisposable Then
                CType(Me.view, IDisposable).Dispose()
            End If
            Me.view = Nothing
        End Sub
    End Class

    ''' <summary>
    ''' A &lt;resource id=".." localPath=".."&gt; of a template; a localPath not starting with "/"
    ''' is relative to the template's appResourceDir.
    ''' </summary>
    Public Class XResource
        Public Sub New(ByVal id As String, ByVal localPath As String)
            Me.id = id
            Me.localPath = localPath
        End Sub

        Public ReadOnly Property id As String

        Public ReadOnly Property localPath As String
    End Class
End Namespace
