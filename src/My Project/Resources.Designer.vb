Namespace My.Resources

    ''' <summary>
    ''' Strongly typed access to Resources.resx.
    ''' </summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(), _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("iSafeView.Resources", GetType(Resources).Assembly)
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

        Friend ReadOnly Property AviHeader() As Byte()
            Get
                Return CType(ResourceManager.GetObject("AviHeader", resourceCulture), Byte())
            End Get
        End Property

        Friend ReadOnly Property isafe_lg() As Byte()
            Get
                Return CType(ResourceManager.GetObject("isafe_lg", resourceCulture), Byte())
            End Get
        End Property

        Friend ReadOnly Property Brk_On() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Brk_On", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Brk_Off() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Brk_Off", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property M0044_12() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("M0044_12", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Speaker() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Speaker", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property gmap() As String
            Get
                Return ResourceManager.GetString("gmap", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property gmap_kml() As String
            Get
                Return ResourceManager.GetString("gmap_kml", resourceCulture)
            End Get
        End Property
    End Module
End Namespace
