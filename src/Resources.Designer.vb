Option Strict On
Option Explicit On

Namespace My.Resources

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module Resources

        Friend ReadOnly ResourceManager As New Global.System.Resources.ResourceManager("Resources", GetType(Resources).Assembly)

        Friend ReadOnly Property Newtonsoft_Json() As Byte()
            Get
                Return CType(ResourceManager.GetObject("Newtonsoft_Json"), Byte())
            End Get
        End Property

        Friend ReadOnly Property AdsJumboWinForm() As Byte()
            Get
                Return CType(ResourceManager.GetObject("AdsJumboWinForm"), Byte())
            End Get
        End Property
    End Module
End Namespace
