Namespace My

    ''' <summary>
    ''' My.Application is the running WPF Application; My.Computer gives FileSystem and Keyboard.
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleName()> _
    Module MyWpfExtension
        Private ReadOnly s_Computer As New Global.Microsoft.VisualBasic.Devices.Computer

        Friend ReadOnly Property Application() As Global.IPA_Typing_Assistant.Application
            Get
                Return CType(Global.System.Windows.Application.Current, Global.IPA_Typing_Assistant.Application)
            End Get
        End Property

        Friend ReadOnly Property Computer() As Global.Microsoft.VisualBasic.Devices.Computer
            Get
                Return s_Computer
            End Get
        End Property
    End Module

End Namespace

Partial Class Application
    ''' <summary>
    ''' Product, company, copyright and version of the assistant, from its assembly attributes.
    ''' </summary>
    Friend ReadOnly Property Info() As Global.Microsoft.VisualBasic.ApplicationServices.AssemblyInfo
        Get
            Return New Global.Microsoft.VisualBasic.ApplicationServices.AssemblyInfo(Global.System.Reflection.Assembly.GetExecutingAssembly())
        End Get
    End Property
End Class
