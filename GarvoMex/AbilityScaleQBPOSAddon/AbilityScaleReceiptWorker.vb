' Adds scale weighing to the host's receipt-editing screen. When the integrated-scale license is
' valid and settings enable random weight or the scale, the constructor subscribes to
' sales-receipt changes, attaches handlers to the shared ScaleCommunication events and starts a
' 250 ms timer that manages the scale display window's z-order. Each receipt change goes to
' ReceiptItemCountChanged, which caches the receipt, can wait and prompt for Origin/Destination,
' and then fills a surcharge price, a truck-scale line or a scale weight into the selected line. A
' scanned random-weight barcode adds an item and pushes its parsed data into a subject, which
' pairs it with the next receipt change so UpdateQuantity can set quantities and prices. Dispose
' undoes this wiring under the same setting checks and raises a flag that stops any pending delay
' thread.
Imports System.ComponentModel.Composition
Imports Intuit.RSG.AddonContracts
Imports Intuit.RSG.AddonContracts.Host
Imports System.Reactive.Linq
Imports System.Reactive.Subjects


Namespace AbilityScaleQBPOSAddon
    ''' <summary>
    ''' The export lets the composition container give this class to the host as an IAddon, and the
    ''' metadata ties it to the receipt-editing area.
    ''' </summary>
    <AddonMetadata(Area:=POSArea.EditReceipt)> _
    <Export(GetType(IAddon))> _
    Public Class AbilityScaleReceiptWorker
        Implements IAddon


        ''' <summary>
        ''' Import fields are filled by the composition container after construction, so this field
        ''' is still Nothing inside the constructor, which uses its own service parameter instead.
        ''' </summary>
        <Import()> _
        Private _service As IPOSService
        Private _logger As IPOSLogger
        ''' <summary>
        ''' This worker's number, copied from RWCount at construction and used only to tag log
        ''' lines.
        ''' </summary>
        Private myRWID As Integer
        ''' <summary>
        ''' Created only when EnableScale is set, and Dispose releases it under that same setting.
        ''' </summary>
        Private ReadOnly _WhenTenderChanged As IDisposable
        Private ReadOnly _WhenSalesReceiptChanged As IDisposable
        ''' <summary>
        ''' Set by Dispose and polled every 300 ms by the Origin/Destination delay thread, which
        ''' then exits without prompting.
        ''' </summary>
        Private ThisIsDisposed As Boolean
        ''' <summary>
        ''' Start of the SoConversionDelay window: the delay thread waits until that many seconds
        ''' have passed since construction, not since the change event.
        ''' </summary>
        Private ReceiptWorkerTimeCreated As DateTime
        Private tmrShowScaleWindow As System.Windows.Forms.Timer
        ''' <summary>
        ''' Set after a weight is written to a line, so a later pass on a line already marked "*W"
        ''' can reset it for re-weighing.
        ''' </summary>
        Private ItemAltered As Boolean
        Private windowClosed As Boolean
        Private checkInProgress As Boolean
        ''' <summary>
        ''' Re-entrancy guard for the weighing branch. It is set before the scale read and the tare
        ''' dialogs, and cleared on both the normal path and the error path.
        ''' </summary>
        Private itemNeedsWeight As Boolean
        Private OriginDestinationSODelay As System.Threading.Tasks.Task
        Private OriginDestinationCancellationToken As System.Threading.CancellationTokenSource
        ''' <summary>
        ''' BarcodeScanned pushes parsed random-weight data here, and the pipeline built in the
        ''' constructor pairs each item with the next sales-receipt change.
        ''' </summary>
        Private ReadOnly _whenScanHandled As New Subject(Of ScannedItemInfo)()
        Private ReadOnly _subscription As IDisposable

        <ImportingConstructor()> _
        Public Sub New(ByVal service As IPOSService)
            ' The logger is registered before the first WriteLog call below.
            SetPOSLogger(service.GetLogger(Me.GetType()))

            ' RWCount counts every worker ever built and supplies myRWID. RWCurrent counts the
            ' live workers and is decremented in Dispose, and the "no weight" message is shown
            ' only while it is above zero.
            RWCount += 1
            RWCurrent += 1
            myRWID = RWCount
            WriteLog(String.Format("RWID({0}) ReceiptWorker Entered", myRWID), POSLoggerSeverity.Debug)

            ' With an invalid license nothing is subscribed or started. Dispose tests the same
            ' flag, so it never touches the fields left as Nothing here.
            If IntegratedScaleLicenseIsValid Then
                Try
                    ReceiptWorkerTimeCreated = Now
                    'Check if Random Weight is enabled or Scale is enabled to create 
                    If CBool(getAppSetting("EnableRandomWeight")) Or CBool(getAppSetting("EnableScale")) Then
                        ' This subscription is made if either setting is on. With
                        ' EnableRandomWeight alone, the handler still refreshes
                        ' CachedReceiptEntity, but its scale branch is skipped.
                        _WhenSalesReceiptChanged = service.WhenDocumentChanged.Where(Function(x) x.SchemaType = POSSchemaType.SalesReceipt).Subscribe(AddressOf ReceiptItemCountChanged)

                    End If

                    If getAppSetting("EnableScale") Then
                        ' DistinctUntilChanged passes the first event and then only events whose
                        ' Tender string differs from the previous one. For example, tenders "",
                        ' "", "Cash" call the handler for the first "" and for "Cash".
                        _WhenTenderChanged = service.WhenDocumentChanged.Where(Function(x) x.SchemaType = POSSchemaType.SalesReceipt).DistinctUntilChanged(Function(x) x.GetFieldValue(Of String)("Tender")).Subscribe(AddressOf ReceiptTenderChanged)


                        ' An unrecognised ScaleType name makes Enum.Parse throw. The catch below
                        ' then logs it, and the timer and scan pipeline are not created.
                        Dim scaletype As Scale.ScaleTypes = [Enum].Parse(GetType(Scale.ScaleTypes), getAppSetting("ScaleType"))

                        ' The hardware settings and the three handlers are attached only while the
                        ' shared connection is down. Dispose removes the same three handlers.
                        If ScaleCommunication.IsConnected = False Then
                            ScaleCommunication.SetHardwareSettings(New Scale(scaletype, ""), getAppSetting("SerialPort"), getAppSetting("ScaleCapacity"))
                            AddHandler ScaleCommunication.WeightReceivedFromScale, AddressOf UpdateDisplayedWeight
                            AddHandler ScaleCommunication.ScaleStoppedResponding, AddressOf ScaleStoppedResponding
                            AddHandler ScaleCommunication.BarcodeScanned, AddressOf BarcodeScanned
                        End If

                        ' Reading is started on every construction, whether or not the scale was
                        ' already connected.
                        ScaleCommunication.StartReadingScaleData(True)

                        CapturePOS()

                        ' A Windows Forms timer raises Tick on the UI thread's message loop, so
                        ' the window-handle checks in the handler run on that thread.
                        tmrShowScaleWindow = New System.Windows.Forms.Timer
                        AddHandler tmrShowScaleWindow.Tick, AddressOf tmrShowScaleWindow_Tick
                        tmrShowScaleWindow.Interval = 250
                        tmrShowScaleWindow.Enabled = True

                        Dim whenReceiptChanged As IObservable(Of IPOSEntity) = service.WhenDocumentChanged.Where(Function(x) x.SchemaType = POSSchemaType.SalesReceipt)
                        ' For each scan, SelectMany subscribes to only the next sales-receipt
                        ' change (Take(1)) and pairs it with the scan as a Tuple for
                        ' UpdateQuantity. Subscribe has no error handler, so an exception escaping
                        ' Do would end the pipeline; UpdateQuantity therefore catches its own
                        ' exceptions.
                        _subscription = _whenScanHandled.SelectMany(Function(ScanedInfo) whenReceiptChanged.Take(1), Function(ScanedInfo, entity) System.Tuple.Create(ScanedInfo, entity)).Do(AddressOf UpdateQuantity).Subscribe()
                    Else
                        If tmrShowScaleWindow IsNot Nothing Then
                            tmrShowScaleWindow.Enabled = False
                        End If

                    End If

                Catch ex As Exception
                    ' The error is only logged, so construction still completes and the host
                    ' receives a worker with whatever wiring succeeded before the failure.
                    WriteErrorLog("QBPOSAddon.EditReceiptState.Enter() --- " & ex.Message)
                End Try
            End If
        End Sub

        ''' <summary>
        ''' Subscriptions, the timer and the scale handlers are released under the same license,
        ''' EnableRandomWeight and EnableScale conditions that the constructor checked.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Decremented before any checks, matching the unconditional increment in the
            ' constructor.
            RWCurrent -= 1
            ' Set first so that a running delay thread sees it on its next 300 ms poll.
            ThisIsDisposed = True
            Try
                If IntegratedScaleLicenseIsValid Then
                    ' Made under EnableRandomWeight as well as under EnableScale.
                    If _WhenSalesReceiptChanged IsNot Nothing Then _WhenSalesReceiptChanged.Dispose()
                    If getAppSetting("EnableScale") Then


                        _WhenTenderChanged.Dispose()

                        ' The timer is stopped and its handler removed before it is disposed, so
                        ' no further tick reaches this worker.
                        tmrShowScaleWindow.Enabled = False
                        RemoveHandler tmrShowScaleWindow.Tick, AddressOf tmrShowScaleWindow_Tick
                        tmrShowScaleWindow.Dispose()


                        ' ScaleCommunication's events are referenced through the type, and while
                        ' subscribed they hold this worker. Removing the handlers stops scale
                        ' readings and scans from reaching a closed receipt and lets the worker be
                        ' collected.
                        RemoveHandler ScaleCommunication.WeightReceivedFromScale, AddressOf UpdateDisplayedWeight
                        RemoveHandler ScaleCommunication.ScaleStoppedResponding, AddressOf ScaleStoppedResponding
                        RemoveHandler ScaleCommunication.BarcodeScanned, AddressOf BarcodeScanned
                        ScaleCommunication.ScaleDisplay.HideWindow()
                        ScaleCommunication.StopReadingScaleData()
                        ' Ends the scan-to-quantity pipeline, which drops any scan still waiting
                        ' for its receipt change.
                        _subscription.Dispose()
                        WriteLog(String.Format("RWID({0}) ReceiptWorker_Dispose(): Killed ScaleDisplay", myRWID), POSLoggerSeverity.Debug)
                    End If
                End If
            Catch ex As Exception
                ' The failure is logged with a timestamp, and the "disposed" log line below is
                ' still written.
                WriteErrorLog(Now.ToString & " --- QBPOSAddon.EditReceiptState.Leave() --- " & ex.Message)
            End Try

            WriteLog(String.Format("RWID({0}) ReceiptWorker disposed", myRWID), POSLoggerSeverity.Debug)

            Console.WriteLine("Worker Disposed")

        End Sub

        ''' <summary>
        ''' Runs on the finalizer thread only after nothing references the worker, which requires
        ''' the shared-event handlers to have been removed in Dispose.
        ''' </summary>
        Protected Overrides Sub Finalize()
            WriteLog(String.Format("RWID({0}) ReceiptWorker destroyed", myRWID), POSLoggerSeverity.Debug)
            Console.WriteLine("Worker Destroyed")
            MyBase.Finalize()
        End Sub

        ''' <summary>
        ''' Handles a barcode from the scale's scanner by adding a line to the last cached receipt.
        ''' Barcodes that parse as random weight also queue a quantity update. An empty item code,
        ''' or a LookupMatchingUPC hit, adds the raw barcode instead.
        ''' </summary>
        Private Sub BarcodeScanned(sender As Object, e As ScaleCommunication.BarcodeScannedArgs)


            ' CachedReceiptEntity is set by ReceiptItemCountChanged, so a scan that arrives before
            ' the first receipt change is only logged.
            If Not CachedReceiptEntity Is Nothing Then
                WriteLog("BarcodeScanned.HandleScan() --- ", POSLoggerSeverity.Debug)
                Dim sels As IPOSDocumentItems = CachedReceiptEntity
                ' A result of Nothing or an empty itemUPC is treated as an ordinary barcode.
                Dim result As ScannedItemInfo = ParseRandomWeightBarcode(QBPOSDocumentType.SalesReceipt, e.Barcode)

                If result Is Nothing OrElse result.itemUPC = String.Empty Then
                    sels.AddItem(e.Barcode)
                ElseIf getAppSetting("LookupMatchingUPC") AndAlso FindItemByUPC(_service, e.Barcode) > 0 Then
                    ' With LookupMatchingUPC, a barcode that is an item's UPC is added as scanned,
                    ' with no quantity update queued.
                    sels.AddItem(e.Barcode)
                Else
                    ' OnNext runs before AddItem, so the pipeline's Take(1) is already listening
                    ' when AddItem raises the receipt change it must pair with.
                    _whenScanHandled.OnNext(result)
                    ' An item code of "00000" is added under the fixed item number 1000000009
                    ' instead.
                    If result.itemUPC = "00000" Then
                        sels.AddItem(1000000009)
                    Else
                        sels.AddItem(result.itemUPC)
                    End If

                End If

            Else
                WriteLog("AbilityScaleReceiptWorker.BarcodeScanned() --- CachedReceiptEntity Is Null, Unable to add Misc Item", POSLoggerSeverity.Error)
            End If
        End Sub
        ''' <summary>
        ''' Receives the scan data together with the receipt change that followed it, and passes
        ''' both to UpdateDocumentQuantities with the receipt's quantity and price field names.
        ''' Exceptions are logged here so the Rx pipeline stays subscribed.
        ''' </summary>
        Private Sub UpdateQuantity(data As Tuple(Of ScannedItemInfo, IPOSEntity))

            Try
                UpdateDocumentQuantities(QBPOSDocumentType.SalesReceipt, data, _service, "Qty", "ExtPrc", "InvcItemPrc", "QBPrc1")
            Catch ex As Exception
                WriteLog("AbilityScaleReceiptWorker.UpdateQuantity() --- " & ex.Message, POSLoggerSeverity.Error)
            End Try

        End Sub

        ''' <summary>
        ''' Each reading copies the shared Weight and UoM into display slot 1.
        ''' </summary>
        Private Sub UpdateDisplayedWeight(ByVal sender As Object, ByVal e As EventArgs)

            'Used so we have the capability to record the last good scale reading
            If Not ScaleCommunication.ScaleDisplay Is Nothing Then
                ScaleCommunication.ScaleDisplay.UpdateWeight(1, ScaleCommunication.Weight, ScaleCommunication.UoM)
            End If
        End Sub

        ''' <summary>
        ''' In EnableDiscoScaleMode the display is hidden while the scale is silent; otherwise slot
        ''' 1 shows "No Scale" with an empty unit.
        ''' </summary>
        Private Sub ScaleStoppedResponding(ByVal sender As Object, ByVal e As EventArgs)
            If Not ScaleCommunication.ScaleDisplay Is Nothing Then
                If getAppSetting("EnableDiscoScaleMode") Then
                    ScaleCommunication.ScaleDisplay.HideWindow()
                Else
                    ScaleCommunication.ScaleDisplay.UpdateWeight(1, "No Scale", String.Empty)
                End If
            End If

        End Sub

        ''' <summary>
        ''' Every 250 ms this shows the display while the scale is connected. It keeps the display
        ''' TopMost only while the foreground window is the POS window, the display itself or one of
        ''' the prompt forms. Switching to another application clears TopMost, and switching back to
        ''' the POS window sets it again.
        ''' </summary>
        Private Sub tmrShowScaleWindow_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs)
            'Skip if the scale display window is not ready
            Try
                If Not IsNothing(ScaleCommunication.ScaleDisplay) Then
                    ' GetForegroundWindow returns a zero handle when no window has focus, and the
                    ' Nothing comparison below skips that case.
                    Dim CurrentWindowHWND As IntPtr = GetForegroundWindow()
                    If ScaleCommunication.IsConnected Then ScaleCommunication.ScaleDisplay.ShowWindow()
                    If CurrentWindowHWND <> Nothing Then
                        Try
                            If CurrentWindowHWND <> POShandle AndAlso CurrentWindowHWND <> ScaleCommunication.ScaleDisplay.Handle AndAlso _
                                CurrentWindowHWND <> WeightPromptHandle AndAlso CurrentWindowHWND <> TruckTareHandle AndAlso CurrentWindowHWND <> SimpleTareHandle AndAlso _
                                CurrentWindowHWND <> PromptDisplayHandle Then
                                ' Each TopMost value is tested before it is written, so the
                                ' property changes only on a transition and not on every tick.
                                If ScaleCommunication.ScaleDisplay.TopMost = True Then ScaleCommunication.ScaleDisplay.TopMost = False
                            ElseIf ScaleCommunication.ScaleDisplay.TopMost = False Then
                                ScaleCommunication.ScaleDisplay.TopMost = True
                            End If
                        Catch ex As Exception
                            WriteLog("QBPOSAddon.EditReceiptState.tmrShowScaleWindow.Tick(inner) " & ex.Message, POSLoggerSeverity.Error)
                        End Try
                    End If

                End If
            Catch ex As Exception
                WriteLog("QBPOSAddon.EditReceiptState.tmrShowScaleWindow.Tick() " & ex.Message, POSLoggerSeverity.Error)
            End Try
        End Sub

        ''' <summary>
        ''' Runs when the tender text of a new, modified sales receipt changes. For each line whose
        ''' Desc2 holds a "Truck ID:" block, it parses the weights and stores the smaller one as
        ''' that truck's tare when the stored record allows automatic updates.
        ''' </summary>
        Sub ReceiptTenderChanged(ByVal posEntity As IPOSEntity)
            Dim isNew As Boolean = posEntity.IsNew
            Dim ismodified As Boolean = posEntity.IsModified
            Dim CachedReceipt As IPOSDocumentItems
            Try


                If ismodified And isNew Then
                    CachedReceipt = posEntity
                    For Each _lineItem As IPOSData In CachedReceipt.Items
                        Dim savedTareInfo As New StoredTareInfo
                        Dim itemDescString As String = _lineItem.GetFieldValue(Of String)("Desc2")
                        Dim StartStringPosition As Integer
                        Dim EndStringPosition As Integer
                        If InStr(itemDescString, "Truck ID:") <> 0 Then
                            ' Adding 10 skips the 9 characters of "Truck ID:" and the following
                            ' space. In "Truck ID: T7 Time In:..." the start is 11, "Time In:" is
                            ' at 14, and the length is 14 - 11 - 1 = 2, which gives "T7".
                            StartStringPosition = InStr(itemDescString, "Truck ID:") + 10
                            ' If "Time In:" is missing, InStr returns 0 and the negative length
                            ' makes Mid throw. The outer catch then skips all remaining lines.
                            EndStringPosition = InStr(StartStringPosition, itemDescString, "Time In:")
                            savedTareInfo.UniqueLookUp = Trim(Mid(itemDescString, StartStringPosition, EndStringPosition - StartStringPosition - 1))

                            If savedTareInfo.UniqueLookUp <> String.Empty Then

                                StartStringPosition = InStr(itemDescString, "Weight In:") + Len("Weight In: ")
                                EndStringPosition = InStr(StartStringPosition, itemDescString, "Time Out:")
                                ' The text is converted to Double implicitly, so a non-numeric
                                ' value throws into the outer catch.
                                Dim WeightIn As Double = Mid(itemDescString, StartStringPosition, EndStringPosition - StartStringPosition - 1)

                                StartStringPosition = InStr(itemDescString, "Weight Out:") + Len("Weight Out: ")
                                EndStringPosition = InStr(StartStringPosition, itemDescString, "Net Weight:")
                                Dim WeightOut As Double = Mid(itemDescString, StartStringPosition, EndStringPosition - StartStringPosition - 1)

                                Dim tareWeight As Double
                                ' The smaller reading becomes the tare. For example, in 32000 and
                                ' out 14500 gives 14500.
                                If WeightIn <= WeightOut Then
                                    tareWeight = WeightIn
                                Else
                                    tareWeight = WeightOut
                                End If

                                ' The lookup result replaces the whole record, so the UniqueLookUp
                                ' parsed above serves only as the search key.
                                savedTareInfo = FindTruckTare(savedTareInfo.UniqueLookUp)

                                If savedTareInfo.AllowAutoUpdate Then
                                    Dim NeedsSave As Boolean = False
                                    If savedTareInfo.UID <> Nothing Then
                                        ' A stored tare with no customer takes BillToCustSID from
                                        ' CachedReceiptEntity, the receipt last cached by
                                        ' ReceiptItemCountChanged, and NeedsSave tells
                                        ' SaveTareToTruck to store it.
                                        If savedTareInfo.CustomerListID = 0 Then
                                            savedTareInfo.CustomerListID = CType(CachedReceiptEntity, IPOSDataReader).GetFieldValue(Of Long)("BillToCustSID")
                                            NeedsSave = True
                                        End If
                                        SaveTareToTruck(savedTareInfo.UID, tareWeight, savedTareInfo.CustomerListID, NeedsSave)
                                    End If

                                End If
                            End If
                        End If
                    Next
                End If
            Catch ex As Exception
                'suppress runtime errors to prevent POS hang
            End Try


        End Sub

        ''' <summary>
        ''' Called on the delay thread. It walks the lines of CachedReceiptEntity, and for the first
        ''' line missing Origin or Destination it shows a two-field dialog on the POS dispatcher and
        ''' writes the answers into Desc2. It returns False after a filled prompt or an error, and
        ''' True only if every line already had both values or every dialog returned no results.
        ''' </summary>
        Private Function PromptforSOOriginDest(ByRef MainPOSThreadDispatcher As System.Windows.Threading.Dispatcher) As Boolean
            Try
                Dim receiptItems As IPOSDocumentItems = CachedReceiptEntity
                For Each _lineItem As IPOSData In receiptItems.Items
                    'Set up a new fields instance for each line item we encounter.
                    Dim lineScaleFields As ScaleFields = ParseScaleFieldsFromItemDescription(CType(_lineItem, IPOSDataReader).GetFieldString("Desc2"))

                    If lineScaleFields.Destination = String.Empty Or lineScaleFields.Origin = String.Empty Then
                        Dim PopUpPromptList As New List(Of frmPromptDisplay.PopUpPrompt)
                        PopUpPromptList.Add(New frmPromptDisplay.PopUpPrompt("Origin", True))
                        PopUpPromptList.Add(New frmPromptDisplay.PopUpPrompt("Destination", True))
                        Dim MessageTitle As String = CType(_lineItem, IPOSDataReader).GetFieldString("Desc1")
                        Dim PromptResults As List(Of String)

                        ' Invoke is synchronous, so this thread blocks until the dialog closes.
                        ' The form is created and shown on the dispatcher's thread, which owns the
                        ' POS UI.
                        MainPOSThreadDispatcher.Invoke(Sub()
                                                           Dim frmprompt As New frmPromptDisplay(PopUpPromptList, True, String.Format("{0} - Information Required", MessageTitle))
                                                           frmprompt.ShowDialog()
                                                           PromptResults = frmprompt.Results
                                                           frmprompt.Close()
                                                           frmprompt.Dispose()
                                                       End Sub)

                        If PromptResults IsNot Nothing Then
                            ' Result 0 is Origin and result 1 is Destination, matching the order
                            ' in which the prompts were added.
                            lineScaleFields.Origin = PromptResults.Item(0)
                            lineScaleFields.Destination = PromptResults.Item(1)
                            ' With Origin "A" and Destination "B", Desc2 becomes "Origin: A", a
                            ' newline, " Destination: B", a newline, and then the line's original
                            ' text.
                            _lineItem.SetFieldString("Desc2", String.Format("Origin: {1}{0} Destination: {2}{0}{3}", vbNewLine, lineScaleFields.Origin, lineScaleFields.Destination, lineScaleFields.OriginalString))
                            Return False
                        End If

                    End If

                Next
                Return True

            Catch ex As Exception
                WriteErrorLog(" --- QBPOSAddon.EditReceiptState.PromptforSOOriginDest() --- " & ex.Message)
                Return False
            End Try


        End Function


        ''' <summary>
        ''' Runs on each sales-receipt change. It caches the receipt and, under EnableScale, acts on
        ''' the selected line of a new, modified receipt in one of three ways: a surcharge line gets
        ''' its price; a receipt with a truck block in Comments gets a truck-scale line; and a
        ''' matching item is weighed, tared, converted to its unit and described.
        ''' </summary>
        Sub ReceiptItemCountChanged(ByVal posEntity As IPOSEntity)
            Dim isNew As Boolean = posEntity.IsNew
            Dim ismodified As Boolean = posEntity.IsModified
            Dim MgrPromptedForTare As Boolean = False

            ' Raised for the duration of the handler. It is cleared at the end, in the outer catch
            ' and on the non-zero-Qty early exit.
            _gReceiptWorkerIsRunning = True

            Try
                ' Cached even without EnableScale, so BarcodeScanned and PromptforSOOriginDest
                ' always work on the latest receipt.
                CachedReceiptEntity = posEntity
            Catch ex As Exception
            End Try

            If getAppSetting("EnableScale") Then
                Try
                    If ismodified And isNew Then
                        Dim receiptItems As IPOSDocumentItems = posEntity
                        If receiptItems.SelectedItem IsNot Nothing Then
                            Dim canWeigh As Boolean

                            ' The search text and unit setting are lowercased, as is fieldValue,
                            ' so the Contains and Equals tests below ignore case.
                            Dim searchField As String = getAppSetting("ScaleSearchField")
                            Dim searchText As String = getAppSetting("ScaleSearchText").ToLower
                            Dim UoM As String = getAppSetting("ScaleUoMValue").ToLower

                            ' Concatenating with String.Empty turns a Nothing field into "", so
                            ' later string calls do not fail on a missing value.
                            Dim itemName As String = String.Empty & CType(receiptItems.SelectedItem, IPOSDataReader).GetFieldString("Desc1")
                            Dim itemDesc As String = String.Empty & CType(receiptItems.SelectedItem, IPOSDataReader).GetFieldString("Desc2")
                            Dim SOLookup As String = CType(posEntity, IPOSDataReader).GetFieldString("SOLookup")
                            Dim fieldValue As String = String.Empty & CType(receiptItems.SelectedItem, IPOSDataReader).GetFieldString(searchField)
                            fieldValue = fieldValue.ToLower
                            Dim lineUoM As String = String.Empty
                            If CType(receiptItems.SelectedItem, IPOSDataReader).GetFieldString("UnitOfMeasure") IsNot Nothing Then
                                lineUoM = CType(receiptItems.SelectedItem, IPOSDataReader).GetFieldString("UnitOfMeasure").ToLower
                            End If

                            If getAppSetting("EnableOriginDestination") Then
                                ' At most one delay thread runs at a time, and SODelayThreadExists
                                ' is shared by every worker. When a thread is already running,
                                ' canWeigh stays False and the weighing branch below is
                                ' skipped for this pass.
                                If Not SODelayThreadExists And (OriginDestinationSODelay Is Nothing OrElse Not OriginDestinationSODelay.Status = Threading.Tasks.TaskStatus.Running) Then
                                    ' The flag is raised before the thread starts, so a change
                                    ' event during the wait cannot start a second thread. Each
                                    ' exit path of the thread clears it.
                                    SODelayThreadExists = True
                                    Dim SODelayTimer As Integer = getAppSetting("SoConversionDelay")
                                    ' The dispatcher of the handler's own thread is captured here,
                                    ' because the delay thread must marshal the prompt back onto
                                    ' it.
                                    Dim MainPOSThreadDispatcher As System.Windows.Threading.Dispatcher = Windows.Threading.Dispatcher.CurrentDispatcher

                                    Dim OriginDestinationThread As New Threading.Thread(Sub()
                                                                                            ' Waits until SoConversionDelay seconds have passed
                                                                                            ' since the worker was created. With a delay of 5
                                                                                            ' and an event 2 seconds after creation, it polls
                                                                                            ' for about 3 more seconds; an event at 10 seconds
                                                                                            ' skips the loop entirely.
                                                                                            While DateDiff(DateInterval.Second, ReceiptWorkerTimeCreated, Now) < SODelayTimer
                                                                                                System.Threading.Thread.Sleep(300)
                                                                                                If ThisIsDisposed Then
                                                                                                    SODelayThreadExists = False
                                                                                                    WriteLog(" --- QBPOSAddon.EditReceiptState.ReceiptItemCountChanged(Waiting for SO conversion But This thread is dead)", POSLoggerSeverity.Info)
                                                                                                    Exit Sub
                                                                                                End If
                                                                                            End While
                                                                                            If ThisIsDisposed Then
                                                                                                SODelayThreadExists = False
                                                                                                WriteLog(" --- QBPOSAddon.EditReceiptState.ReceiptItemCountChanged(Finished waiting for SO conversion But This thread is dead)", POSLoggerSeverity.Info)
                                                                                                Exit Sub

                                                                                            End If
                                                                                            WriteLog(" --- QBPOSAddon.EditReceiptState.ReceiptItemCountChanged(Finished waiting for SO conversion)", POSLoggerSeverity.Info)
                                                                                            ' canWeigh is written from the delay thread and read
                                                                                            ' on this thread only after the IsAlive loop ends.
                                                                                            canWeigh = PromptforSOOriginDest(MainPOSThreadDispatcher)
                                                                                            SODelayThreadExists = False
                                                                                        End Sub)
                                    OriginDestinationThread.Start()
                                    ' Waits for the thread to end, pumping messages so that the
                                    ' prompt it invokes on this thread's dispatcher can run.
                                    Do
                                        ' A 100 ms sleep between message pumps keeps the wait from
                                        ' spinning.
                                        System.Threading.Thread.Sleep(100)
                                        Application.DoEvents()
                                    Loop While OriginDestinationThread.IsAlive
                                End If
                            Else
                                ' Without EnableOriginDestination, weighing is always allowed.
                                canWeigh = True
                            End If
                            'Done looking up SO origin and destination to convert to SR

                            Dim lineScaleFields As ScaleFields = ParseScaleFieldsFromItemDescription(CType(receiptItems.SelectedItem, IPOSDataReader).GetFieldString("Desc2"))

                            'check if this is a surcharge line item
                            If fieldValue.ToLower.Contains(getAppSetting("SurchargeSearchText").ToLower) Then

                                ' A surcharge line's percent is multiplied by the receipt
                                ' subtotal. For example, 0.05 × 200 gives a rounded total of 10.
                                ' The price is written only while the line's price is still 0, so
                                ' a price already set is kept. With the price at 0, the second
                                ' test only requires a non-zero rounded total: 0.004 × 100 = 0.4
                                ' rounds to 0, and nothing is written.
                                Try
                                    Dim SurchargePercent As Double = 0.0
                                    If IsNumeric(CType(receiptItems.SelectedItem, IPOSDataReader).GetFieldString(getAppSetting("SurchargePercentFieldName"))) Then
                                        Try
                                            ' The field text is converted to Double implicitly. A
                                            ' failure leaves SurchargePercent at 0.
                                            SurchargePercent = CType(receiptItems.SelectedItem, IPOSDataReader).GetFieldString(getAppSetting("SurchargePercentFieldName"))
                                        Catch
                                            'false numeric conversion do nothing
                                        End Try

                                        Dim SurchargeLineTotal As Double = Math.Round(SurchargePercent * CType(posEntity, IPOSDataReader).GetFieldValue(Of Double)("Subtotal"))
                                        If (CType(receiptItems.SelectedItem, IPOSDataReader).GetFieldValue(Of Double)("InvcItemPrc") = 0) AndAlso _
                                                (CType(receiptItems.SelectedItem, IPOSDataReader).GetFieldValue(Of Double)("InvcItemPrc") <> SurchargeLineTotal) Then
                                            ' The unrounded product is written; the rounded total
                                            ' is used only for the test above.
                                            receiptItems.SelectedItem.SetFieldValue(Of Double)("InvcItemPrc", SurchargePercent * CType(posEntity, IPOSDataReader).GetFieldValue(Of Double)("Subtotal"))

                                        End If

                                    End If

                                Catch ex As Exception
                                    WriteErrorLog(" --- QBPOSAddon.EditReceiptState.ReceiptItemCountChanged(Surcharge) --- " & ex.Message)
                                End Try
                                'check for truck scale entry
                            Else
                                If CType(posEntity, IPOSDataReader).GetFieldString("Comments") IsNot Nothing AndAlso CType(posEntity, IPOSDataReader).GetFieldString("Comments").Contains("Truck ID: ") Then
                                    If fieldValue.Contains(searchText) Then
                                        Dim TruckTareComments As String
                                        Dim Comments As String = CType(posEntity, IPOSDataReader).GetFieldString("Comments")
                                        Dim StartStringPosition As Integer = InStr(Comments, "/*")
                                        Dim EndStringPosition As Integer = InStr(Comments, "*/")
                                        TruckTareComments = Mid(Comments, 1, StartStringPosition - 1) & Mid(Comments, EndStringPosition + 2)

                                        StartStringPosition = InStr(Comments, "Truck ID: ") + Len("Truck ID: ")
                                        EndStringPosition = InStr(StartStringPosition, Comments, "Time In: ")
                                        ' As in ReceiptTenderChanged, subtracting 1 drops the
                                        ' separator character before the next label.
                                        lineScaleFields.TruckID = Mid(Comments, StartStringPosition, EndStringPosition - StartStringPosition - 1)

                                        StartStringPosition = InStr(Comments, "Time In: ") + Len("Time In: ")
                                        EndStringPosition = InStr(StartStringPosition, Comments, "Truck Weight: ")
                                        lineScaleFields.TimeIn = Mid(Comments, StartStringPosition, EndStringPosition - StartStringPosition - 1)

                                        StartStringPosition = InStr(Comments, "Truck Weight: ") + Len("Truck Weight: ")
                                        ' The search for "Weight " starts after the truck weight
                                        ' value, so it finds the following "Weight In: " or
                                        ' "Weight Out: " label.
                                        EndStringPosition = InStr(StartStringPosition, Comments, "Weight ")
                                        Dim TruckWeight As String = Mid(Comments, StartStringPosition, EndStringPosition - StartStringPosition - 1)

                                        StartStringPosition = InStr(Comments, "Weight In: ")
                                        If StartStringPosition = 0 Then
                                            StartStringPosition = InStr(Comments, "Weight Out: ")
                                            If StartStringPosition <> 0 Then
                                                StartStringPosition = StartStringPosition + Len("Weight Out: ")
                                                EndStringPosition = InStr(StartStringPosition, Comments, "*/")
                                                lineScaleFields.WeightOut = Mid(Comments, StartStringPosition, EndStringPosition - StartStringPosition - 1)
                                            End If
                                        Else
                                            StartStringPosition = StartStringPosition + Len("Weight In: ")
                                            EndStringPosition = InStr(StartStringPosition, Comments, "*/")
                                            lineScaleFields.WeightIn = Mid(Comments, StartStringPosition, EndStringPosition - StartStringPosition - 1)
                                        End If

                                        ' If neither label was present, neither weight is filled
                                        ' from TruckWeight.
                                        If lineScaleFields.WeightIn <> 0 Then
                                            lineScaleFields.WeightOut = TruckWeight
                                        ElseIf lineScaleFields.WeightOut <> 0 Then
                                            lineScaleFields.WeightIn = TruckWeight
                                        End If


                                        lineScaleFields.TimeOut = Now.ToShortDateString & " " & Now.ToShortTimeString
                                        Dim itemUoM As String = GetItemUoM(_service, CType(receiptItems.SelectedItem, IPOSDataReader).GetFieldValue(Of Long)("ItemSID"))

                                        ' The line is logged before it is rewritten.
                                        LogTruckScaleLineItem(CType(posEntity, IPOSDataReader).GetFieldValue(Of Long)("DocSID"), CType(posEntity, IPOSDataReader).GetFieldValue(Of Integer)("InvcNum"), Now.ToString, itemName, lineScaleFields.TruckID, lineScaleFields.WeightIn, lineScaleFields.TimeIn, TruckWeight, lineScaleFields.TimeOut)
                                        receiptItems.SelectedItem.SetFieldString("Desc2", FormatTruckScaleLineItemDesc(lineScaleFields, itemUoM, True, True))
                                        ' The quantity is converted from the parsed fields into
                                        ' the item's own unit of measure.
                                        receiptItems.SelectedItem.SetFieldValue(Of Double)("Qty", CType(lineScaleFields.ConvertedQty(itemUoM), Double))
                                        ' Writing the comments back without the block means a
                                        ' later change event does not parse the same truck data
                                        ' again, unless "Truck ID: " also appears outside the
                                        ' block.
                                        CType(posEntity, IPOSData).SetFieldString("Comments", TruckTareComments)

                                    End If
                                Else
                                    ' The weighing path needs the search text in the search field
                                    ' and, with Origin/Destination enabled, a delay pass that
                                    ' allowed weighing.
                                    If fieldValue.Contains(searchText) And canWeigh Then
                                        ' "all" and "not in use" accept any unit. Otherwise the
                                        ' line's UnitOfMeasure, held in lineUoM, must equal
                                        ' ScaleUoMValue, compared in lowercase.
                                        If lineUoM.Equals(UoM) OrElse UoM.Equals("all") OrElse UoM.Equals("not in use") Then
                                            ' A Desc2 that contains "*W", in any case, is treated
                                            ' as already weighed and is not weighed again.
                                            If InStr(itemDesc, "*W", vbTextCompare) = 0 Then
                                                Try

                                                    ' A Double in a Boolean test is True for any
                                                    ' non-zero value. A line with a quantity therefore
                                                    ' has Qty set to 0 (Nothing as Double) and the
                                                    ' handler exits, and a later change event with Qty 0
                                                    ' gets past this test.
                                                    If CType(receiptItems.SelectedItem, IPOSDataReader).GetFieldValue(Of Double)("Qty") Then
                                                        receiptItems.SelectedItem.SetFieldValue(Of Double)("Qty", Nothing)
                                                        _gReceiptWorkerIsRunning = False
                                                        Exit Sub
                                                    End If

                                                    ' A change event raised while a weight is being read
                                                    ' or a tare dialog is open returns here without
                                                    ' weighing.
                                                    If itemNeedsWeight Then Exit Sub
                                                    itemNeedsWeight = True

                                                    ' Reads the shared scale and waits up to
                                                    ' StableWeightTimeout for a stable value. The
                                                    ' untared reading is kept for WeightIn.
                                                    Dim Weight As Decimal = ScaleManagment.ReadSharedScaleWeight(True, getAppSetting("StableWeightTimeout"))
                                                    Dim OriginalWeight As Decimal = Weight

                                                    If Weight > 0 Then
                                                        ''check if a location indicator is being used.  If so, process the indicator case
                                                        Try
                                                            ' This setting is compared with the exact text
                                                            ' "True", while the other settings are converted to
                                                            ' Boolean.
                                                            If getAppSetting("PromptForTare") = "True" Then
                                                                'If prompt needed and allow manual tares then show the manual tare entry function
                                                                If getAppSetting("AllowManualTares") Then
                                                                    ' The display is hidden during the dialog and shown
                                                                    ' again after it. gPromptedTareValue is cleared
                                                                    ' first, so a value above 0 afterwards came from
                                                                    ' this prompt.
                                                                    ScaleCommunication.ScaleDisplay.HideWindow()
                                                                    gPromptedTareValue.Clear()
                                                                    Dim frmtarePrompt As New frmPromptTare(CType(posEntity, IPOSDataReader).GetFieldValue(Of Long)("BillToCustSID"))
                                                                    frmtarePrompt.FocusThisForm(getAppSetting("TareWindowFocusDelay"))
                                                                    frmtarePrompt.ShowDialog()
                                                                    frmtarePrompt.Dispose()
                                                                    ScaleCommunication.ScaleDisplay.ShowWindow()

                                                                    If gPromptedTareValue.TareValue > 0 Then
                                                                        MgrPromptedForTare = True
                                                                    End If

                                                                    'If prompt needed and allow stored tares then show the lookup tare form
                                                                Else
                                                                    ScaleCommunication.ScaleDisplay.HideWindow()
                                                                    gPromptedTareValue.Clear()
                                                                    Dim frmstoredTares As New frmStoredTares("Select", CType(posEntity, IPOSDataReader).GetFieldValue(Of Long)("BillToCustSID"), "")
                                                                    ' The stored-tares form is centered on the POS
                                                                    ' window handle.
                                                                    Display.CenterByHWND(POShandle, frmstoredTares, False, 0)
                                                                    frmstoredTares.ShowDialog()
                                                                    frmstoredTares.Dispose()
                                                                    ScaleCommunication.ScaleDisplay.ShowWindow()

                                                                    If gPromptedTareValue.TareValue > 0 Then
                                                                        MgrPromptedForTare = True
                                                                    End If
                                                                End If

                                                            End If
                                                        Catch ex As Exception
                                                            'suppress runtime errors to prevent POS hang
                                                        End Try

                                                        ' In scrap mode the result is the absolute
                                                        ' difference between weight and tare: weight 30 with
                                                        ' tare 45 gives 15.
                                                        If getAppSetting("AllowScrapFunctions") Then
                                                            If Weight >= gPromptedTareValue.TareValue Then
                                                                Weight = CDbl(Weight) - gPromptedTareValue.TareValue
                                                            Else
                                                                Weight = gPromptedTareValue.TareValue - CDbl(Weight)
                                                            End If
                                                        Else
                                                            ' Tare subtraction is clamped at 0: weight 10 with
                                                            ' tare 12 gives 0.
                                                            If MgrPromptedForTare Then

                                                                'Ensure that the weight is larger than tare weight. Otherwise, the quantity will result in a negative number.
                                                                If (CDbl(Weight) - gPromptedTareValue.TareValue > 0) Then
                                                                    Weight = CDbl(Weight) - gPromptedTareValue.TareValue
                                                                Else
                                                                    Weight = 0
                                                                End If
                                                            Else
                                                                'Ensure that the weight is larger than tare weight. Otherwise, the quantity will result in a negative number.
                                                                If (Weight - CDec(getAppSetting("GlobalTare"))) > 0 Then
                                                                    Weight = Weight - CDec(getAppSetting("GlobalTare"))
                                                                Else
                                                                    Weight = 0
                                                                End If
                                                            End If
                                                        End If

                                                        Dim formattedWeight As Double = 0


                                                        '***********************************************
                                                        'Set the qty to the tare weight
                                                        ''*********************************************
                                                        Dim itemUoM As String = GetItemUoM(_service, CType(receiptItems.SelectedItem, IPOSDataReader).GetFieldValue(Of Long)("ItemSID"))

                                                        Dim uomScale As String = itemUoM.ToLower
                                                        ' The item's unit is lowercased but the settings are
                                                        ' not, so TonUOM and MetricTonUOM must be lowercase
                                                        ' to match. For example, 4000 under TonUOM gives 2,
                                                        ' and 2204.6226218 under MetricTonUOM gives 1.
                                                        If uomScale = getAppSetting("TonUOM") Then
                                                            formattedWeight = Weight / 2000

                                                        ElseIf uomScale = getAppSetting("MetricTonUOM") Then
                                                            formattedWeight = Weight / 2204.6226218
                                                        Else
                                                            formattedWeight = Weight
                                                        End If
                                                        ' Non-zero values are rounded to 5 decimals: 1234
                                                        ' under MetricTonUOM gives about 0.559733, stored as
                                                        ' 0.55973.
                                                        If formattedWeight Then
                                                            formattedWeight = Math.Round(formattedWeight, 5)
                                                        End If
                                                        receiptItems.SelectedItem.SetFieldValue(Of Double)("Qty", formattedWeight)

                                                        If getAppSetting("UseQuantityDiscounts") Then
                                                            'format the line item price
                                                            Dim NewPrice As Decimal = priceFromQuantity(_service, Weight, CType(receiptItems.SelectedItem, IPOSDataReader).GetFieldValue(Of Long)("ItemSID").ToString)
                                                            receiptItems.SelectedItem.SetFieldValue(Of Double)("InvcItemPrc", NewPrice)
                                                        End If

                                                        lineScaleFields.TimeIn = Now.ToShortDateString & " " & Now.ToShortTimeString
                                                        ' In the description, WeightIn holds the gross
                                                        ' reading and WeightOut holds the tare that was
                                                        ' used.
                                                        lineScaleFields.WeightIn = OriginalWeight

                                                        If MgrPromptedForTare Then
                                                            lineScaleFields.WeightOut = gPromptedTareValue.TareValue
                                                        Else
                                                            lineScaleFields.WeightOut = getAppSetting("GlobalTare")
                                                        End If
                                                        lineScaleFields.OriginalString = CType(receiptItems.SelectedItem, IPOSDataReader).GetFieldString("Desc2")

                                                        ' RecordTareInDesc and AllowScrapFunctions select
                                                        ' the description format flags. Only the scrap case
                                                        ' also logs a truck-scale entry, using the prompted
                                                        ' tare's lookup key.
                                                        If getAppSetting("RecordTareInDesc") Then
                                                            If getAppSetting("AllowScrapFunctions") Then
                                                                receiptItems.SelectedItem.SetFieldString("Desc2", FormatTruckScaleLineItemDesc(lineScaleFields, itemUoM, True, True))
                                                                LogTruckScaleLineItem(CType(posEntity, IPOSDataReader).GetFieldValue(Of Long)("DocSID"), CType(posEntity, IPOSDataReader).GetFieldValue(Of Integer)("InvcNum"), Now.ToString, itemName, gPromptedTareValue.UniqueLookUp, Weight, lineScaleFields.TimeIn, gPromptedTareValue.TareValue, lineScaleFields.TimeOut)
                                                            Else
                                                                receiptItems.SelectedItem.SetFieldString("Desc2", FormatTruckScaleLineItemDesc(lineScaleFields, itemUoM, True, False))
                                                            End If
                                                        Else
                                                            receiptItems.SelectedItem.SetFieldString("Desc2", FormatTruckScaleLineItemDesc(lineScaleFields, itemUoM, False, False))
                                                        End If

                                                        ' Marks that this worker wrote a weight, which
                                                        ' allows the "*W" reset below.
                                                        ItemAltered = True

                                                        'could not read scale, and the entity or service is missing
                                                    ElseIf posEntity Is Nothing Or _service Is Nothing Then
                                                        ' With no weight and no entity or service, the line
                                                        ' is left in place and only an error is logged.
                                                        WriteErrorLog(" --- QBPOSAddon.EditReceiptState.ReceiptItemCountChanged(No weight but no service) --- ")
                                                        'remove the lineitem
                                                    Else
                                                        ' With no weight, the line is removed. The message
                                                        ' is shown only while at least one worker is live.
                                                        receiptItems.DeleteItem(receiptItems.SelectedItem)
                                                        If RWCurrent > 0 Then
                                                            _service.ShowMessage("No weight was received from the scale. Item was removed from the receipt.")
                                                            WriteErrorLog(" --- QBPOSAddon.EditReceiptState.ReceiptItemCountChanged(No weight) --- ")
                                                        End If

                                                    End If

                                                    ' Cleared on the normal path, and also in the catch
                                                    ' below, so the next change event can weigh again.
                                                    itemNeedsWeight = False

                                                Catch ex As Exception
                                                    itemNeedsWeight = False
                                                    WriteErrorLog(" --- QBPOSAddon.EditReceiptState.ReceiptItemCountChangedSetFields() --- " & ex.Message)
                                                End Try

                                            End If

                                        ElseIf ItemAltered AndAlso InStr(itemDesc, "*W", vbTextCompare) Then
                                            'reset item back to original state so we can handle possibly large number of move button pushes.
                                            receiptItems.SelectedItem.SetFieldString("Desc2", itemDesc.Replace(" *W", String.Empty))
                                            ' Only " *W" with a leading space is removed. With the
                                            ' marker gone and Qty at "0", the line passes the "*W"
                                            ' test on a later event and is weighed again.
                                            receiptItems.SelectedItem.SetFieldString("Qty", "0")
                                            ItemAltered = False
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If

                    ' check if there was a tare entered by the Warehouse mgr and set it blank if they did
                    If getAppSetting("AllowScrapFunctions") Then
                        ' In scrap mode the prompted tare is cleared after every pass, so the next
                        ' line does not reuse it.
                        If gPromptedTareValue.TareValue > 0 Then
                            gPromptedTareValue.Clear()
                        End If
                    End If
                Catch ex As Exception
                    WriteErrorLog(" --- QBPOSAddon.EditReceiptState.ReceiptItemCountChanged() --- " & ex.Message)
                    ' Cleared here so that an error still lowers the running flag. The final
                    ' assignment below clears it on every path that reaches the end of the method.
                    _gReceiptWorkerIsRunning = False
                End Try
            End If


            _gReceiptWorkerIsRunning = False

        End Sub

    End Class
End Namespace
