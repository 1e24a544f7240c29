' STAND-IN: the serial scale that the add-on reads (a device, which is not rebuilt here). It opens
' the device end of a pty pair made by socat and answers the read command of the default scale type,
' CAS_PD_Series_Type_2, or, started as Magellan_8500_Series, of that scanner-scale, with the weight
' it is given; the add-on's ScaleCommunication opens the other end as its serial port.
'
'   mono ScaleDevice.exe [scale type] [device port] [feed file]
'   (defaults: CAS_PD_Series_Type_2 /tmp/scale-dev /tmp/scale-weight; run it with MONO_CONFIG set
'   to the config that mono-serial-config.sh writes, or Mono's SerialPort cannot open a pty)
'
' The feed file is read again whenever it is written; each of its lines is one of:
'   1.25                  a stable weight (0 reads as zero)
'   motion                the scale is in motion until the next weight
'   label 012345678905    Magellan only: sends that barcode once, as the scanner-scale's label
'                         message (not a label that the file already held when the device started)
Module ScaleDevice

    Private Port As SerialPort
    Private Magellan As Boolean
    Private Weight As Decimal
    Private InMotion As Boolean
    Private LastFeed As String = String.Empty

    Function Main(ByVal args() As String) As Integer
        Dim scaleType As String = If(args.Length > 0, args(0), "CAS_PD_Series_Type_2")
        Dim portName As String = If(args.Length > 1, args(1), "/tmp/scale-dev")
        Dim feed As String = If(args.Length > 2, args(2), "/tmp/scale-weight")
        Magellan = (scaleType = "Magellan_8500_Series")
        If Not Magellan AndAlso scaleType <> "CAS_PD_Series_Type_2" Then
            Console.Error.WriteLine("ScaleDevice: scale type must be CAS_PD_Series_Type_2 or Magellan_8500_Series")
            Return 2
        End If

        ' The serial settings of the two types; a pty passes the bytes whatever they are.
        Port = New SerialPort(portName, 9600, If(Magellan, Parity.Odd, Parity.Even), 7, StopBits.One)
        Port.Encoding = Text.Encoding.GetEncoding(28591)
        Port.ReadTimeout = 100
        Port.Open()
        ' CAS: "W" with no terminator. Magellan: "S14" and CR.
        Dim command As String = If(Magellan, "S14" & vbCr, "W")
        Console.WriteLine("ScaleDevice: {0} on {1}, weights from {2}", scaleType, portName, feed)

        Dim buffer(255) As Byte
        Dim received As String = String.Empty
        Do
            TakeFeed(feed)
            Try
                Dim count As Integer = Port.Read(buffer, 0, buffer.Length)
                ' Nothing read without a timeout: the other end of the pair is gone.
                If count = 0 Then Exit Do
                received &= Port.Encoding.GetString(buffer, 0, count)
            Catch ex As TimeoutException
            End Try

            Dim at As Integer = received.IndexOf(command)
            While at >= 0
                received = received.Substring(at + command.Length)
                Port.Write(WeightReply())
                at = received.IndexOf(command)
            End While
            If received.Length > 64 Then received = received.Substring(received.Length - command.Length)
        Loop
        Console.WriteLine("ScaleDevice: the line closed")
        Return 0
    End Function

    ''' <summary>
    ''' CAS: STX, then "?P" at zero, "?" and a status character in motion, else five digits of
    ''' hundredths; then CR. Magellan: "S141" in motion, else "S144" and four digits of hundredths;
    ''' then CR.
    ''' </summary>
    Private Function WeightReply() As String
        Dim hundredths As Integer = CInt(Math.Round(Weight * 100))
        If Magellan Then
            If InMotion Then Return "S141" & vbCr
            Return "S144" & Math.Min(hundredths, 9999).ToString("0000") & vbCr
        End If
        If InMotion Then Return Chr(2) & "?A" & vbCr
        If hundredths = 0 Then Return Chr(2) & "?P" & vbCr
        Return Chr(2) & Math.Min(hundredths, 99999).ToString("00000") & vbCr
    End Function

    Private Sub TakeFeed(ByVal feed As String)
        If Not File.Exists(feed) Then Exit Sub
        Dim text As String = File.ReadAllText(feed)
        Dim stamp As String = File.GetLastWriteTimeUtc(feed).Ticks & vbLf & text
        If stamp = LastFeed Then Exit Sub
        ' The file as it was at the start gives the weight; its labels were sent before.
        Dim sendLabels As Boolean = (LastFeed.Length > 0)
        LastFeed = stamp

        For Each line As String In text.Split(vbLf.ToCharArray, StringSplitOptions.RemoveEmptyEntries)
            line = line.Trim
            Dim given As Decimal
            If line = "motion" Then
                InMotion = True
                Console.WriteLine("ScaleDevice: in motion")
            ElseIf line.StartsWith("label ") AndAlso Magellan Then
                ' S08, a symbology letter (A), the code and CR, sent unasked as the scanner reads it.
                If sendLabels Then Port.Write("S08A" & line.Substring(6).Trim & vbCr)
                Console.WriteLine("ScaleDevice: label {0}{1}", line.Substring(6).Trim, If(sendLabels, "", " (not sent: given before the start)"))
            ElseIf Decimal.TryParse(line, Globalization.NumberStyles.Number, Globalization.CultureInfo.InvariantCulture, given) AndAlso given >= 0 Then
                Weight = given
                InMotion = False
                Console.WriteLine("ScaleDevice: weight {0}", Weight)
            ElseIf line.Length > 0 Then
                Console.WriteLine("ScaleDevice: line not understood: {0}", line)
            End If
        Next
    End Sub

End Module
