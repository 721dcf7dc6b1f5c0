Namespace My.Resources

    ''' <summary>
    ''' A strongly typed class for looking up the resources in My Project\Resources.resx.
    ''' </summary>
    Friend Class Resources

        Private Shared resourceMan As Global.System.Resources.ResourceManager

        Friend Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("Bascule10xUpdate.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend Shared ReadOnly Property quit_32() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("quit_32"), Global.System.Drawing.Bitmap)
            End Get
        End Property
    End Class
End Namespace
