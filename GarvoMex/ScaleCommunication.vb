Imports System.Globalization
Imports System.IO.Ports
Imports System.Text.RegularExpressions
Imports System.Threading

''' <summary>
''' Reads the serial scale. There is one scale per process, so the port, the polling thread and the
''' last reading are Shared; instances exist only for ScaleManagment's list. A background thread
''' writes the scale's ReadCommand, reads the reply up to its TermChars within the ScaleTimeoutValue
''' setting (ms) and matches it against the scale's RegEx; Mono's SerialPort raises no DataReceived,
''' so everything is read with timeouts. The events are raised on the thread that started reading.
''' </summary>
Public Class ScaleCommunication

    ''' <summary>
    ''' A barcode that a scanner-scale read (the reply's LABEL group).
    ''' </summary>
    Public Class BarcodeScannedArgs
        Inherits EventArgs
        Public Barcode As String

        Public Sub New(ByVal barcode As String)
            Me.Barcode = barcode
        End Sub
    End Class

    Public Shared Event WeightReceivedFromScale(ByVal sender As Object, ByVal e As EventArgs)
    Public Shared Event ScaleStoppedResponding(ByVal sender As Object, ByVal e As EventArgs)
    Public Shared Event BarcodeScanned(ByVal sender As Object, ByVal e As BarcodeScannedArgs)

    Public Shared ScaleDisplay As frmScaleDisplay
    ''' <summary>
    ''' The numeric weight of the last stable reading, "0" at zero, and non-numeric text while the
    ''' scale is in motion, over capacity or not answering.
    ''' </summary>
    Public Shared Weight As String = String.Empty
    Public Shared UoM As String = String.Empty

    Private Const PollInterval As Integer = 200
    Private Shared ReadOnly Latin1 As Text.Encoding = Text.Encoding.GetEncoding(28591)
    Private Shared ReadOnly Stopping As New ManualResetEvent(False)
    Private Shared _scale As Scale
    Private Shared _portName As String
    Private Shared _capacity As Decimal
    Private Shared _timeout As Integer
    Private Shared _defaultUoM As String
    Private Shared _port As SerialPort
    Private Shared _received As String = String.Empty
    Private Shared _reader As Thread
    Private Shared _context As SynchronizationContext
    Private Shared _isConnected As Boolean
    Private Shared _silenceReported As Boolean
    Private Shared _lastError As String

    ''' <summary>
    ''' True while the port is open and the scale answers.
    ''' </summary>
    Public Shared ReadOnly Property IsConnected As Boolean
        Get
            Return _isConnected
        End Get
    End Property

    ''' <summary>
    ''' The port is a port name or device path, or a number n for COMn. The capacity may be empty
    ''' (no limit). A change while reading takes effect at the next poll.
    ''' </summary>
    Public Shared Sub SetHardwareSettings(ByVal scale As Scale, ByVal port As String, ByVal capacity As String)
        If IsNumeric(port) Then port = "COM" & CInt(port)
        _portName = port
        If Not Decimal.TryParse(capacity, _capacity) Then _capacity = 0
        _scale = scale
    End Sub

    ''' <summary>
    ''' Creates the weight window (KeepPosInFocus is its argument) and starts polling the scale on a
    ''' background thread, unless it is polling already.
    ''' </summary>
    Public Shared Sub StartReadingScaleData(ByVal KeepPosInFocus As Boolean)
        Dim context As SynchronizationContext = SynchronizationContext.Current
        Try
            If ScaleDisplay Is Nothing OrElse ScaleDisplay.IsDisposed Then ScaleDisplay = New frmScaleDisplay(KeepPosInFocus)
        Catch ex As Exception
            WriteErrorLog(Now.ToString & " --- ScaleCommunication.StartReadingScaleData() --- " & ex.Message)
        End Try
        ' Making a form gives a thread with no context a Windows Forms one, which runs nothing posted
        ' to it unless the thread runs a message loop: such a thread gets the events from the reader.
        If context Is Nothing Then SynchronizationContext.SetSynchronizationContext(Nothing)
        If _reader IsNot Nothing AndAlso _reader.IsAlive Then Exit Sub

        If Not Integer.TryParse(getAppSetting("ScaleTimeoutValue"), _timeout) OrElse _timeout <= 0 Then _timeout = 500
        _defaultUoM = getAppSetting("ScaleUOM")
        _context = context
        _silenceReported = False
        _lastError = Nothing
        Stopping.Reset()
        _reader = New Thread(AddressOf ReadScale)
        _reader.IsBackground = True
        _reader.Name = "ScaleCommunication"
        _reader.Start()
    End Sub

    ''' <summary>
    ''' Stops polling, closes the port and clears the reading. The weight window stays.
    ''' </summary>
    Public Shared Sub StopReadingScaleData()
        Stopping.Set()
        If _reader IsNot Nothing Then _reader.Join(_timeout + 2000)
        _reader = Nothing
        ClosePort()
        _isConnected = False
        Weight = String.Empty
        UoM = String.Empty
    End Sub

    Private Shared Sub ReadScale()
        Dim settings As Scale = Nothing
        Dim pattern As Regex = Nothing
        Do
            Dim answered As Boolean = False
            Try
                If _scale Is Nothing OrElse _scale.BaudRate = 0 Then Throw New InvalidOperationException("No scale is set")
                If settings IsNot _scale Then
                    ClosePort()
                    settings = _scale
                    pattern = New Regex(settings.RegEx)
                End If
                If _port Is Nothing Then OpenPort(settings)
                answered = Poll(settings, pattern)
                ' Opened again at the next poll, which finds a scale that was plugged in again.
                If Not answered Then ClosePort()
            Catch ex As Exception
                ' Logged once until it changes: a missing port fails every poll.
                If ex.Message <> _lastError Then WriteErrorLog(Now.ToString & " --- ScaleCommunication.ReadScale() --- " & ex.Message)
                _lastError = ex.Message
                ClosePort()
            End Try

            If answered Then
                If Not _isConnected Then _lastError = Nothing
                _isConnected = True
                _silenceReported = False
                Raise(Sub() RaiseEvent WeightReceivedFromScale(Nothing, EventArgs.Empty))
            ElseIf _isConnected OrElse Not _silenceReported Then
                _isConnected = False
                _silenceReported = True
                Weight = "No Scale"
                WriteLog("ScaleCommunication.ReadScale(): the scale on " & _portName & " does not answer", POSLoggerSeverity.Warning)
                Raise(Sub() RaiseEvent ScaleStoppedResponding(Nothing, EventArgs.Empty))
            End If
        Loop Until Stopping.WaitOne(PollInterval)
        ClosePort()
    End Sub

    Private Shared Sub OpenPort(ByVal settings As Scale)
        Dim port As New SerialPort(_portName, settings.BaudRate, settings.Parity, settings.DataBits, settings.StopBits)
        port.Encoding = Latin1
        port.WriteTimeout = _timeout
        port.Open()
        _received = String.Empty
        _port = port
    End Sub

    Private Shared Sub ClosePort()
        Dim port As SerialPort = _port
        _port = Nothing
        If port Is Nothing Then Exit Sub
        Try
            port.Close()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Takes what came in since the last poll (labels that a scanner-scale sends unasked, a late
    ''' reply), then asks for the weight. True when a reply came within the timeout.
    ''' </summary>
    Private Shared Function Poll(ByVal settings As Scale, ByVal pattern As Regex) As Boolean
        Dim message As String = NextMessage(settings, Now)
        While message IsNot Nothing
            TakeMessage(message, pattern)
            message = NextMessage(settings, Now)
        End While

        _port.Write(settings.ReadCommand)
        Dim deadline As Date = Now.AddMilliseconds(_timeout)
        Do
            message = NextMessage(settings, deadline)
            If message Is Nothing Then Return False
        Loop While TakeMessage(message, pattern)
        Return True
    End Function

    ''' <summary>
    ''' The next message up to and with the TermChars, or Nothing when none is complete by the
    ''' deadline.
    ''' </summary>
    Private Shared Function NextMessage(ByVal settings As Scale, ByVal deadline As Date) As String
        Dim buffer(255) As Byte
        Do
            Dim ending As Integer = _received.IndexOf(settings.TermChars, StringComparison.Ordinal)
            If ending >= 0 Then
                Dim message As String = _received.Substring(0, ending + settings.TermChars.Length)
                _received = _received.Substring(message.Length)
                Return message
            End If

            Dim wait As Integer = CInt((deadline - Now).TotalMilliseconds)
            If wait <= 0 AndAlso _port.BytesToRead = 0 Then Return Nothing
            _port.ReadTimeout = Math.Max(wait, 1)
            Dim count As Integer
            Try
                count = _port.Read(buffer, 0, buffer.Length)
            Catch ex As TimeoutException
                Return Nothing
            End Try
            ' Nothing read within the timeout means the line hung up.
            If count = 0 Then Throw New IO.IOException(_portName & " hung up")
            _received &= Latin1.GetString(buffer, 0, count)
            ' Noise with no TermChars is not kept.
            If _received.Length > 1024 Then _received = _received.Substring(_received.Length - 256)
        Loop
    End Function

    ''' <summary>
    ''' Sets Weight and UoM from a weight reply, or raises BarcodeScanned for a label. True for a
    ''' label, which is not the answer to the read command.
    ''' </summary>
    Private Shared Function TakeMessage(ByVal message As String, ByVal pattern As Regex) As Boolean
        Dim reply As Match = pattern.Match(message)
        If Not reply.Success Then
            ' Logged once until it changes, like the errors in ReadScale.
            If "Reply not recognized: " & message <> _lastError Then WriteLog("ScaleCommunication.TakeMessage(): reply not recognized: " & message, POSLoggerSeverity.Warning)
            _lastError = "Reply not recognized: " & message
            ' No reading: the callers wait for the next one rather than take the last.
            Weight = String.Empty
            Return False
        End If

        If reply.Groups("LABEL").Success Then
            Dim barcode As String = reply.Groups("LABEL").Value.TrimEnd(vbCr, vbLf, ChrW(3))
            Raise(Sub() RaiseEvent BarcodeScanned(Nothing, New BarcodeScannedArgs(barcode)))
            Return True
        End If

        Dim reading As String
        Dim value As Decimal
        If reply.Groups("ZERO").Success Then
            reading = "0"
        ElseIf reply.Groups("UNSTABLE").Length > 0 Then
            ' Some patterns let UNSTABLE match nothing, which is a stable reading.
            reading = "Motion"
        ElseIf reply.Groups("WEIGHT100").Success Then
            reading = CStr(Decimal.Parse(reply.Groups("WEIGHT100").Value, CultureInfo.InvariantCulture) / 100)
        ElseIf reply.Groups("WEIGHT").Success Then
            If Decimal.TryParse(reply.Groups("WEIGHT").Value, NumberStyles.Number, CultureInfo.InvariantCulture, value) Then
                reading = CStr(value)
            Else
                reading = reply.Groups("WEIGHT").Value.Trim
            End If
        Else
            Return False
        End If
        If _capacity > 0 AndAlso IsNumeric(reading) AndAlso CDec(reading) > _capacity Then reading = "Over Capacity"

        If reply.Groups("UOM").Success Then UoM = reply.Groups("UOM").Value.Trim Else UoM = _defaultUoM
        Weight = reading
        Return False
    End Function

    ''' <summary>
    ''' Runs raiser on the thread that started reading (posted to its SynchronizationContext), or on
    ''' this one when that thread had none. A handler's error is logged.
    ''' </summary>
    Private Shared Sub Raise(ByVal raiser As Action)
        Dim raiseSafely As SendOrPostCallback = Sub(state)
                                                     Try
                                                         raiser()
                                                     Catch ex As Exception
                                                         WriteErrorLog(Now.ToString & " --- ScaleCommunication.Raise() --- " & ex.Message)
                                                     End Try
                                                 End Sub
        Dim context As SynchronizationContext = _context
        If context Is Nothing Then raiseSafely(Nothing) Else context.Post(raiseSafely, Nothing)
    End Sub

End Class
