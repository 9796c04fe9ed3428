Namespace My.Resources

    '''<summary>
    '''  The project's resources: the on/off images of the processing-settings toggle buttons.
    '''</summary>
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("DataManagerNET.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property accensione_off() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("accensione_off"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property accensione_on3() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("accensione_on3"), System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
