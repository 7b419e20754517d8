Option Strict On
Option Explicit On

Namespace My.Resources

    ''' <summary>
    ''' The project's resources (My Project\Resources.resx): the images of the ribbon buttons.
    ''' </summary>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager(GetType(Resources))
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property addin_01() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("addin_01"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property addin_02() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("addin_02"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property addin_03() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("addin_03"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property addin_04() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("addin_04"), System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
