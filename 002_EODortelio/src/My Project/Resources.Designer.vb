Namespace My.Resources

    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("EO.Dortelio.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set
                resourceCulture = Value
            End Set
        End Property

        '''<summary>The icon used where a site has no favicon of its own.</summary>
        Friend ReadOnly Property _4() As System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("_4", resourceCulture), System.Drawing.Icon)
            End Get
        End Property

        '''<summary>The cursor shown while a site or group is dragged onto the scheduler.</summary>
        Friend ReadOnly Property DragIcon() As Byte()
            Get
                Return CType(ResourceManager.GetObject("DragIcon", resourceCulture), Byte())
            End Get
        End Property

        '''<summary>The start page, filled with the most visited sites by EmptyPageWithLinks.</summary>
        Friend ReadOnly Property EmptyPageTemplate() As String
            Get
                Return ResourceManager.GetString("EmptyPageTemplate", resourceCulture)
            End Get
        End Property

        '''<summary>The first page of the split view.</summary>
        Friend ReadOnly Property hypertouch() As String
            Get
                Return ResourceManager.GetString("hypertouch", resourceCulture)
            End Get
        End Property
    End Module
End Namespace
