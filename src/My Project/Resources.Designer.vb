Namespace My.Resources

    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()>  _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("EmailCaddieNotifications.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property glyphicons_51_link() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("glyphicons_51_link", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property glyphicons_52_eye_open() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("glyphicons_52_eye_open", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property icon() As System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("icon", resourceCulture), System.Drawing.Icon)
            End Get
        End Property
    End Module
End Namespace
