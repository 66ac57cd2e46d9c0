Imports org.talrora.excep
Imports org.talrora.sviewer
Imports org.talrora.ui.sul
Imports org.talrora.ui.sul.view
Imports org.talrora.ui.template
Imports org.talrora.util

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Module Given
    ''' <summary>
    ''' Writes the template to a new temporary file and returns the file's name.
    ''' </summary>
    Public Function template(ByVal xml As String) As String
        Dim name As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") + ".xml")
        File.WriteAllText(name, xml)
        Return name
    End Function

    ''' <summary>
    ''' The program's main window, shown.
    ''' </summary>
    Public Function viewer() As FormViewer
        Dim v As New FormViewer()
        v.Show()
        Return v
    End Function
End Module

Public Class ViewerTests
    <Fact>
    Public Sub startSetsCultureFromConfigAndShowsMenus()
        Threading.Thread.CurrentThread.CurrentUICulture = New Globalization.CultureInfo("fr-FR")
        Dim v As FormViewer = viewer()
        Assert.Equal("en", Threading.Thread.CurrentThread.CurrentUICulture.Name)
        ' The culture is first set to fr-FR, so reading "en" after the viewer starts shows the
        ' viewer set it rather than inheriting it.
        Assert.Equal({"&File", "&Templates"}, v.Menu.MenuItems.Cast(Of MenuItem)().Select(Function(m) m.Text))
        Assert.Equal("&Save", SViewerResx.getString("template-menu-save"))
        Assert.NotEmpty(XResx.getString("ext-error"))
    End Sub

    <Fact>
    Public Sub sulShowsEachShellWhereTheTemplatePutsIt()
        ' Shell A's textbox starts at x 80 and is 160 wide, so its Right is 240. The shell's
        ' client width is the largest child Right, so it is 240 unless the label, at 8 plus its
        ' preferred width, reaches further.
        Dim t As New STemplate(template("<sul><shell text=""A"" x=""40"" y=""30""><label text=""Name"" x=""8"" y=""8"" /><textbox x=""80"" y=""8"" width=""160"" /></shell>" +
                                        "<shell text=""B""><button text=""OK"" width=""150"" height=""25"" /></shell></sul>"), viewer())
        t.show()
        Dim a As Form = t.uiTemplate.component.children(0).view
        Dim b As Form = t.uiTemplate.component.children(1).view
        Assert.True(a.Visible AndAlso b.Visible)
        Assert.Equal("A", a.Text)
        ' Because x and y are set, setEffectiveBounds switches the form to
        ' FormStartPosition.Manual, so (40, 30) survives Show.
        Assert.Equal(New Point(40, 30), a.Location)
        Assert.Equal(240, a.ClientSize.Width)
        ' Shell B sets no size of its own. Its button has no x or y and keeps Left and Top at 0,
        ' so the button's 150 by 25 becomes the client size.
        Assert.Equal(New Size(150, 25), b.ClientSize)
    End Sub

    <Fact>
    Public Sub closingAShellClosesItsTemplate()
        Dim t As New STemplate(template("<shell><label text=""x"" /></shell>"), viewer())
        Dim closed As Boolean = False
        AddHandler t.Closed, Sub(s, e) closed = True
        t.show()
        ' With a shell as root, the root component's view is the VForm itself.
        Dim f As VForm = t.uiTemplate.component.view
        ' Close sends WM_CLOSE. VForm raises WMClose before the default handling, and WndProc
        ' returns early if a handler has already disposed the window.
        f.Close()
        Assert.True(closed)
        Assert.True(f.IsDisposed)
    End Sub

    <Fact>
    Public Sub controlIsShownInAnMdiChildGrownToHoldIt()
        Dim v As FormViewer = viewer()
        Dim name As String = template("<button text=""B"" x=""50"" width=""400"" />")
        Dim t As New STemplate(name, v)
        Dim closed As Boolean = False
        AddHandler t.Closed, Sub(s, e) closed = True
        t.show()
        Dim child As Form = v.MdiChildren.Single()
        Assert.Equal(name, child.Text)
        ' x 50 plus width 400 gives the control a Right of 450, and the MDI child's client area
        ' grows to match.
        Assert.Equal(450, child.ClientSize.Width)
        child.Close()
        ' DoEvents processes the messages queued by closing the child before Closed and IsDisposed
        ' are checked.
        Application.DoEvents()
        Assert.True(closed)
        Assert.True(child.IsDisposed)
    End Sub

    <Fact>
    Public Sub menuBarAndContextMenuGetAFormEach()
        Dim v As FormViewer = viewer()
        Dim bar As New STemplate(template("<menubar><menuitem text=""File""><menuitem text=""Open"" /></menuitem></menubar>"), v)
        Dim ctx As New STemplate(template("<contextmenu><menuitem text=""Copy"" /></contextmenu>"), v)
        bar.show()
        ctx.show()
        Dim menu As MainMenu = bar.uiTemplate.component.view
        Assert.True(menu.GetForm().Visible)
        Assert.False(menu.GetForm().IsMdiChild)
        Assert.Equal("Open", menu.MenuItems(0).MenuItems(0).Text)
        ' The context-menu template gets an MDI child whose ContextMenu is the template's own
        ' view. The menu bar instead gets a form that is not an MDI child.
        Assert.Same(ctx.uiTemplate.component.view, v.MdiChildren.Single().ContextMenu)
    End Sub

    <Fact>
    Public Sub imagesLoadFromTheirResources()
        Dim dir As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Path.Combine(dir, "img"))
        Using bmp As New Bitmap(12, 7)
            bmp.Save(Path.Combine(dir, "img", "logo.png"), Imaging.ImageFormat.Png)
        End Using
        ' "rel" does not start with "/", so processIDRefs joins it to appResourceDir. "abs" is
        ' combined too, but Path.Combine returns its second argument unchanged when that argument
        ' is rooted.
        Dim t As New STemplate(template("<shell><resource id=""rel"" localPath=""img/logo.png"" /><image src=""rel"" />" +
                                        "<resource id=""abs"" localPath=""" + dir + "/img/logo.png"" /><image src=""abs"" y=""10"" /></shell>"), viewer())
        ' Resources are collected while the constructor builds the tree, so they can be read
        ' before show.
        Assert.Equal({"img/logo.png", dir + "/img/logo.png"}, t.uiTemplate.resources.Select(Function(r) r.localPath))
        ' Images load in processIDRefs, so the folder must be set before show for the relative
        ' path to resolve.
        t.uiTemplate.appResourceDir = dir
        t.show()
        For Each image As SComponent In t.uiTemplate.component.children
            Assert.Equal(New Size(12, 7), CType(image.view, PictureBox).Image.Size)
            ' PictureBoxSizeMode.AutoSize makes the box exactly the image's 12 by 7.
            Assert.Equal(New Size(12, 7), CType(image.view, PictureBox).Size)
        Next
    End Sub

    <Fact>
    Public Sub saveWritesTheTemplateBack()
        ' The whitespace survives because the load uses PreserveWhitespace. The source has no
        ' declaration, so save omits one, and UTF8Encoding(False) writes no byte-order mark, so
        ' the saved text can equal xml.
        Dim xml As String = "<shell text=""S"">" + vbLf + "  <panel x=""4""><button text=""OK"" /></panel>" + vbLf + "</shell>"
        Dim name As String = template(xml)
        Dim t As New STemplate(name, viewer())
        ' Emptying the file first shows the saved text comes from the parsed document, not from
        ' the file left on disk.
        File.WriteAllText(name, "")
        t.menuitem.MenuItems(3).PerformClick()
        Assert.Equal(xml, File.ReadAllText(name))
    End Sub

    <Fact>
    Public Sub closeDisposesTheWindows()
        Dim t As New STemplate(template("<sul><shell><label text=""a"" /></shell></sul>"), viewer())
        Dim closed As Boolean = False
        AddHandler t.Closed, Sub(s, e) closed = True
        t.show()
        Dim f As Form = t.uiTemplate.component.children(0).view
        t.menuitem.MenuItems(4).PerformClick()
        Assert.True(closed)
        Assert.True(f.IsDisposed)
        ' A resource-only root leaves component as Nothing, and showing and closing such a
        ' template must still complete without an exception.
        Dim resourceOnly As New STemplate(template("<resource id=""a"" localPath=""a.png"" />"), viewer())
        resourceOnly.show()
        resourceOnly.menuitem.MenuItems(4).PerformClick()
    End Sub

    <Theory>
    <InlineData("<shell><label text=""x""", "Unexpected end of file")>
    <InlineData("<shell><slider /></shell>", "Unknown element <slider>, line 1, position 9")>
    <InlineData("<shell><label x=""1z"" /></shell>", "Bad number ""1z"" for x, line 1, position 9")>
    Public Sub templateThatCannotBeReadRaisesXException(ByVal xml As String, ByVal message As String)
        ' Each case fails inside the constructor. Position 9 is where the element name starts:
        ' "<shell><" takes columns 1 to 8.
        Dim ex As XException = Assert.Throws(Of XException)(Function() New STemplate(template(xml), viewer()))
        Assert.StartsWith(message, ex.Message)
    End Sub

    <Fact>
    Public Sub imageOfUnknownResourceFailsToShow()
        Dim t As New STemplate(template("<shell><image src=""nope"" /></shell>"), viewer())
        ' The src lookup runs in processIDRefs rather than in build, so construction succeeds and
        ' only show fails.
        Dim ex As XException = Assert.Throws(Of XException)(Sub() t.show())
        Assert.StartsWith("Unknown resource ""nope""", ex.Message)
    End Sub
