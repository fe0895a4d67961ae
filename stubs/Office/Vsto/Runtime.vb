' Stand-in for the VSTO runtime (Microsoft.VisualStudio.Tools.Applications.Runtime), which can't be had
' here: the attribute that marks the class a host creates to start an add-in.
Namespace Microsoft.VisualStudio.Tools.Applications.Runtime

    ''' <summary>
    ''' Marks an add-in's start class; the host looks for it in the add-in's assembly.
    ''' </summary>
    <AttributeUsage(AttributeTargets.Class)>
    Public NotInheritable Class StartupObjectAttribute
        Inherits Attribute

        ''' <param name="index">Tells start classes apart when an assembly has several; an add-in has one.</param>
        Public Sub New(index As Integer)
        End Sub
    End Class

End Namespace
