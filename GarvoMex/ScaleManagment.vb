' Registers scales and reads a weight from the shared scale connection, either by polling it or by
' asking the user. AddScale wraps a Scale built from a type name in a ScaleCommunication set to a
' port and the configured capacity, then stores it. Both read functions poll
' ScaleCommunication.Weight every 100 ms until it turns positive or time runs out, optionally
' showing a cancellable blackout message. When the scale is disconnected, they use a modal
' manual-entry prompt kept in WeightPrompt instead.
Imports System.IO.Ports
Imports System.Threading

Public Class ScaleManagment

    ''' <summary>
    ''' Each AddScale call appends one entry, and nothing checks whether that port or type is
    ''' already present.
    ''' </summary>
    Private Scales As New List(Of ScaleCommunication)


    Public Function AddScale(ByVal ScaleType As String, ByVal PortNumber As Integer) As String
        ' Enum.Parse matches a member name, so an unknown name throws here before anything is
        ' added.
        Dim ScaleTypeToSet As Scale.ScaleTypes = [Enum].Parse(GetType(Scale.ScaleTypes), ScaleType)
        Dim ScaleToAdd As New Scale(ScaleTypeToSet, 1)
        Dim CoreScale As New ScaleCommunication
        ' The capacity comes from the ScaleCapacity app setting through CDec, so a missing or
        ' non-numeric setting throws.
        CoreScale.SetHardwareSettings(ScaleToAdd, PortNumber, CDec(APP_Config.getAppSetting("ScaleCapacity")))

        Scales.Add(CoreScale)
        Return ScaleToAdd.ScaleID
    End Function

    ''' <summary>
    ''' The threshold counts 100 ms loop passes, so the default of 300 allows about 30 seconds. The
    ''' function returns 0 or less when no positive weight arrives in time.
    ''' </summary>
    Public Shared Function ReadScaleWeight(ByRef Scale As ScaleCommunication, ByVal UseBlackout As Boolean, Optional ByVal sleepThreshholdInDeciSeconds As Integer = 300) As Decimal
        Dim result As Decimal = 0
        Dim blackoutID As IntPtr
        Dim sleepCounter As Integer = 0
        Try
            If (ScaleCommunication.IsConnected) Then
                ' A non-numeric reading leaves result unchanged, so the loop keeps waiting.
                If IsNumeric(ScaleCommunication.Weight) Then result = CDec(ScaleCommunication.Weight)
                While result <= 0
                    sleepCounter += 1
                    If sleepCounter > sleepThreshholdInDeciSeconds Then Exit While

                    ' The blackout appears only after about one second of waiting. A quick
                    ' positive reading never shows it, and blackoutID then keeps its default
                    ' value.
                    If sleepCounter = 10 Then
                        If UseBlackout Then blackoutID = Display.Blackout.POSShow(POShandle, 4, 0, "GarvoMex", "Place weight on the scale")
                    End If
                    If sleepCounter Mod 10 = 0 Then 'This is because each iteration in the loop is 1 decisecond
                        If UseBlackout Then
                            ' Setting the counter to the threshold makes the next pass push it
                            ' past the limit and leave the loop.
                            If Display.Blackout.CheckForCancel(blackoutID) Then sleepCounter = sleepThreshholdInDeciSeconds
                            ' Example with the default of 300: at counter 20 this shows 300/10 -
                            ' 20/10 = 28 seconds.
                            Display.Blackout.UpdateInfoTag(blackoutID, $"Place weight on the scale. Automatically cancelled in {sleepThreshholdInDeciSeconds / 10 - (sleepCounter / 10)} seconds")
                        End If
                    End If


                    WriteLog("ReceiptItemCountChanged(): Waiting for stable weight...", POSLoggerSeverity.Info)
                    ' Pumping messages keeps the form responsive while the loop waits, which is
                    ' what lets the blackout register a cancel.
                    Application.DoEvents()
                    Thread.Sleep(100)

                    If IsNumeric(ScaleCommunication.Weight) Then result = CDec(ScaleCommunication.Weight)
                End While
            Else
                ' The prompt is reused if it is still alive and recreated otherwise. Because it is
                ' disposed below, the next disconnected read normally builds a new one.
                If (WeightPrompt Is Nothing) OrElse (WeightPrompt.IsDisposed) Then
                    WeightPrompt = New frmWeightPrompt("Scale is disconnected. Manually Enter weight", "Enter Weight", True)
                Else
                    WeightPrompt.SetCaption("Scale is disconnected. Manually Enter weight", "Enter Weight", True)
                End If

                ' If the prompt is already on screen, no second dialog opens and result stays 0.
                If Not WeightPrompt.Visible Then
                    WeightPrompt.ShowDialog()
                    result = WeightPrompt.UserResponse
                    WeightPrompt.Close()
                    WeightPrompt.Dispose()
                End If
            End If
            If UseBlackout Then Display.Blackout.Dispose(blackoutID, POShandle)
        Catch ex As Exception
            ' After any exception is logged, the weight reached so far is still returned, 0 if
            ' none was read.
            WriteErrorLog(Now.ToString() & " --- ScaleManagment.ReadScaleWeight() --- " & ex.Message)
            If UseBlackout Then Display.Blackout.Dispose(blackoutID, POShandle)
        End Try
        Return result


    End Function
    ''' <summary>
    ''' Takes the same steps as ReadScaleWeight, using the same shared connection state and
    ''' WeightPrompt fallback, but takes no scale argument.
    ''' </summary>
    Public Shared Function ReadSharedScaleWeight(ByVal UseBlackout As Boolean, Optional ByVal sleepThreshholdInDeciSeconds As Integer = 300) As Decimal
        Dim result As Decimal = 0
        Dim blackoutID As IntPtr
        Dim sleepCounter As Integer = 0
        Try
            If (ScaleCommunication.IsConnected) Then
                If IsNumeric(ScaleCommunication.Weight) Then result = CDec(ScaleCommunication.Weight)
                While result <= 0
                    sleepCounter += 1
                    If sleepCounter > sleepThreshholdInDeciSeconds Then Exit While

                    If sleepCounter = 10 Then
                        If UseBlackout Then blackoutID = Display.Blackout.POSShow(POShandle, 4, 0, "GarvoMex", "Place weight on the scale")
                    End If
                    If sleepCounter Mod 10 = 0 Then 'This is because each iteration in the loop is 1 decisecond
                        If UseBlackout Then
                            If Display.Blackout.CheckForCancel(blackoutID) Then sleepCounter = sleepThreshholdInDeciSeconds
                            Display.Blackout.UpdateInfoTag(blackoutID, $"Place weight on the scale. Automatically cancelled in {sleepThreshholdInDeciSeconds / 10 - (sleepCounter / 10)} seconds")
                        End If
                    End If


                    WriteLog("ReceiptItemCountChanged(): Waiting for stable weight...", POSLoggerSeverity.Info)
                    Application.DoEvents()
                    Thread.Sleep(100)

                    If IsNumeric(ScaleCommunication.Weight) Then result = CDec(ScaleCommunication.Weight)
                End While
            Else
                If (WeightPrompt Is Nothing) OrElse (WeightPrompt.IsDisposed) Then
                    WeightPrompt = New frmWeightPrompt("Scale is disconnected. Manually Enter weight", "Enter Weight", True)
                Else
                    WeightPrompt.SetCaption("Scale is disconnected. Manually Enter weight", "Enter Weight", True)
                End If

                If Not WeightPrompt.Visible Then
                    WeightPrompt.ShowDialog()
                    result = WeightPrompt.UserResponse
                    WeightPrompt.Close()
                    WeightPrompt.Dispose()
                End If
            End If
            If UseBlackout Then Display.Blackout.Dispose(blackoutID, POShandle)
        Catch ex As Exception
            WriteErrorLog(Now.ToString() & " --- ScaleManagment.ReadScaleWeight() --- " & ex.Message)
            If UseBlackout Then Display.Blackout.Dispose(blackoutID, POShandle)
        End Try
        Return result


    End Function
End Class
