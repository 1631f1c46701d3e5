Option Strict On
Option Explicit On

Namespace My.Resources

    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0"), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(), _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("NORLEBEX.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set(ByVal value As Global.System.Globalization.CultureInfo)
                resourceCulture = value
            End Set
        End Property

        Friend ReadOnly Property EXPLORER() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("EXPLORER", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property ExportEmployeeData() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("ExportEmployeeData", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property ImportEmployeeData() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("ImportEmployeeData", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property OPENFOLD() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("OPENFOLD", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Refresh() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Refresh", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property access_logo() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("access_logo", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property addIcon() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("addIcon", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property align_center() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("align_center", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property back_icon() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("back_icon", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property delete_Icon() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("delete_Icon", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property eventi() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("eventi", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property faq() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("faq", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property ico_posta_invia() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("ico_posta_invia", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property iconEuro() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("iconEuro", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property icon_bullet_list() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("icon_bullet_list", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property icon_undo() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("icon_undo", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property info() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("info", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property move_copy_icon() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("move_copy_icon", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property next_icon() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("next_icon", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property nuovo_ico() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("nuovo_ico", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property play() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("play", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property print_icon() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("print_icon", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property saveIcon() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("saveIcon", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property v_ico_exit() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("v_ico_exit", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

    End Module
End Namespace
