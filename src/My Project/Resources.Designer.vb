'------------------------------------------------------------------------------
' Generated from Resources.resx: the images behind My.Resources.
'------------------------------------------------------------------------------

Option Strict On
Option Explicit On

Namespace My.Resources

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(), _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("proAIS.Resources", GetType(Resources).Assembly)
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

        Friend ReadOnly Property diagcross() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("diagcross", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property diagtick() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("diagtick", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property LED_amber() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("LED_amber", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property LED_blue() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("LED_blue", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property LED_green() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("LED_green", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property LED_off() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("LED_off", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property LED_red() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("LED_red", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Pause() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Pause", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Play() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Play", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property tick() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("tick", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Vessel_dimensions() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Vessel_dimensions", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
