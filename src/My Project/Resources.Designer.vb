Option Strict On
Option Explicit On

Namespace My.Resources

    '<summary>
    '  A strongly-typed resource class, for looking up localized strings, etc.
    '</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0"), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(), _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        '<summary>
        '  Returns the cached ResourceManager instance used by this class.
        '</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("WindowsApplication1.Resources", GetType(Resources).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property

        '<summary>
        '  Overrides the current thread's CurrentUICulture property for all
        '  resource lookups using this strongly typed resource class.
        '</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set
                resourceCulture = value
            End Set
        End Property

        Friend ReadOnly Property _4_FW1_12() As Global.System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_4_FW1_12", resourceCulture)
                Return CType(obj, Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property E3pFW1_12() As Global.System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("E3pFW1_12", resourceCulture)
                Return CType(obj, Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property V8FW1_08() As Global.System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("V8FW1_08", resourceCulture)
                Return CType(obj, Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property FwVer_FourM() As String
            Get
                Return ResourceManager.GetString("FwVer_FourM", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FwVer_FourPlay() As String
            Get
                Return ResourceManager.GetString("FwVer_FourPlay", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FwVer_E3Plus() As String
            Get
                Return ResourceManager.GetString("FwVer_E3Plus", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FwVer_M1() As String
            Get
                Return ResourceManager.GetString("FwVer_M1", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FwVer_V8() As String
            Get
                Return ResourceManager.GetString("FwVer_V8", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FwVer_E3() As String
            Get
                Return ResourceManager.GetString("FwVer_E3", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property _4play1_4FW() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("_4play1_4FW", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        Friend ReadOnly Property _4playPlus1_12_FW() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("_4playPlus1_12_FW", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        Friend ReadOnly Property E3Plus_1_13Fw() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("E3Plus_1_13Fw", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        Friend ReadOnly Property E3amp_1_0_FW() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("E3amp_1_0_FW", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        Friend ReadOnly Property E8_1_7fw() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("E8_1_7fw", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        Friend ReadOnly Property E3_1_6_fw() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("E3_1_6_fw", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property
    End Module
End Namespace
