Option Strict On
Option Explicit On

Namespace My.Resources

    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "16.0.0.0"),
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("EldeLor.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property icon_cloud_start() As System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("icon_cloud_start"), System.Drawing.Icon)
            End Get
        End Property

        Friend ReadOnly Property icon_cloud_sincro() As System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("icon_cloud_sincro"), System.Drawing.Icon)
            End Get
        End Property

        Friend ReadOnly Property icon_cloud_sincro_error() As System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("icon_cloud_sincro_error"), System.Drawing.Icon)
            End Get
        End Property

        Friend ReadOnly Property icon_cloud_stop() As System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("icon_cloud_stop"), System.Drawing.Icon)
            End Get
        End Property
    End Module
End Namespace
