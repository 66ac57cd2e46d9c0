Imports System.Text
Imports System.Xml
Imports org.talrora.excep
Imports org.talrora.ui.sul

Namespace talrora.ui.template
    ''' <summary>
    ''' A template file: its XML, the component tree built from it and the resources it declares.
    ''' </summary>
    Public Class UITemplate
        Private doc As XDocument
        Private resList As New List(Of XResource)

        ''' <summary>
        ''' Reads and parses the file. A file that cannot be read or is not well-formed, an unknown
        ''' element or a bad number raises an XException.
        ''' </summary>
        Public Sub New(ByVal filename As String)
            Try
                Me.doc = XDocument.Load(filename, LoadOptions.SetLineInfo Or LoadOptions.PreserveWhitespace)
            Catch ex As Exception
                Throw New XException(ex.Message, ex)
            End Try
            Me.component = Me.build(Me.doc.Root)
        End Sub

        ''' <summary>
        ''' The root component; Nothing where the root is a resource.
        ''' </summary>
        Public ReadOnly Property component As XComponent

        Public ReadOnly Property resources As XResource()
            Get
                Return Me.resList.ToArray()
            End Get
        End Property

        ''' <summary>
        ''' The folder that relative resource paths are resolved against.
        ''' </summary>
        Public Property appResourceDir As String = Nothing

        ''' <summary>
        ''' Writes the template to the file, in UTF-8 where no encoding is given.
        ''' </summary>
        Public Sub save(ByVal filename As String, ByVal encoding As Encoding)
            Dim settings As New XmlWriterSettings()
            settings.Encoding = If(encoding, New UTF8Encoding(False))
            settings.OmitXmlDeclaration = Me.doc.Declaration Is Nothing
            Using writer As XmlWriter = XmlWriter.Create(filename, settings)
                Me.doc.Save(writer)
            End Using
        End Sub

        ''' <summary>
        ''' An XException that names what is wrong and where the element stands in the file.
        ''' </summary>
        Friend Shared Function fail(ByVal element As XElement, ByVal what As String) As XException
            Dim li As IXmlLineInfo = element
            Return New XException(String.Format("{0}, line {1}, position {2}", what, li.LineNumber, li.LinePosition))
        End Function

        Private Function build(ByVal element As XElement) As XComponent
            Dim comp As XComponent
            Select Case element.Name.LocalName
                Case "resource"
                    Me.resList.Add(New XResource(element.@id, element.@localPath))
                    Return Nothing
                Case "sul"
                    comp = New sul.SUL(element, Me)
                Case "shell"
                    comp = New SShell(element, Me)
                Case "panel"
                    comp = New SLayoutContainer(element, Me)
                Case "label", "button", "textbox", "image", "menubar", "contextmenu", "menuitem"
                    comp = New SComponent(element, Me)
                Case Else
                    Throw fail(element, "Unknown element <" + element.Name.ToString() + ">")
            End Select

            For Each child As XElement In element.Elements()
                Dim c As XComponent = Me.build(child)
                If c IsNot Nothing Then
                    comp.children.Add(c)
                End If
            Next
            Return comp
        End Function
    End Class
End Namespace
