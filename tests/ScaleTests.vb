''' <summary>
''' ScaleCommunication reading a scale's replies over a pty pair, and ScaleManagment's shared read
''' (job 13) with the scale and, with none connected, with the manual weight prompt.
''' </summary>
Public Class ScaleTests
    Inherits FreshConfig

    Private Const Stx As String = ChrW(2)

    Public Sub New()
        Apply("ScaleTimeoutValue=300;ScaleUOM=lb")
    End Sub

    ''' <summary>CAS: five digits of hundredths, ?P at zero, ? and a status in motion; ESA: weight and unit.</summary>
    <Theory>
    <InlineData(Scale.ScaleTypes.CAS_PD_Series_Type_2, "W", "", Stx & "01234" & vbCr, "12.34", "lb")>
    <InlineData(Scale.ScaleTypes.CAS_PD_Series_Type_2, "W", "", Stx & "?P" & vbCr, "0", "lb")>
    <InlineData(Scale.ScaleTypes.CAS_PD_Series_Type_2, "W", "", Stx & "?A" & vbCr, "Motion", "lb")>
    <InlineData(Scale.ScaleTypes.CAS_PD_Series_Type_2, "W", "10", Stx & "01234" & vbCr, "Over Capacity", "lb")>
    <InlineData(Scale.ScaleTypes.SalterBrecknell_ESA_Series, "Q" & vbCrLf, "", "ST,GS,+   1.25kg" & vbCrLf, "1.25", "kg")>
    Public Sub ReadsEachReply(type As Scale.ScaleTypes, command As String, capacity As String, reply As String, weight As String, uom As String)
        Using Reading(type, capacity, command, reply)
            Assert.True(WaitFor(Function() ScaleCommunication.IsConnected))
            Assert.Equal(weight, ScaleCommunication.Weight)
            Assert.Equal(uom, ScaleCommunication.UoM)
        End Using
    End Sub

    ''' <summary>A scanner-scale's label comes before the weight reply: it is raised, and the reply after it still read.</summary>
    <Fact>
    Public Sub ScannerScaleLabelIsRaisedAndTheReplyAfterItRead()
        Dim barcode As String = Nothing
        Dim scanned As ScaleCommunication.BarcodeScannedEventHandler = Sub(sender, e) barcode = e.Barcode
        AddHandler ScaleCommunication.BarcodeScanned, scanned
        Try
            Using Reading(Scale.ScaleTypes.Magellan_8500_Series, "", "S14" & vbCr, "S08A012345678905" & vbCr & "S1440125" & vbCr, "S1440125" & vbCr)
                Assert.True(WaitFor(Function() barcode IsNot Nothing AndAlso ScaleCommunication.IsConnected))
                Assert.Equal("012345678905", barcode)
                Assert.Equal("1.25", ScaleCommunication.Weight)
            End Using
        Finally
            RemoveHandler ScaleCommunication.BarcodeScanned, scanned
        End Try
    End Sub

    ''' <summary>A scale that answered and then falls silent is reported once, as not connected.</summary>
    <Fact>
    Public Sub ScaleThatStopsAnsweringIsReportedOnce()
        Dim reports As Integer = 0
        Dim stopped As ScaleCommunication.ScaleStoppedRespondingEventHandler = Sub(sender, e) Threading.Interlocked.Increment(reports)
        AddHandler ScaleCommunication.ScaleStoppedResponding, stopped
        Try
            Using Reading(Scale.ScaleTypes.CAS_PD_Series_Type_2, "", "W", Stx & "01234" & vbCr, Nothing)
                Assert.True(WaitFor(Function() ScaleCommunication.IsConnected))
                Assert.True(WaitFor(Function() reports > 0))
                ' Three more polls that get no answer.
                Threading.Thread.Sleep(1500)
                Assert.Equal(1, reports)
                Assert.False(ScaleCommunication.IsConnected)
                Assert.Equal("No Scale", ScaleCommunication.Weight)
            End Using
        Finally
            RemoveHandler ScaleCommunication.ScaleStoppedResponding, stopped
        End Try
    End Sub

    ''' <summary>Job 13: the shared read waits while the connected scale is in motion and returns its stable weight.</summary>
    <Fact>
    Public Sub SharedReadWaitsThroughMotionForTheStableWeight()
        ' About a second of motion, then the stable weight.
        Dim replies As String() = Enumerable.Repeat(Stx & "?A" & vbCr, 5).Concat({Stx & "01234" & vbCr}).ToArray()
        Using Reading(Scale.ScaleTypes.CAS_PD_Series_Type_2, "", "W", replies)
            Assert.True(WaitFor(Function() ScaleCommunication.IsConnected))
            Assert.Equal("Motion", ScaleCommunication.Weight)

            Assert.Equal(12.34D, ScaleManagment.ReadSharedScaleWeight(False, 50))
        End Using
    End Sub

    ''' <summary>With no scale the prompt refuses text that is no number and returns the weight typed.</summary>
    <Fact>
    Public Sub WithNoScaleTheTypedWeightIsReturned()
        ScaleCommunication.StopReadingScaleData()
        Dim ticks As Integer = 0
        Dim typed As New List(Of String)
        Using typing As New Timer With {.Interval = 100}
            AddHandler typing.Tick, Sub()
                                        ticks += 1
                                        Dim prompt As frmWeightPrompt = APP_Globals.WeightPrompt
                                        If prompt Is Nothing OrElse Not prompt.Visible Then Exit Sub
                                        ' Never left hanging: after three seconds the prompt is closed unanswered.
                                        If ticks > 30 Then prompt.DialogResult = DialogResult.Cancel : Exit Sub
                                        Dim entry As String = If(typed.Count = 0, "abc", "7.5")
                                        If typed.Contains(entry) Then Exit Sub
                                        typed.Add(entry)
                                        prompt.txtResponse.Text = entry
                                        prompt.btnOK.PerformClick()
                                    End Sub
            typing.Start()

            Assert.Equal(7.5D, ScaleManagment.ReadSharedScaleWeight(False))
        End Using
        Assert.Equal({"abc", "7.5"}, typed)
    End Sub

    ''' <summary>A fake scale of that type that ScaleCommunication reads.</summary>
    Private Shared Function Reading(type As Scale.ScaleTypes, capacity As String, command As String, ParamArray replies() As String) As FakeScale
        Dim scale As New FakeScale(command, replies)
        ScaleCommunication.SetHardwareSettings(New Scale(type), scale.Port, capacity)
        ScaleCommunication.StartReadingScaleData(True)
        Return scale
    End Function

    Private Shared Function WaitFor(condition As Func(Of Boolean)) As Boolean
        Dim deadline As Date = Now.AddSeconds(3)
        While Not condition() AndAlso Now < deadline
            Threading.Thread.Sleep(20)
        End While
        Return condition()
    End Function

End Class
