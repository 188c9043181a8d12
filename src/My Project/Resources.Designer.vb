Namespace My.Resources
    'Strongly typed access to Resources.resx.
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        'The background picture of ENIGMA and Denigmate (a blank placeholder), stored as its file's bytes.
        Friend ReadOnly Property pre_f() As Global.System.Drawing.Bitmap
            Get
                Dim bytes = CType(ResourceManager.GetObject("pre_f"), Byte())
                Return New Global.System.Drawing.Bitmap(New Global.System.IO.MemoryStream(bytes))
            End Get
        End Property
    End Module
End Namespace
