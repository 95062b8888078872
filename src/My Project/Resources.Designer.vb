Option Strict On
Option Explicit On

Namespace My.Resources

    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("RalvaNia.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        '''<summary>
        '''  Overrides the current thread's CurrentUICulture property for all
        '''  resource lookups using this strongly typed resource class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>
        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set
                resourceCulture = Value
            End Set
        End Property

        Friend ReadOnly Property btDuplicar32() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("btDuplicar32", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property btESocial_Image() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("btESocial_Image", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property btImpressora32() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("btImpressora32", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property btSair32() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("btSair32", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property xmldsig_core_schema() As String
            Get
                Return ResourceManager.GetString("xmldsig_core_schema", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property evtCAT() As String
            Get
                Return ResourceManager.GetString("evtCAT", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property evtExclusao() As String
            Get
                Return ResourceManager.GetString("evtExclusao", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property evtExpRisco() As String
            Get
                Return ResourceManager.GetString("evtExpRisco", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property evtMonit() As String
            Get
                Return ResourceManager.GetString("evtMonit", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property evtToxic() As String
            Get
                Return ResourceManager.GetString("evtToxic", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property tipos() As String
            Get
                Return ResourceManager.GetString("tipos", resourceCulture)
            End Get
        End Property
    End Module
End Namespace
