Imports System.ComponentModel.Composition
Imports System.ComponentModel.Composition.Hosting

''' <summary>
''' The add-on as the program joins it: the host stand-in composing it through MEF, and a way to
''' answer the modal dialogs that its jobs open.
''' </summary>
Friend Module TestHost

    Private _consoleQuietAtUnload As Boolean
    ''' <summary>The tests' folder, where the build puts the add-on assemblies beside the host stand-in.</summary>
    Private ReadOnly TestFolder As String = Path.GetDirectoryName(GetType(TestHost).Assembly.Location)

    ''' <summary>
    ''' A host that has composed the add-on assemblies of the test folder. The settings button's load
    ''' (with the refusing licence) leaves the licence invalid: tests that need it set the flags after.
    ''' </summary>
    Function StartHost() As PosHost.PosHostForm
        If Not _consoleQuietAtUnload Then
            ' The add-on's parts write to the console when they are finalized, which for the settings
            ' button (held by the licence manager's events) is when the test domain unloads or the
            ' process ends, where the console's stream may be closed already: a write to it there
            ' fails the run.
            AddHandler AppDomain.CurrentDomain.DomainUnload, Sub() Console.SetOut(TextWriter.Null)
            AddHandler AppDomain.CurrentDomain.ProcessExit, Sub() Console.SetOut(TextWriter.Null)
            _consoleQuietAtUnload = True
        End If
        Dim host As New PosHost.PosHostForm(TestFolder)
        host.Service.ShowMessageBoxes = False
        host.Start()
        Return host
    End Function

    ''' <summary>
    ''' Runs action; when it shows a form of type T, answer is called with it on this thread (from a
    ''' timer that the form's modal loop runs).
    ''' </summary>
    Sub WhileShown(Of T As Form)(answer As Action(Of T), action As Action)
        Dim timer As New Timer With {.Interval = 100}
        AddHandler timer.Tick, Sub()
                                   Dim shown As T = Application.OpenForms.OfType(Of T)().FirstOrDefault(Function(f) f.Visible)
                                   If shown Is Nothing Then Return
                                   timer.Stop()
                                   answer(shown)
                               End Sub
        timer.Start()
        Try
            action()
        Finally
            timer.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' As WhileShown, but every form of type T that shows while action runs is answered, each once
    ''' (a job that opens one prompt after another).
    ''' </summary>
    Sub WhileEachShown(Of T As Form)(answer As Action(Of T), action As Action)
        Dim answered As New HashSet(Of T)
        Using timer As New Timer With {.Interval = 100}
            AddHandler timer.Tick, Sub()
                                       For Each shown As T In Application.OpenForms.OfType(Of T)().Where(Function(f) f.Visible AndAlso answered.Add(f)).ToList()
                                           answer(shown)
                                       Next
                                   End Sub
            timer.Start()
            action()
        End Using
    End Sub

    ''' <summary>
    ''' The System area's IAddon workers, composed again through MEF with the host's service as the
    ''' host's start composes them. The host makes its own right after the settings button's licence
    ''' check has cleared the licence flag, so a test that sets the flag composes these after it.
    ''' Disposing the container disposes them.
    ''' </summary>
    Function ComposeSystemAddons(host As PosHost.PosHostForm) As CompositionContainer
        Dim container As New CompositionContainer(New AggregateCatalog(
            From name In {"GarvoMex.dll", "GarvoMexZenlenixScaleQBPOSAddon.dll"}
            Select New AssemblyCatalog(Path.Combine(TestFolder, name))))
        container.ComposeExportedValue(Of IPOSService)(host.Service)
        For Each export As Lazy(Of IAddon, IDictionary(Of String, Object)) In container.GetExports(Of IAddon, IDictionary(Of String, Object))()
            If POSArea.System.Equals(export.Metadata("Area")) Then export.Value.GetType()
        Next
        Return container
    End Function

End Module
