Option Strict On
Option Explicit On

Namespace My.Resources

    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("CalroNex.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set(ByVal value As Global.System.Globalization.CultureInfo)
                resourceCulture = value
            End Set
        End Property

        Friend ReadOnly Property download() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("download", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property upload() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("upload", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property images() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("images", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property saveHS() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("saveHS", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property refresh() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("refresh", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
