Namespace My.Resources

    ''' <summary>
    ''' Strongly typed access to the images in My Project\Resources.resx.
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("FileBunker.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        ''' <summary> Archive button image while no archive is open. </summary>
        Friend ReadOnly Property CRIMSON() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("CRIMSON"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        ''' <summary> Archive button image while an archive is open. </summary>
        Friend ReadOnly Property GREEN() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("GREEN"), Global.System.Drawing.Bitmap)
            End Get
        End Property

    End Module

End Namespace
