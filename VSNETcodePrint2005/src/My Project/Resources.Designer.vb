Option Strict On
Option Explicit On

Namespace My.Resources

    ''' <summary>The add-in's images, read from Resources.resx.</summary>
    <Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(), _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("VSNETcodePrint2005.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property FormBackground() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("FormBackground"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property FormBackground1() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("FormBackground1"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property FormTitleProfessionalEdition() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("FormTitleProfessionalEdition"), System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
