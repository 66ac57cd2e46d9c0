' Lets the user open several template files at once and shows each one in its own windows, with a
' submenu per file under the main window's templates menu. FormViewer keeps each open STemplate in
' templateTbl, keyed by the file name that is also the template's name and its menu item text, so
' template_Closed can find both again by that name. A template must be constructed, registered and
' given its Closed handler before show() builds its forms. close() disposes those forms and raises
' Closed, which removes the table entry and the menu item. TemplateSubmenu builds the per-file
' submenu, and SViewerResx reads this viewer's localized strings.
Imports org.talrora.ui.sul
Imports org.talrora.ui.sul.view
Imports org.talrora.ui.sul.layout
Imports org.talrora.ui.template
Imports org.talrora.util
Imports org.talrora.ui
Imports org.talrora.excep
Imports System.ComponentModel
Imports System.Configuration


Namespace talrora.sviewer
    Partial Public Class FormViewer

        Public Sub New()
            InitializeComponent()
        End Sub

        <STAThread()> _
        Public Shared Sub Main()
            ' The default form instance is the application's main window.
            Application.Run(FormViewer)
        End Sub

        Private Sub miFileExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miFileExit.Click
            Application.Exit()
        End Sub

        ''' <summary>
        ''' Both dialogs are created on first use and then reused, so settings made once, such as
        ''' Multiselect and the folder prompt text, carry over to later openings.
        ''' </summary>
        Private ofDiag As OpenFileDialog = Nothing
        Private fbDiag As FolderBrowserDialog = Nothing

        ''' <summary>
        ''' Open templates keyed by the full file name from the open dialog; the key matches
        ''' STemplate.name at construction and is what blocks opening the same file twice.
        ''' </summary>
        Private templateTbl As Hashtable = New Hashtable

        ''' <summary>
        ''' Applies the culture named by the "lang" app setting when the main window loads, before
        ''' any template submenu text is looked up.
        ''' </summary>
        Private Sub FormViewer_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
            XUtil.setCurrentUICulture(ConfigurationManager.AppSettings.Get("lang"))
        End Sub

        ''' <summary>
        ''' Handles STemplate.Closed. It removes the table entry and the first templates menu item
        ''' whose text equals the name, and returns at once, because enumeration must not go on over
        ''' a collection that was just changed.
        ''' </summary>
        Private Sub template_Closed(ByVal sender As System.Object, ByVal e As System.EventArgs)
            Dim t As STemplate = CType(sender, STemplate)

            templateTbl.Remove(t.name)

            For Each miItem As MenuItem In Me.TemplatesMenu.MenuItems
                If miItem.Text = t.name Then
                    Me.TemplatesMenu.MenuItems.Remove(miItem)
                    Return
                End If
            Next
        End Sub


#Region "template load/show/close"

        ''' <summary>
        ''' Opens every selected file as a template, one at a time, stopping at the first file that
        ''' fails to parse.
        ''' </summary>
        Private Sub miFileOpen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miFileOpen.Click
            If Me.ofDiag Is Nothing Then
                Me.ofDiag = New OpenFileDialog()
                Me.ofDiag.Multiselect = True
            End If

            Dim rst As DialogResult = Me.ofDiag.ShowDialog()
            If (rst = DialogResult.OK AndAlso Me.ofDiag.FileNames IsNot Nothing) Then
                For Each fname As String In Me.ofDiag.FileNames
                    ' A file already in the table only gets a message, and the loop goes on with
                    ' the next selected file.
                    If Not templateTbl.Contains(fname) Then
                        Dim temp As STemplate = Nothing

                        ' A parse failure ends the whole loop, so later selected files are not
                        ' opened. Nothing has been registered for this file yet, so there is
                        ' nothing to undo.
                        Try
                            ' read, parse template
                            temp = New STemplate(fname, Me)
                        Catch expt As XException
                            XSysLog.writeLn(TraceLevel.Error, Nothing, expt)
                            MessageBox.Show(SViewerResx.getString("load-failure") + fname + ControlChars.Cr + expt.Message)
                            Exit For
                        Catch expt As Exception
                            XSysLog.writeLn(TraceLevel.Error, Nothing, expt)
                            MessageBox.Show(XResx.getString("ext-error") + ControlChars.Cr + expt.Message)
                            Exit For
                        End Try

                        ' The menu item, the Closed handler and the table entry are added before
                        ' show(), so that a failure in show() can be undone by removing the item
                        ' and the entry below.
                        Me.TemplatesMenu.MenuItems.Add(temp.menuitem)
                        AddHandler temp.Closed, AddressOf Me.template_Closed
                        templateTbl(fname) = temp

                        ' load application resources at editor run-time
                        Dim resArr As XResource() = temp.uiTemplate.resources
                        ' The first resource whose localPath is non-empty and does not start with
                        ' '/' makes the user pick a directory, which is used as the template's
                        ' appResourceDir. Exit For leaves the resource loop, so the user picks at
                        ' most one directory per template. For example, with resources
                        ' "/img/a.png" and "img/b.png", the first is skipped, the second brings up
                        ' the prompt, and the loop ends.
                        If resArr IsNot Nothing Then
                            For Each res As XResource In resArr
                                If Not XUtil.nullOrEmpty(res.localPath) AndAlso res.localPath(0) <> "/"c Then
                                    If Me.fbDiag Is Nothing Then
                                        Me.fbDiag = New FolderBrowserDialog()
                                        Me.fbDiag.ShowNewFolderButton = False
                                        Me.fbDiag.Description = SViewerResx.getString("app-resource-dir-prompt")
                                    End If

                                    ' Repeats until the user confirms a non-empty folder.
                                    ' Cancelling only shows the message and asks again.
                                    Do
                                        Dim rst1 As DialogResult = Me.fbDiag.ShowDialog()
                                        If rst1 = DialogResult.OK AndAlso Not XUtil.nullOrEmpty(Me.fbDiag.SelectedPath) Then
                                            temp.uiTemplate.appResourceDir = Me.fbDiag.SelectedPath
                                            Exit For
                                        Else
                                            MessageBox.Show(SViewerResx.getString("must-select-app-resource-dir"))
                                        End If
                                    Loop
                                End If
                            Next
                        End If

                        ' A failure in show() takes the template out of the menu and the table but
                        ' does not stop the loop, so the next selected file is still opened.
                        Try
                            temp.show()
                        Catch expt As XException
                            Me.TemplatesMenu.MenuItems.Remove(temp.menuitem)
                            templateTbl.Remove(fname)
                            XSysLog.writeLn(TraceLevel.Error, Nothing, expt)
                            MessageBox.Show(SViewerResx.getString("fail-to-show") + fname + ControlChars.Cr + expt.Message)
                        Catch expt As Exception
                            Me.TemplatesMenu.MenuItems.Remove(temp.menuitem)
                            templateTbl.Remove(fname)
                            XSysLog.writeLn(TraceLevel.Error, Nothing, expt)
                            MessageBox.Show(XResx.getString("ext-error") + ControlChars.Cr + expt.Message)
                        End Try
                    Else
                        MessageBox.Show(SViewerResx.getString("template-already-open") + fname)
                    End If
                Next
            End If
        End Sub

#End Region

    End Class

    ''' <summary>
    ''' Wraps one parsed template file, its menu item and the forms built to display it.
    ''' </summary>
    Public Class STemplate
        Public Event Closed As EventHandler

        Private mUITemplate As UITemplate = Nothing
        Private filename As String = Nothing
        Private filenameMI As MenuItem = Nothing
        Private appForm As Form = Nothing
        ''' <summary>
        ''' Stays empty until show() replaces it with one slot per window it creates; close()
        ''' disposes whatever it holds.
        ''' </summary>
        Private forms As Form() = New Form() {}

        ''' <summary>
        ''' Parsing happens in the UITemplate constructor, and its exceptions reach the caller. The
        ''' submenu's click handlers are bound to this instance before the submenu items go under a
        ''' menu item titled with the file name.
        ''' </summary>
        Public Sub New(ByVal fname As String, ByVal appForm As Form)
            Me.filename = fname
            Me.appForm = appForm

            Me.mUITemplate = New UITemplate(Me.filename)

            Dim tempSub As TemplateSubmenu = New TemplateSubmenu()
            AddHandler tempSub.addSelectorMI.Click, AddressOf Me.addSelector_Click
            AddHandler tempSub.editSelectorMI.Click, AddressOf Me.editSelector_Click
            AddHandler tempSub.saveTempMI.Click, AddressOf Me.saveTemp_Click
            AddHandler tempSub.closeTempMI.Click, AddressOf Me.closeTemp_Click

            Me.filenameMI = New MenuItem(Me.filename)
            Me.filenameMI.MenuItems.AddRange(tempSub.menuItems)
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
            ' A template without a component shows nothing and leaves forms empty.
            Dim comp As SComponent = CType(Me.mUITemplate.component, SComponent)
            If comp Is Nothing Then
                Exit Sub
            End If

            comp.initializeView()
            comp.processIDRefs()

            Dim frame As SShell
            ' A SUL root is expected to hold only SShell children, each giving one form. A child
            ' of another type fails the cast and ends show() with an exception.
            If TypeOf comp Is SUL Then
                ReDim Me.forms(comp.children.Count - 1)

                For i As Integer = 0 To comp.children.Count - 1
                    frame = CType(comp.children(i), SShell)
                    Me.forms(i) = CType(frame.view, Form)

                    frame.performLayout(True)
                Next
            ElseIf TypeOf comp Is SShell Then
                ReDim Me.forms(0)

                Dim sComp As SShell = CType(comp, SShell)
                Me.forms(0) = CType(sComp.view, Form)

                sComp.setPositionCore(New SPositionAttr())
                sComp.position.initializeView(Me.forms(0))

                sComp.performLayout(True)

                AddHandler CType(sComp.view, VForm).WMClose, AddressOf Me.wForm_WMClose
            Else
                ' Any other component is hosted in a new scrolling form titled with the file name.
                ReDim Me.forms(0)

                Dim pform As Form = New Form()
                Me.forms(0) = pform

                pform.Text = Me.filename
                pform.AutoScroll = True

                ' A menu bar's form is never made an MDI child, since one made top-level again below
                ' keeps the MDI window handlers.
                If Not TypeOf comp.view Is MainMenu Then pform.MdiParent = Me.appForm
                AddHandler pform.FormClosing, AddressOf Me.parForm_Closing

                If TypeOf comp.view Is Control Then
                    comp.setPositionCore(New SPositionAttr())
                    comp.position.initializeView(CType(comp.view, Control))

                    If TypeOf comp Is SLayoutContainer Then
                        CType(comp, SLayoutContainer).performLayout(True)
                    Else
                        SLayoutMgr.computeEffectiveBounds(comp)
                    End If

                    ' The client area only grows, so that it reaches the component's right and
                    ' bottom edges. An effective X or Y of Integer.MinValue means no offset, so
                    ' only the size counts. For example, a width of 300 with X 50 and effective
                    ' width 400 becomes 450. With X unset and width 200, it stays 300.
                    Dim rightPos As Integer = pform.ClientSize.Width
                    Dim botPos As Integer = pform.ClientSize.Height

                    If comp.position.effectiveX = Integer.MinValue Then
                        If rightPos < comp.position.effectiveWidth Then
                            rightPos = comp.position.effectiveWidth
                        End If
                    ElseIf rightPos < comp.position.effectiveX + comp.position.effectiveWidth Then
                        rightPos = comp.position.effectiveX + comp.position.effectiveWidth
                    End If

                    If comp.position.effectiveY = Integer.MinValue Then
                        If botPos < comp.position.effectiveHeight Then
                            botPos = comp.position.effectiveHeight
                        End If
                    ElseIf botPos < comp.position.effectiveY + comp.position.effectiveHeight Then
                        botPos = comp.position.effectiveY + comp.position.effectiveHeight
                    End If

                    pform.ClientSize = New Size(rightPos, botPos)

                    pform.Controls.Add(CType(comp.view, Control))

                ElseIf TypeOf comp.view Is MainMenu Then
                    pform.MdiParent = Nothing
                    pform.Menu = CType(comp.view, MainMenu)
                ElseIf TypeOf comp.view Is ContextMenu Then
                    pform.ContextMenu = CType(comp.view, ContextMenu)
                End If
                pform.Show()
            End If
        End Sub

        ''' <summary>
        ''' Passing a name changes the target file for this save and for every later save.
        ''' </summary>
        Public Sub save(Optional ByVal fname As String = Nothing)
            If fname IsNot Nothing Then
                Me.filename = fname
            End If

            Me.mUITemplate.save(Me.filename, Nothing)
        End Sub

        Public Sub close()
            Dim f As Form
            ' forms is only filled by show(). If show() never ran or returned early, it is empty
            ' and nothing is disposed.
            For Each f In Me.forms
                f.Dispose()
            Next

            ' Raised only after the forms are disposed, so handlers see a template that is already
            ' torn down.
            RaiseEvent Closed(Me, EventArgs.Empty)
        End Sub

        ''' <summary>
        ''' Reacts only when the closing window's shell is the template's root component, which
        ''' happens in the single-SShell case of show().
        ''' </summary>
        Private Sub wForm_WMClose(ByVal sender As VForm)
            Dim shell As SShell = sender.shell

            If shell Is Me.mUITemplate.component Then
                Me.close()
            End If
        End Sub

        Private Sub parForm_Closing(ByVal sender As Object, ByVal e As FormClosingEventArgs)
            ' A close of this window itself is cancelled so that it goes through close(), which
            ' disposes the forms and raises Closed. It runs once the closing is over, since the
            ' window is still in use until then. When the main window closes or the application
            ' exits, this window goes with it.
            If e.CloseReason <> CloseReason.UserClosing Then
                Return
            End If
            e.Cancel = True

            Me.appForm.BeginInvoke(New MethodInvoker(AddressOf Me.close))
        End Sub

        Private Sub addSelector_Click(ByVal sender As Object, ByVal e As EventArgs)
        End Sub

        Private Sub editSelector_Click(ByVal sender As Object, ByVal e As EventArgs)

        End Sub

        ''' <summary>
        ''' Saves to the template's current file name.
        ''' </summary>
        Private Sub saveTemp_Click(ByVal sender As Object, ByVal e As EventArgs)
            Me.save()
        End Sub

        Private Sub closeTemp_Click(ByVal sender As Object, ByVal e As EventArgs)
            Me.close()
        End Sub

    End Class

    Public Class SViewerResx
        Inherits XResx

        ''' <summary>
        ''' Created once for the type from the "sulviewer" resource base name.
        ''' </summary>
        Private Shared resMgr As Resources.ResourceManager = XResx.initMgr("sulviewer")

        ''' <summary>
        ''' Shadows XResx.getString for calls made through SViewerResx. ResourceManager.GetString
        ''' returns Nothing for an unknown name rather than throwing, so only lookup errors reach
        ''' the Catch, which logs them and rethrows them wrapped in XConfigErrorException.
        ''' </summary>
        Public Shared Shadows Function getString(ByVal name As String) As String
            Try
                Return resMgr.GetString(name)
            Catch ex As Exception
                XSysLog.writeLn(TraceLevel.Error, "Failed to retrieve resource: " + name)
                Throw New XConfigErrorException("Failed to retrieve resource.", ex)
            End Try
        End Function
    End Class

    ''' <summary>
    ''' Builds the five per-template menu entries. Their text is looked up at construction, so
    ''' building this submenu can throw whatever SViewerResx.getString throws.
    ''' </summary>
    Public Class TemplateSubmenu
        Private items As MenuItem() = Nothing

        Private addSelector As MenuItem = New MenuItem()
        Private editSelector As MenuItem = New MenuItem()
        Private saveTemp As MenuItem = New MenuItem
        Private closeTemp As MenuItem = New MenuItem

        Public Sub New()
            addSelector.Index = 0
            addSelector.Text = SViewerResx.getString("template-menu-add-selector")
            editSelector.Index = 1
            editSelector.Text = SViewerResx.getString("template-menu-edit-selector")

            Dim separator As MenuItem = New MenuItem()
            ' In Windows Forms menus an item whose text is "-" is drawn as a separator line.
            separator.Index = 2
            separator.Text = "-"

            saveTemp.Index = 3
            saveTemp.Text = SViewerResx.getString("template-menu-save")
            closeTemp.Index = 4
            closeTemp.Text = SViewerResx.getString("template-menu-close")

            Me.items = New MenuItem() {addSelector, editSelector, separator, saveTemp, closeTemp}
        End Sub

        ''' <summary>
        ''' Returns the internal array itself, in the order of the Index values set in the
        ''' constructor. STemplate adds these items under the file name's menu item.
        ''' </summary>
        Public ReadOnly Property menuItems() As MenuItem()
            Get
                Return Me.items
            End Get
        End Property

        Public ReadOnly Property addSelectorMI() As MenuItem
            Get
                Return Me.addSelector
            End Get
        End Property

        Public ReadOnly Property editSelectorMI() As MenuItem
            Get
                Return Me.editSelector
            End Get
        End Property

        Public ReadOnly Property saveTempMI() As MenuItem
            Get
                Return Me.saveTemp
            End Get
        End Property

        Public ReadOnly Property closeTempMI() As MenuItem
            Get
                Return Me.closeTemp
            End Get
        End Property

    End Class

End Namespace
