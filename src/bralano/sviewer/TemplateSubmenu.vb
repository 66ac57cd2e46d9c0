' Builds the five-entry template menu in order: add selector, edit selector, separator, save,
' close, with the four labels taken from SViewerResx. The owner adds the whole array to its own
' menu item and hooks Click on the four exposed items.
Imports System.Windows.Forms

Namespace bralano.sviewer
Public Class TemplateSubmenu

    ''' <summary>
    ''' Holds the same five items, with positions matching the Index values 0 to 4.
    ''' </summary>
    Private items() As MenuItem = Nothing

    Private addSelector As New MenuItem
    Private editSelector As New MenuItem
    Private saveTemp As New MenuItem
    Private closeTemp As New MenuItem

    Public Sub New()
        Me.addSelector.Index = 0
        ' A failed lookup throws XConfigErrorException, which makes the constructor fail.
        Me.addSelector.Text = SViewerResx.getString("template-menu-add-selector")

        Me.editSelector.Index = 1
        Me.editSelector.Text = SViewerResx.getString("template-menu-edit-selector")

        Dim separator As New MenuItem()
        separator.Index = 2
        ' A caption of "-" makes WinForms draw this item as a separator line.
        separator.Text = "-"

        Me.saveTemp.Index = 3
        Me.saveTemp.Text = SViewerResx.getString("template-menu-save")

        Me.closeTemp.Index = 4
        Me.closeTemp.Text = SViewerResx.getString("template-menu-close")

        Me.items = New MenuItem() {Me.addSelector, Me.editSelector, separator, Me.saveTemp, Me.closeTemp}
    End Sub

    ''' <summary>
    ''' Returns the same array instance on every call, so changes to it reach the stored items.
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
