Namespace My
    Partial Friend Class MyApplication
        Private m_Info As Global.Microsoft.VisualBasic.ApplicationServices.AssemblyInfo

        ''' <summary>
        ''' The add-in's own assembly. The base class describes the process's entry assembly, which
        ''' Word, a host with none, never has; under a managed host it would describe the host.
        ''' </summary>
        Public Shadows ReadOnly Property Info As Global.Microsoft.VisualBasic.ApplicationServices.AssemblyInfo
            Get
                If m_Info Is Nothing Then m_Info = New Global.Microsoft.VisualBasic.ApplicationServices.AssemblyInfo(GetType(MyApplication).Assembly)
                Return m_Info
            End Get
        End Property
    End Class
End Namespace
