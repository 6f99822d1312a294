Option Strict On
Option Explicit On

Namespace My.Resources

    '''<summary>The program's own resources (Resources.resx).</summary>
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("ACAsaHost.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property X_ASA_AC1234_bis() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("X_ASA_AC1234_bis"), System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
