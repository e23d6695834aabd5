Option Strict On
Option Explicit On


Namespace My.Resources
    
    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0"), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("IPA_Typing_Assistant.Resources", GetType(Resources).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property

        '''<summary>
        '''  Overrides the current thread's CurrentUICulture property for all
        '''  resource lookups using this strongly typed resource class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set(ByVal value As Global.System.Globalization.CultureInfo)
                resourceCulture = value
            End Set
        End Property

        Friend ReadOnly Property _public() As String
            Get
                Return ResourceManager.GetString("_public", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property characters() As String
            Get
                Return ResourceManager.GetString("characters", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property clicks() As String
            Get
                Return ResourceManager.GetString("clicks", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Consonants() As String
            Get
                Return ResourceManager.GetString("Consonants", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property diacritics1() As String
            Get
                Return ResourceManager.GetString("diacritics1", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property diacritics2() As String
            Get
                Return ResourceManager.GetString("diacritics2", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property diacritics3() As String
            Get
                Return ResourceManager.GetString("diacritics3", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property diacritics4() As String
            Get
                Return ResourceManager.GetString("diacritics4", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property dots() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("dots", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property DoulosSILR() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("DoulosSILR", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        Friend ReadOnly Property downarrow() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("downarrow", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Icon similar to (Icon).
        '''</summary>
        Friend ReadOnly Property MainLogo() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("MainLogo", resourceCulture)
                Return CType(obj, System.Drawing.Icon)
            End Get
        End Property

        Friend ReadOnly Property other_symbols() As String
            Get
                Return ResourceManager.GetString("other_symbols", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property tones() As String
            Get
                Return ResourceManager.GetString("tones", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property tones2() As String
            Get
                Return ResourceManager.GetString("tones2", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property uparrow() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("uparrow", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property voiced_implosives() As String
            Get
                Return ResourceManager.GetString("voiced_implosives", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property x() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("x", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

    End Module
End Namespace
