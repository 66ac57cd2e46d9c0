Imports System.IO
Imports org.talrora.ui.sul.layout
Imports org.talrora.ui.sul.view
Imports org.talrora.ui.template

Namespace talrora.ui.sul
    ''' <summary>
    ''' A SUL element. Its view is made from the element's name: panel, label, button, textbox,
    ''' image, menubar, contextmenu or menuitem.
    ''' </summary>
    Public Class SComponent
        Inherits XComponent

        Private mPosition As SPositionAttr = Nothing

        Public Sub New(ByVal element As XElement, ByVal template As UITemplate)
            MyBase.New(element, template)
            Me.setPositionCore(New SPositionAttr())
        End Sub

        Public ReadOnly Property position As SPositionAttr
            Get
                Return Me.mPosition
            End Get
        End Property

        ''' <summary>
        ''' Takes pos as the position, filled with the element's x, y, width and height.
        ''' </summary>
        Public Sub setPositionCore(ByVal pos As SPositionAttr)
            pos.x = Me.intAttr("x")
            pos.y = Me.intAttr("y")
            pos.width = Me.intAttr("width")
            pos.height = Me.intAttr("height")
            Me.mPosition = pos
        End Sub

        Private Function intAttr(ByVal name As String) As Integer
            Dim value As String = CStr(Me.element.Attribute(name))
            Dim n As Integer = Integer.MinValue
            If value IsNot Nothing AndAlso Not Integer.TryParse(value, n) Then
                Throw UITemplate.fail(Me.element, "Bad number """ + value + """ for " + name)
            End If
            Return n
        End Function

        ''' <summary>
        ''' Makes the view and its children's views, and puts each child's view into this one.
        ''' </summary>
        Public Overrides Sub initializeView()
            Me.view = Me.createView()
            Dim text As String = Me.element.@text
            If text IsNot Nothing AndAlso (TypeOf Me.view Is Control OrElse TypeOf Me.view Is MenuItem) Then
                Me.view.Text = text
            End If
            If TypeOf Me.view Is Control Then
                Me.position.initializeView(CType(Me.view, Control))
            End If

            For Each child As SComponent In Me.children
                child.initializeView()
                If TypeOf child.view Is Control Then
                    CType(Me.view, Control).Controls.Add(CType(child.view, Control))
                ElseIf TypeOf child.view Is MainMenu Then
                    CType(Me.view, Form).Menu = CType(child.view, MainMenu)
                ElseIf TypeOf child.view Is ContextMenu Then
                    CType(Me.view, Control).ContextMenu = CType(child.view, ContextMenu)
                ElseIf TypeOf child.view Is MenuItem Then
                    CType(Me.view, Menu).MenuItems.Add(CType(child.view, MenuItem))
                End If
            Next
        End Sub

        Protected Overridable Function createView() As Object
            Select Case Me.element.Name.LocalName
                Case "panel"
                    Return New Panel()
                Case "label"
                    Return New Label()
                Case "button"
                    Return New Button()
                Case "textbox"
                    Return New TextBox()
                Case "image"
                    Dim pic As New PictureBox()
                    pic.SizeMode = PictureBoxSizeMode.AutoSize
                    Return pic
                Case "menubar"
                    Return New MainMenu()
                Case "contextmenu"
                    Return New ContextMenu()
                Case Else
                    Return New MenuItem()
            End Select
        End Function

        ''' <summary>
        ''' An image loads the file of the resource that its src names.
        ''' </summary>
        Public Overrides Sub processIDRefs()
            If TypeOf Me.view Is PictureBox Then
                Dim src As String = Me.element.@src
                Dim res As XResource = Array.Find(Me.template.resources, Function(r) r.id = src)
                If res Is Nothing Then
                    Throw UITemplate.fail(Me.element, "Unknown resource """ + src + """")
                End If
                Dim file As String = res.localPath
                If Not file.StartsWith("/") Then
                    file = Path.Combine(Me.template.appResourceDir, file)
                End If
                CType(Me.view, PictureBox).Image = Image.FromFile(file)
            End If
            MyBase.processIDRefs()
        End Sub
    End Class

    ''' <summary>
    ''' The root of a template of several windows: each child is a shell. It has no view.
    ''' </summary>
    Public Class SUL
        Inherits SComponent

        Public Sub New(ByVal element As XElement, ByVal template As UITemplate)
            MyBase.New(element, template)
        End Sub

        Public Overrides Sub initializeView()
            For Each child As SComponent In Me.children
                child.initializeView()
            Next
        End Sub
    End Class

    ''' <summary>
    ''' A component that holds others and is sized to them.
    ''' </summary>
    Public Class SLayoutContainer
        Inherits SComponent

        Public Sub New(ByVal element As XElement, ByVal template As UITemplate)
            MyBase.New(element, template)
        End Sub

        ''' <summary>
        ''' Gives each child control its effective bounds, laying out child containers first where
        ''' recurse is set, then sizes this container to hold them.
        ''' </summary>
        Public Overridable Sub performLayout(Optional ByVal recurse As Boolean = True)
            For Each child As SComponent In Me.children
                If recurse AndAlso TypeOf child Is SLayoutContainer Then
                    CType(child, SLayoutContainer).performLayout(True)
                ElseIf TypeOf child.view Is Control Then
                    SLayoutMgr.computeEffectiveBounds(child)
                End If
            Next
            SLayoutMgr.computeEffectiveBounds(Me)
        End Sub
    End Class

    ''' <summary>
    ''' A top-level window; its view is a VForm.
    ''' </summary>
    Public Class SShell
        Inherits SLayoutContainer

        Public Sub New(ByVal element As XElement, ByVal template As UITemplate)
            MyBase.New(element, template)
        End Sub

        Protected Overrides Function createView() As Object
            Return New VForm(Me)
        End Function

        ''' <summary>
        ''' Lays out the window's content, sizes the window to it and shows it.
        ''' </summary>
        Public Overrides Sub performLayout(Optional ByVal recurse As Boolean = True)
            MyBase.performLayout(recurse)
            CType(Me.view, Form).Show()
        End Sub
    End Class
End Namespace