End Class

Public Class LayoutTests
    <Fact>
    Public Sub setValuesAreKeptAndUnsetOnesFilled()
        ' The button ends at x 60, and the label at 100 plus its preferred width. The panel's
        ' unset width is therefore the label's Right, while the height of 15 that the template
        ' sets wins over the button's bottom of 25.
        Dim t As New UITemplate(template("<panel height=""15""><button x=""10"" y=""5"" width=""50"" height=""20"" /><label text=""long text"" x=""100"" /></panel>"))
        Dim panel As SLayoutContainer = t.component
        ' initializeView must come first, because it binds each position to the control that
        ' performLayout reads through position.control.
        panel.initializeView()
        panel.performLayout()
        Dim label As SComponent = panel.children(1)
        Dim preferred As Size = CType(label.view, Label).GetPreferredSize(Size.Empty)
        Assert.Equal(preferred, CType(label.view, Label).Size)
        ' An unset y is never filled by layout, so effectiveY keeps Integer.MinValue.
        Assert.Equal(Integer.MinValue, label.position.effectiveY)
        Assert.Equal(100 + preferred.Width, panel.position.effectiveWidth)
        Assert.Equal(15, panel.position.effectiveHeight)
    End Sub
End Class

Public Class OlderViewerTests
    <Fact>
    Public Sub startsWithItsIconAndShowsAndClosesAPanel()
        Dim v As New org.bralano.sviewer.FormViewer()
        v.Show()
        ' An alpha of 0 means the icon is fully transparent at pixel (8, 8).
        Assert.Equal(0, v.Icon.ToBitmap().GetPixel(8, 8).A)
        Dim t As New org.bralano.sviewer.STemplate(template("<panel width=""500""><label text=""x"" /></panel>"), v)
        Dim closed As Boolean = False
        AddHandler t.Closed, Sub(s, e) closed = True
        t.show()
        Dim child As Form = v.MdiChildren.Single()
        ' The panel's set width of 500 is used as the MDI child's client width.
        Assert.Equal(500, child.ClientSize.Width)
        child.Close()
        Application.DoEvents()
        Assert.True(closed)
        Assert.True(child.IsDisposed)
        Dim resourceOnly As New org.bralano.sviewer.STemplate(template("<resource id=""a"" localPath=""a.png"" />"), v)
        resourceOnly.show()
        resourceOnly.close()
    End Sub
End Class
