Option Strict Off
Option Explicit On

Imports System.Resources
Imports System.Globalization

Namespace My.Resources
    
    ''' <summary>
    ''' Resources are looked up under the base name "Resources" in this assembly.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "2.0.0.0"),  _
     System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Microsoft.VisualBasic.HideModuleNameAttribute()>  _
    Friend Module Resources
        
        Private resourceMan As System.Resources.ResourceManager
        
        Private resourceCulture As System.Globalization.CultureInfo
        
        '<summary>
        '  Restituisce l'istanza di ResourceManager nella cache utilizzata da questa classe.
        '</summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend ReadOnly Property ResourceManager() As System.Resources.ResourceManager
            Get
                ' Built on first access and cached. Later calls return the same manager.
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As System.Resources.ResourceManager = New System.Resources.ResourceManager("Resources", GetType(Resources).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property
        
        '<summary>
        '  Esegue l'override della proprietà CurrentUICulture del thread corrente per tutte le
        '  ricerche di risorse eseguite utilizzando questa classe di risorse fortemente tipizzata.
        '</summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend Property Culture() As System.Globalization.CultureInfo
            Get
                ' Nothing by default, which means lookups follow the thread's CurrentUICulture as
                ' set in FormViewer_Load.
                Return resourceCulture
            End Get
            Set(ByVal Value As System.Globalization.CultureInfo)
                resourceCulture = value
            End Set
        End Property
        
        '<summary>
        '  Cerca una risorsa localizzata di tipo System.Drawing.Icon simile a (Icon).
        '</summary>
        Friend ReadOnly Property talroraIcon() As System.Drawing.Icon
            Get
                ' GetObject returns Nothing if the resource is absent, so the icon may be Nothing.
                Dim obj As Object = ResourceManager.GetObject("talroraIcon", resourceCulture)
                Return CType(obj,System.Drawing.Icon)
            End Get
        End Property
    End Module
End Namespace
