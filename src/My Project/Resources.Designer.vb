Namespace My.Resources

    'NOTE: This file is auto-generated from Resources.resx; do not modify it directly.
    '''<summary>A strongly-typed resource module for the program's sounds.</summary>
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("LanteTo.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property snd_cancel() As Global.System.IO.UnmanagedMemoryStream
            Get
                Return ResourceManager.GetStream("snd_cancel")
            End Get
        End Property

        Friend ReadOnly Property snd_complete() As Global.System.IO.UnmanagedMemoryStream
            Get
                Return ResourceManager.GetStream("snd_complete")
            End Get
        End Property

        Friend ReadOnly Property snd_complete_ok() As Global.System.IO.UnmanagedMemoryStream
            Get
                Return ResourceManager.GetStream("snd_complete_ok")
            End Get
        End Property

        Friend ReadOnly Property snd_error() As Global.System.IO.UnmanagedMemoryStream
            Get
                Return ResourceManager.GetStream("snd_error")
            End Get
        End Property

        Friend ReadOnly Property snd_message() As Global.System.IO.UnmanagedMemoryStream
            Get
                Return ResourceManager.GetStream("snd_message")
            End Get
        End Property

        Friend ReadOnly Property snd_ok() As Global.System.IO.UnmanagedMemoryStream
            Get
                Return ResourceManager.GetStream("snd_ok")
            End Get
        End Property

        Friend ReadOnly Property snd_show() As Global.System.IO.UnmanagedMemoryStream
            Get
                Return ResourceManager.GetStream("snd_show")
            End Get
        End Property

        Friend ReadOnly Property snd_StepComplete() As Global.System.IO.UnmanagedMemoryStream
            Get
                Return ResourceManager.GetStream("snd_StepComplete")
            End Get
        End Property
    End Module
End Namespace
