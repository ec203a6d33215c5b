Namespace My.Resources

    'Typed access to the pictures and files in Resources.resx.
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "16.0.0.0"),
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("DreamConn_Utility.Resources", GetType(Resources).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property download() As Bitmap
            Get
                Return CType(ResourceManager.GetObject("download", resourceCulture), Bitmap)
            End Get
        End Property

        Friend ReadOnly Property upload() As Bitmap
            Get
                Return CType(ResourceManager.GetObject("upload", resourceCulture), Bitmap)
            End Get
        End Property

        Friend ReadOnly Property openvmu() As Bitmap
            Get
                Return CType(ResourceManager.GetObject("openvmu", resourceCulture), Bitmap)
            End Get
        End Property

        Friend ReadOnly Property beep() As Bitmap
            Get
                Return CType(ResourceManager.GetObject("beep", resourceCulture), Bitmap)
            End Get
        End Property

        Friend ReadOnly Property clock() As Bitmap
            Get
                Return CType(ResourceManager.GetObject("clock", resourceCulture), Bitmap)
            End Get
        End Property

        Friend ReadOnly Property rumble() As Bitmap
            Get
                Return CType(ResourceManager.GetObject("rumble", resourceCulture), Bitmap)
            End Get
        End Property

        Friend ReadOnly Property controller() As Bitmap
            Get
                Return CType(ResourceManager.GetObject("controller", resourceCulture), Bitmap)
            End Get
        End Property

        Friend ReadOnly Property controllerVMU() As Bitmap
            Get
                Return CType(ResourceManager.GetObject("controllerVMU", resourceCulture), Bitmap)
            End Get
        End Property

        Friend ReadOnly Property noconnection() As Bitmap
            Get
                Return CType(ResourceManager.GetObject("noconnection", resourceCulture), Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Information() As Bitmap
            Get
                Return CType(ResourceManager.GetObject("Information", resourceCulture), Bitmap)
            End Get
        End Property

        Friend ReadOnly Property darrow() As Bitmap
            Get
                Return CType(ResourceManager.GetObject("darrow", resourceCulture), Bitmap)
            End Get
        End Property

        Friend ReadOnly Property ViGEmBusSetup_x64() As Byte()
            Get
                Return CType(ResourceManager.GetObject("ViGEmBusSetup_x64", resourceCulture), Byte())
            End Get
        End Property

        Friend ReadOnly Property ViGEmBusSetup_x86() As Byte()
            Get
                Return CType(ResourceManager.GetObject("ViGEmBusSetup_x86", resourceCulture), Byte())
            End Get
        End Property

        Friend ReadOnly Property classicvmu() As Byte()
            Get
                Return CType(ResourceManager.GetObject("classicvmu", resourceCulture), Byte())
            End Get
        End Property

        Friend ReadOnly Property vmuexplorer() As Byte()
            Get
                Return CType(ResourceManager.GetObject("vmuexplorer", resourceCulture), Byte())
            End Get
        End Property
    End Module
End Namespace
