Namespace talrora.sviewer
    Partial Public Class FormViewer
        Inherits System.Windows.Forms.Form

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
            MyBase.Dispose(disposing)
        End Sub

        Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem
        Friend WithEvents ViewerMainMenu As System.Windows.Forms.MainMenu
        Friend WithEvents miFileOpen As System.Windows.Forms.MenuItem
        Friend WithEvents miFileExit As System.Windows.Forms.MenuItem
        Friend WithEvents TemplatesMenu As System.Windows.Forms.MenuItem
        Friend WithEvents miFileReload As System.Windows.Forms.MenuItem

        Private components As System.ComponentModel.IContainer

        <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
            Me.components = New System.ComponentModel.Container
            Me.ViewerMainMenu = New System.Windows.Forms.MainMenu(Me.components)
            Me.MenuItem1 = New System.Windows.Forms.MenuItem
            Me.miFileOpen = New System.Windows.Forms.MenuItem
            Me.miFileReload = New System.Windows.Forms.MenuItem
            Me.miFileExit = New System.Windows.Forms.MenuItem
            Me.TemplatesMenu = New System.Windows.Forms.MenuItem
            Me.SuspendLayout()
            '
            'ViewerMainMenu
            '
            Me.ViewerMainMenu.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItem1, Me.TemplatesMenu})
            '
            'MenuItem1
            '
            Me.MenuItem1.Index = 0
            Me.MenuItem1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.miFileOpen, Me.miFileReload, Me.miFileExit})
            Me.MenuItem1.Text = "&File"
            '
            'miFileOpen
            '
            Me.miFileOpen.Index = 0
            Me.miFileOpen.Shortcut = System.Windows.Forms.Shortcut.CtrlO
            Me.miFileOpen.Text = "&Open ..."
            '
            'miFileReload
            '
            Me.miFileReload.Index = 1
            Me.miFileReload.Text = "&Reload all"
            '
            'miFileExit
            '
            Me.miFileExit.Index = 2
            Me.miFileExit.Text = "E&xit"
            '
            'TemplatesMenu
            '
            Me.TemplatesMenu.Index = 1
            Me.TemplatesMenu.Text = "&Templates"
            '
            'FormViewer
            '
            Me.ClientSize = New System.Drawing.Size(632, 433)
            Me.IsMdiContainer = True
            Me.Menu = Me.ViewerMainMenu
            Me.Name = "FormViewer"
            Me.Text = "SULViewer"
            Me.ResumeLayout(False)

        End Sub

    End Class
End Namespace
