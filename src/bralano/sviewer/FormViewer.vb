' Runs a viewer window that opens template files chosen by the user and keeps track of each open
' one. Main starts the form, and on load the UI culture is taken from the lang app setting and the
' icon from the resources. File Open builds an STemplate for each selected file, adds its menu
' item to the Templates menu and records it in templateTbl under the file name. It asks for a
' resource folder when the template needs one and then shows the template. When a template raises
' Closed, template_Closed drops it from the table and the menu.
Imports System.Diagnostics
Imports System.Configuration
Imports System.Threading
Imports org.talrora.util

Namespace bralano.sviewer
Public Class FormViewer

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    ''' <summary>
    ''' Both dialogs are created on first use and reused for later opens.
    ''' </summary>
    Private ofDiag As OpenFileDialog = Nothing
    Private fbDiag As FolderBrowserDialog = Nothing
    Private templateTbl As New Hashtable

    <STAThread()> _
    Shared Sub Main()
        ' This runs the form's default instance, so the message loop ends when that form closes.
        Application.Run(FormViewer)
    End Sub


    Private Sub miFileExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miFileExit.Click
        Application.Exit()
    End Sub

    Private Sub FormViewer_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' AppSettings returns Nothing when the lang key is absent, and the value is passed on as
        ' it is. The Debug line reports the thread UI culture that results.
        org.talrora.util.XUtil.setCurrentUICulture(ConfigurationManager.AppSettings("lang"))
        Debug.WriteLine("formviewer.FormViewer_Load: UI CULTURE: " & System.Threading.Thread.CurrentThread.CurrentUICulture.Name)
        Me.Icon = My.Resources.talroraIcon
    End Sub

    Private Sub miFileOpen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miFileOpen.Click
        If ofDiag Is Nothing Then
            ofDiag = New OpenFileDialog
            ofDiag.Multiselect = True
        End If
        Dim dr As DialogResult = ofDiag.ShowDialog()
        If dr = DialogResult.OK AndAlso Not ofDiag.FileNames Is Nothing Then
            For Each tname As String In ofDiag.FileNames()
                ' Keys are the full file names the dialog returns, so choosing the same path again
                ' only shows the already-open message.
                If Not templateTbl.Contains(tname) Then
                    Dim template As STemplate = Nothing
                    ' A load failure leaves with Exit Sub, so later files in the same selection
                    ' are never opened.
                    Try
                        template = New STemplate(tname, Me)
                    Catch xe As org.talrora.excep.XException
                        XSysLog.writeLn(TraceLevel.Error, Nothing, xe)
                        MessageBox.Show(SViewerResx.getString("load-failure") & tname & ControlChars.Cr & xe.Message)
                        Exit Sub
                    Catch ex As Exception
                        XSysLog.writeLn(TraceLevel.Error, Nothing, ex)
                        MessageBox.Show(org.talrora.util.XResx.getString("ext-error") & ControlChars.Cr & ex.Message)
                        Exit Sub
                    End Try
                    ' The template is registered in the menu and the table before the resource
                    ' check and the show, so a failed show below has to undo both.
                    TemplatesMenu.MenuItems.Add(template.menuitem)
                    AddHandler template.Closed, AddressOf template_Closed
                    templateTbl(tname) = template
                    'posso aver bisogno della localizzazione delle risorse
                    Dim tres As org.talrora.ui.XResource() = template.uiTemplate.resources
                    If Not tres Is Nothing Then
                        For Each telem As org.talrora.ui.XResource In tres
                            ' A resource counts here only when its localPath is non-empty and does
                            ' not start with /. For example, img/a.png triggers the folder prompt,
                            ' but /img/a.png does not. Exit For stops after the first such
                            ' resource, because one appResourceDir is set for the whole template.
                            If Not XUtil.nullOrEmpty(telem.localPath) AndAlso _
                               telem.localPath.Chars(0) <> "/"c Then
                                If fbDiag Is Nothing Then
                                    fbDiag = New FolderBrowserDialog
                                    fbDiag.ShowNewFolderButton = False
                                    fbDiag.Description = SViewerResx.getString("app-resource-dir-prompt")
                                End If
                                ' This repeats until a non-empty folder is chosen. Cancelling only
                                ' shows a warning and reopens the dialog.
                                While True
                                    Dim dr1 As DialogResult = fbDiag.ShowDialog()
                                    If dr1 = DialogResult.OK AndAlso Not XUtil.nullOrEmpty(fbDiag.SelectedPath) Then
                                        template.uiTemplate.appResourceDir = fbDiag.SelectedPath
                                        'exit infinite loop
                                        Exit While
                                    Else : MessageBox.Show(SViewerResx.getString("must-select-app-resource-dir"))
                                    End If
                                End While
                                'exit internal loop : breaker
                                Exit For
                            End If
                        Next

                    End If


                    ' If showing fails, the menu item and the table entry added above are removed.
                    ' Unlike a load failure, the loop then goes on to the next file.
                    Try
                        template.show()
                    Catch xe As org.talrora.excep.XException
                        TemplatesMenu.MenuItems.Remove(template.menuitem)
                        templateTbl.Remove(tname)
                        XSysLog.writeLn(TraceLevel.Error, Nothing, xe)
                        MessageBox.Show(SViewerResx.getString("fail-to-show") & tname & ControlChars.Cr & xe.Message)
                    Catch ex As Exception
                        TemplatesMenu.MenuItems.Remove(template.menuitem)
                        templateTbl.Remove(tname)
                        XSysLog.writeLn(TraceLevel.Error, Nothing, ex)
                        MessageBox.Show(org.talrora.util.XResx.getString("ext-error") & ControlChars.Cr & ex.Message)
                    End Try
                Else : MessageBox.Show(SViewerResx.getString("template-already-open") & tname)
                End If
            Next

        End If
    End Sub

    ''' <summary>
    ''' The sender must be an STemplate. Its table entry is removed by template.name, and only the
    ''' first menu item whose text equals that name is removed.
    ''' </summary>
    Private Sub template_Closed(ByVal sender As Object, ByVal e As EventArgs)
        Dim template As STemplate = CType(sender, STemplate)
        Debug.WriteLine("formviewer.template_closed: " & template.name & " closed")
        templateTbl.Remove(template.name)
        For Each it As MenuItem In Me.TemplatesMenu.MenuItems
            If it.Text = template.name Then
                TemplatesMenu.MenuItems.Remove(it)
                Exit For
            End If
        Next
    End Sub
End Class
End Namespace
