Namespace My.Resources

    ' The program's own images (My.Resources), from Resources.resx.
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "2.0.0.0"), _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("VelneVan.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property Update() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Update"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Welkom1() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Welkom1"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Pop_Update() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Pop_Update"), System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
