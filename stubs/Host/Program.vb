' The host's part, in place of Word and the VSTO loader (neither can be had here): opens the document
' named on the command line (else a blank one) in the stand-in Word, starts the add-in and its ribbons
' as VSTO does, shows the Word window with the ribbon, and stops the add-in when the last window closes.
Imports System.Reflection
Imports Microsoft.Office.Tools.Ribbon
Imports Word = Microsoft.Office.Interop.Word

Public NotInheritable Class Program

    ''' <summary>
    ''' What Start created: the running add-in and its ribbons.
    ''' </summary>
    Public NotInheritable Class StartedAddIn
        Public AddIn As Microsoft.Office.Tools.AddInBase
        Public Ribbons As List(Of RibbonBase)
    End Class

    <STAThread>
    Public Shared Sub Main(args As String())
        Dim app As New Word.Application()
        Dim doc As Word.Document = If(args.Length > 0, app.Documents.Open(IO.Path.GetFullPath(args(0))), app.Documents.Add())
        Dim started As StartedAddIn = Start(app, doc)

        ' As in Word, the program ends when its last window closes.
        Dim context As New ApplicationContext()
        Dim openWindows As Integer = 0
        Dim watch = Sub(win As Word.Window)
                        openWindows += 1
                        AddHandler win.Form.FormClosed, Sub()
                                                            openWindows -= 1
                                                            If openWindows = 0 Then context.ExitThread()
                                                        End Sub
                    End Sub
        watch(doc.ActiveWindow)
        AddHandler app.WindowOpened, Sub(win) watch(win)
        Application.Run(context)

        DirectCast(started.AddIn, Microsoft.Office.Tools.IHostedAddIn).Shutdown()
    End Sub

    ''' <summary>
    ''' Creates the add-in (the class marked StartupObject in SuppWriter) with a factory on app and runs
    ''' its start-up as the VSTO loader does; creates every ribbon class of the add-in and raises its Load;
    ''' shows the ribbons in doc's window, then shows it, and does the same for every window opened later.
    ''' </summary>
    Public Shared Function Start(app As Word.Application, doc As Word.Document) As StartedAddIn
        Dim addInAssembly As Assembly = Assembly.Load("SuppWriter")
        Dim factory As New Microsoft.Office.Tools.Word.WordAddInFactory(app)

        Dim addInType As Type = addInAssembly.GetTypes().First(Function(t) t.IsDefined(GetType(Microsoft.VisualStudio.Tools.Applications.Runtime.StartupObjectAttribute), False))
        Dim addIn = DirectCast(Activator.CreateInstance(addInType, factory, factory), Microsoft.Office.Tools.AddInBase)
        Dim loader As Microsoft.Office.Tools.IHostedAddIn = addIn
        loader.Initialize()
        loader.InitializeDataBindings()
        loader.FinishInitialization()

        Dim ribbons As List(Of RibbonBase) = addInAssembly.GetTypes().
            Where(Function(t) t.IsSubclassOf(GetType(RibbonBase)) AndAlso Not t.IsAbstract).
            Select(Function(t) DirectCast(Activator.CreateInstance(t), RibbonBase)).ToList()
        For Each ribbon As IHostedRibbon In ribbons
            ribbon.RaiseLoad()
        Next

        Dim showWindow = Sub(win As Word.Window)
                             For Each ribbon As IHostedRibbon In ribbons
                                 ribbon.ShowIn(win.RibbonHost)
                             Next
                             win.Form.Show()
                         End Sub
        showWindow(doc.ActiveWindow)
        AddHandler app.WindowOpened, Sub(win) showWindow(win)

        Return New StartedAddIn With {.AddIn = addIn, .Ribbons = ribbons}
    End Function

End Class
