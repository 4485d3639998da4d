Option Strict On
Option Explicit On

Namespace My.Resources
    ' プロジェクトのリソース (Resources.resx). 画像はいずれも空白のプレースホルダー.
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module Resources
        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("galveNo.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property EXCEL_0() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("EXCEL_0"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property MSACCESS_0() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("MSACCESS_0"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property dsuiext_26() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("dsuiext_26"), Global.System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
