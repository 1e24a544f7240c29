Imports System.ComponentModel.Composition
Imports System.ComponentModel.Composition.Hosting
Imports System.Data.SQLite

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
    ''' Deletes the add-on's settings folder. Its log is written there as well, also from other
    ''' threads (finalizers, the scale reader), so a log file may come in while the folder is being
    ''' deleted: then the delete is tried again.
    ''' </summary>
    Sub DeleteSettingsFolder(folder As String)
        SQLiteConnection.ClearAllPools()
        For attempt As Integer = 1 To 10
            Try
                If Directory.Exists(folder) Then Directory.Delete(folder, True)
                Return
            Catch ex As IOException When attempt < 10
                Threading.Thread.Sleep(50)
            End Try
        Next
    End Sub

    ''' <summary>The host stand-in's service over its data file, with no screen; messages go to the console.</summary>
    Function HostService() As PosHost.PosService
        Return New PosHost.PosService(New PosHost.PosStore(Path.Combine(TestFolder, "PosHostData.xml"))) With {.ShowMessageBoxes = False}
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

''' <summary>
''' A scale on a pty pair made by socat in a temp folder: ScaleCommunication reads the end at Port,
''' and a thread on the other answers each read command with the next reply (the last one again
''' and again; Nothing sends no answer). Disposing stops the reading and socat.
''' </summary>
Friend NotInheritable Class FakeScale
    Implements IDisposable

    Private ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
    Private ReadOnly Socat As Diagnostics.Process
    Private ReadOnly Device As IO.Ports.SerialPort
    Private ReadOnly Answering As Threading.Thread
    Private Stopped As Boolean

    Public ReadOnly Port As String = Path.Combine(Folder, "scale")

    Public Sub New(command As String, ParamArray replies() As String)
        Directory.CreateDirectory(Folder)
        Dim portPath As String = Port, devicePath As String = Path.Combine(Folder, "device")
        Socat = Diagnostics.Process.Start(New Diagnostics.ProcessStartInfo("socat",
            $"pty,raw,echo=0,link={portPath} pty,raw,echo=0,link={devicePath}") With {.UseShellExecute = False})
        Try
            Dim deadline As Date = Now.AddSeconds(5)
            While Not (File.Exists(portPath) AndAlso File.Exists(devicePath)) AndAlso Now < deadline
                Threading.Thread.Sleep(20)
            End While
            Device = New IO.Ports.SerialPort(devicePath) With {.Encoding = Text.Encoding.GetEncoding(28591), .ReadTimeout = 50}
            Device.Open()
        Catch
            If Not Socat.HasExited Then Socat.Kill()
            Throw
        End Try
        Answering = New Threading.Thread(Sub() Answer(command, replies)) With {.IsBackground = True}
        Answering.Start()
    End Sub

    Private Sub Answer(command As String, replies() As String)
        Dim buffer(255) As Byte
        Dim received As String = String.Empty
        Dim answered As Integer = 0
        While Not Stopped
            Try
                received &= Device.Encoding.GetString(buffer, 0, Device.Read(buffer, 0, buffer.Length))
            Catch ex As TimeoutException
            Catch ex As Exception
                Exit While
            End Try
            Dim at As Integer = received.IndexOf(command, StringComparison.Ordinal)
            While at >= 0
                received = received.Substring(at + command.Length)
                Dim reply As String = replies(Math.Min(answered, replies.Length - 1))
                answered += 1
                If reply IsNot Nothing Then Device.Write(reply)
                at = received.IndexOf(command, StringComparison.Ordinal)
            End While
        End While
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ScaleCommunication.StopReadingScaleData()
        Stopped = True
        Answering.Join(1000)
        Device.Close()
        If Not Socat.HasExited Then Socat.Kill()
        Socat.WaitForExit()
        Directory.Delete(Folder, True)
    End Sub
End Class
