Option Strict On
Option Explicit On

Namespace My.Resources

    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),  _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()>  _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("Zappy400.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property Interface_Picture_Serial() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Interface_Picture_Serial"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Interface_Picture_Serial_TCP() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Interface_Picture_Serial_TCP"), System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
