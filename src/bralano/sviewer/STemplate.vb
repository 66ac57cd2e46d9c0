' Wraps one template file loaded into a UITemplate, gives it a menu entry whose submenu can save
' or close it, and displays its root component. show() builds and lays out the views: a SUL root
' lays out each child shell, a single SShell root is laid out and its window is watched, and any
' other component is hosted in a new form made here. Every close path ends in close(), which
' finalizes the view, disposes the host form if one exists, and raises Closed. save() can rename
' the file before writing, and later saves use that name.
Imports org.talrora.ui.template
Imports org.talrora.ui.sul
Imports org.talrora.ui.sul.view
Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms

Namespace bralano.sviewer
Public Class STemplate

    ''' <summary>
    ''' Loaded from the file at construction; its component may be Nothing, in which case show()
    ''' does nothing.
    ''' </summary>
    Private mUITemplate As UITemplate = Nothing
    Private filename As String = Nothing
    ''' <summary>
    ''' Caption is set once from the constructor's file name; save(fname) changes filename but not
    ''' this text.
    ''' </summary>
    Private filenameMI As MenuItem = Nothing

    Private appForm As Form = Nothing
    ''' <summary>
    ''' Set only when the root is neither SUL nor SShell, so close() disposes a form only in that
    ''' case.
    ''' </summary>
    Private templateForm As Form = Nothing

    Public Event Closed As EventHandler

    Public Sub New(ByVal fname As String, ByVal appForm As Form)
        Me.filename = fname
        Me.appForm = appForm
        Me.mUITemplate = New UITemplate(Me.filename)

        ' Only the four actionable items are wired; the separator in the same submenu has no
        ' handler.
        Dim tmplSubmenu As New TemplateSubmenu
        AddHandler tmplSubmenu.addSelectorMI.Click, AddressOf Me.addSelector_Click
        AddHandler tmplSubmenu.editSelectorMI.Click, AddressOf Me.editSelector_Click
        AddHandler tmplSubmenu.saveTempMI.Click, AddressOf Me.saveTemp_Click
        AddHandler tmplSubmenu.closeTempMI.Click, AddressOf Me.closeTemp_Click

        Me.filenameMI = New MenuItem(Me.filename)
        Me.filenameMI.MenuItems.AddRange(tmplSubmenu.menuItems)
    End Sub

    Public ReadOnly Property uiTemplate() As UITemplate
        Get
            Return Me.mUITemplate
        End Get
    End Property

    Public ReadOnly Property name() As String
        Get
            Return Me.filename
        End Get
    End Property

    Public ReadOnly Property menuitem() As MenuItem
        Get
            Return Me.filenameMI
        End Get
    End Property

    Public Sub show()
        Dim co As SComponent
        Dim i As Integer
        Dim theShell As SShell
        Dim theForm As VForm

        co = CType(Me.mUITemplate.component, SComponent)

        If co IsNot Nothing Then
            co.initializeView()
            ' Runs after initializeView, in that order, for every kind of root.
            co.processIDRefs()

            If TypeOf co Is SUL Then
                ' Each child of a SUL root is cast to SShell, so a non-shell child raises
                ' InvalidCastException here.
                For i = 0 To co.children.Count - 1
                    theShell = CType(co.children.Item(i), SShell)
                    theShell.performLayout()
                Next i
            ElseIf TypeOf co Is SShell Then
                theShell = CType(co, SShell)
                theShell.performLayout()
                theForm = CType(theShell.view, VForm)
                ' Only a single-shell root is hooked; shells under a SUL root do not route their
                ' close to close().
                AddHandler theForm.WMClose, AddressOf Me.wForm_WMClose
            Else
                Dim c As Control
                Dim pH, pW As Integer

                Me.templateForm = New Form()
                Me.templateForm.Text = Me.filename
                Me.templateForm.AutoScroll = True
                ' A menu bar's form is never made an MDI child, since one made top-level again below
                ' keeps the MDI window handlers.
                If Not TypeOf co.view Is MainMenu Then Me.templateForm.MdiParent = Me.appForm
                AddHandler Me.templateForm.FormClosing, AddressOf Me.templateForm_Closing

                If TypeOf co.view Is Control Then
                    c = CType(co.view, Control)
                    If TypeOf co Is SLayoutContainer Then
                        CType(co, SLayoutContainer).performLayout()
                    End If

                    ' The form only grows to fit the control: a 300x200 client area with a control
                    ' at Left 10, Width 400, Top 20, Height 100 becomes 410x200.
                    pW = Me.templateForm.ClientSize.Width
                    pH = Me.templateForm.ClientSize.Height
                    'resize parent form to encompass control
                    If pW < c.Left + c.Width Then
                        pW = c.Left + c.Width
                    End If
                    If pH < c.Top + c.Height Then
                        pH = c.Top + c.Height
                    End If
                    Me.templateForm.ClientSize = New System.Drawing.Size(pW, pH)
                    Me.templateForm.Controls.Add(c)
                ElseIf TypeOf co.view Is MainMenu Then
                    Me.templateForm.MdiParent = Nothing
                    Me.templateForm.Menu = CType(co.view, MainMenu)
                ElseIf TypeOf co.view Is ContextMenu Then
                    ' A context-menu root shows an empty form that offers the menu.
                    Me.templateForm.ContextMenu = CType(co.view, ContextMenu)
                End If

                Me.templateForm.Show()
            End If
        End If
    End Sub

    ''' <summary>
    ''' A non-Nothing fname replaces the stored name, so later plain save() calls write to it too.
    ''' </summary>
    Public Sub save(Optional ByVal fname As String = Nothing)
        If fname IsNot Nothing Then
            Me.filename = fname
        End If

        Me.mUITemplate.save(Me.filename, Nothing)
    End Sub

    Public Sub close()
        ' Finalizes the root's views before the host form is disposed.
        If Me.mUITemplate.component IsNot Nothing Then Me.mUITemplate.component.finalizeView()

        If Me.templateForm IsNot Nothing Then
            Me.templateForm.Dispose()
        End If

        RaiseEvent Closed(Me, EventArgs.Empty)
    End Sub

    Private Sub wForm_WMClose(ByVal sender As VForm)
        Dim s As SShell = sender.shell

        ' Only the shell that is this template's root triggers close().
        If s Is Me.mUITemplate.component Then
            Me.close()
        End If
    End Sub

    Private Sub templateForm_Closing(ByVal sender As Object, ByVal e As FormClosingEventArgs)
        'don't actually close but instead simply fire our closing event, once the closing is over;
        'when the main window closes or the application exits, this one goes with it
        If e.CloseReason <> CloseReason.UserClosing Then
            ' Closes not made by the user, such as an application exit or the MDI parent closing,
            ' go ahead without raising Closed.
            Return
        End If
        e.Cancel = True
        ' The close is cancelled and close() is queued on the application form's thread, so
        ' Dispose runs after this FormClosing handler has returned.
        Me.appForm.BeginInvoke(New MethodInvoker(AddressOf Me.close))
    End Sub

#Region "event handlers - template menu"
    Private Sub addSelector_Click(ByVal sender As Object, ByVal e As EventArgs)

    End Sub

    Private Sub editSelector_Click(ByVal sender As Object, ByVal e As EventArgs)

    End Sub

    Private Sub saveTemp_Click(ByVal sender As Object, ByVal e As EventArgs)
        ' Writes under the current name.
        Me.save()
    End Sub

    Private Sub closeTemp_Click(ByVal sender As Object, ByVal e As EventArgs)
        Me.close()
    End Sub
#End Region

End Class
End Namespace
