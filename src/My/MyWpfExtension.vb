Namespace My

    ''' <summary>
    ''' My.Application for this WPF program: the running Application, which holds Info.
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module MyWpfExtension

        Friend ReadOnly Property Application() As Global.heicToJpg.Application
            Get
                Return CType(Global.System.Windows.Application.Current, Global.heicToJpg.Application)
            End Get
        End Property
    End Module
End Namespace
