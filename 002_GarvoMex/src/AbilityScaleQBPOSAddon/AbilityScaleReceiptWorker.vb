' Receipt-area add-on that the POS host loads through MEF. It links a serial scale to the sales
' receipt: it weighs lines into quantities, turns random-weight barcodes into items, records truck
' tares and keeps a floating scale display above the POS. The constructor subscribes to the host's
' sales-receipt change stream according to app settings, connects the scale and starts a 250 ms
' timer; Dispose tears these down by reading the same settings again. ReceiptItemCountChanged
' caches each receipt it sees in CachedReceiptEntity, which BarcodeScanned and the tender handler
' then read. Flags such as itemNeedsWeight, SODelayThreadExists and _gReceiptWorkerIsRunning guard
' against re-entry while dialogs and background waits pump messages.
Imports Intuit.RSG.AddonContracts
Imports Intuit.RSG.AddonContracts.Host
Imports System.ComponentModel.Composition
Imports System.Reactive.Linq
Imports System.Windows.Forms
Imports System.Windows.Threading

Namespace AbilityScaleQBPOSAddon
''' <summary>
''' The metadata places the add-on in the receipt area, and the Export lets MEF find it as an
''' IAddon.
''' </summary>
<AddonMetadata(Area:=POSArea.Receipt)>
<Export(GetType(IAddon))>
Public Class AbilityScaleReceiptWorker
    Implements IAddon

    ''' <summary>
    ''' MEF fills this import only after the importing constructor returns, so the constructor works
    ''' from its service parameter while the event handlers use this field.
    ''' </summary>
    <Import()> Private _service As IPOSService
    Private _logger As IPOSLogger
    ''' <summary>
    ''' Set from RWCount when the worker is built, so log lines from overlapping workers can be told
    ''' apart.
    ''' </summary>
    Private myRWID As Integer

    Private ReadOnly _WhenTenderChanged As IDisposable
    Private ReadOnly _WhenSalesReceiptChanged As IDisposable
    ''' <summary>
    ''' Set at the start of Dispose and polled by the origin/destination delay thread so that thread
    ''' can stop early once this worker is gone.
    ''' </summary>
    Private ThisIsDisposed As Boolean
    ''' <summary>
    ''' Start time for the SoConversionDelay wait: the delay thread compares the current time with
    ''' this value in whole seconds.
    ''' </summary>
    Private ReceiptWorkerTimeCreated As DateTime


    Private tmrShowScaleWindow As Timer
    ''' <summary>
    ''' Becomes True after a weighed quantity is written, and tells the non-scale branch of
    ''' ReceiptItemCountChanged to strip the " *W" marker again.
    ''' </summary>
    Private ItemAltered As Boolean
    Private windowClosed As Boolean
    Private checkInProgress As Boolean
    ''' <summary>
    ''' Re-entrancy guard for the weighing path: scale reads and modal tare dialogs can let another
    ''' receipt change run before the first one finishes.
    ''' </summary>
    Private itemNeedsWeight As Boolean
    Private OriginDestinationSODelay As Task
    Private OriginDestinationCancellationToken As Threading.CancellationTokenSource

    ''' <summary>
    ''' Carries parsed random-weight scan data from BarcodeScanned into the pipeline built in the
    ''' constructor.
    ''' </summary>
    Private ReadOnly _whenScanHandled As New System.Reactive.Subjects.Subject(Of ScannedItemInfo)
    Private ReadOnly _subscription As IDisposable

    <ImportingConstructor()> Public Sub New(ByVal service As IPOSService)
        Dim bootstrapLogger As IPOSLogger = service.GetLogger(Me.GetType())
        SetPOSLogger(bootstrapLogger)

        ' RWCount counts every worker created and RWCurrent counts those not yet disposed; Dispose
        ' lowers RWCurrent, and the no-weight message in ReceiptItemCountChanged is shown only
        ' while it is above zero.
        RWCount = RWCount + 1
        RWCurrent = RWCurrent + 1
        myRWID = RWCount
        WriteLog(String.Format("RWID({0}) ReceiptWorker Entered", myRWID), POSLoggerSeverity.Debug)

        ' Without a valid license the worker only logs and counts itself, and it subscribes to
        ' nothing.
        If IntegratedScaleLicenseIsValid Then
            Try
                ReceiptWorkerTimeCreated = DateAndTime.Now

                ' The receipt-change subscription is made when either random weight or the scale
                ' is enabled, which is why Dispose checks it for Nothing instead of testing a
                ' setting.
                If CBool(getAppSetting("EnableRandomWeight")) Or CBool(getAppSetting("EnableScale")) Then
                    'Receipt WhenDocumentChanged observable
                    Me._WhenSalesReceiptChanged = service.WhenDocumentChanged.Where(Function(x) x.SchemaType = POSSchemaType.SalesReceipt).Subscribe(AddressOf ReceiptItemCountChanged)
                End If

                If getAppSetting("EnableScale") Then

                    ' DistinctUntilChanged on the Tender field means ReceiptTenderChanged runs
                    ' only when the tender value differs from the previous receipt change, not on
                    ' every edit.
                    Dim tender = service.WhenDocumentChanged.Where(Function(x) x.SchemaType = POSSchemaType.SalesReceipt) _
                                                            .DistinctUntilChanged(Function(x) x.GetFieldValue(Of String)("Tender"))

                    Me._WhenTenderChanged = tender.Subscribe(AddressOf ReceiptTenderChanged)

                    ' ScaleType must hold the exact name of a Scale.ScaleTypes member; any other
                    ' text makes Enum.Parse throw, and the Catch below logs it, leaving the rest
                    ' of the setup undone.
                    Dim scaleType As Scale.ScaleTypes = CType([Enum].Parse(GetType(Scale.ScaleTypes), getAppSetting("ScaleType")), Scale.ScaleTypes)
                    ' Hardware settings and the three event handlers are attached only when no
                    ' connection exists yet, so a second worker built while the scale is still
                    ' connected does not add them again.
                    If IsConnected = False Then
                        SetHardwareSettings(New Scale(scaleType, ""), getAppSetting("SerialPort"), getAppSetting("ScaleCapacity"))
                        AddHandler WeightReceivedFromScale, AddressOf UpdateDisplayedWeight
                        AddHandler ScaleCommunication.ScaleStoppedResponding, AddressOf Me.ScaleStoppedResponding
                        AddHandler ScaleCommunication.BarcodeScanned, AddressOf BarcodeScanned
                    End If

                    StartReadingScaleData(True)

                    CapturePOS()

                    'Show the scale window if the current window is POS
                    Me.tmrShowScaleWindow = New Timer()
                    ' A Windows Forms timer raises Tick on the UI thread, so the tick handler can
                    ' touch ScaleDisplay and its TopMost property directly.
                    AddHandler tmrShowScaleWindow.Tick, AddressOf Me.tmrShowScaleWindow_Tick
                    tmrShowScaleWindow.Interval = 250
                    tmrShowScaleWindow.Enabled = True

                    'Listen for Receipts with new line items then update the quantity field
                    Dim whenReceiptChanged As IObservable(Of IPOSEntity) = service.WhenDocumentChanged.Where(Function(x) x.SchemaType = POSSchemaType.SalesReceipt)
                    ' Each scan pushed into _whenScanHandled waits for the next single
                    ' sales-receipt change (Take(1)) and is paired with it; Do then passes the
                    ' (scan, receipt) tuple to UpdateQuantity, and the empty Subscribe is what
                    ' starts the chain.
                    Me._subscription = _whenScanHandled.SelectMany(Function(ScanedInfo) whenReceiptChanged.Take(1), Function(ScanedInfo, entity) Tuple.Create(ScanedInfo, entity)).Do(AddressOf UpdateQuantity).Subscribe()

                ElseIf Me.tmrShowScaleWindow IsNot Nothing Then
                    Me.tmrShowScaleWindow.Enabled = False
                End If
            Catch ex As Exception
                WriteErrorLog("QBPOSAddon.EditReceiptState.Enter() --- " & ex.Message)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Undoes the constructor's work under the same license and EnableScale checks; the tender
    ''' subscription and timer are touched only under EnableScale because they exist only then.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        RWCurrent = RWCurrent - 1
        ThisIsDisposed = True
        Try

            If IntegratedScaleLicenseIsValid Then
                ' Made under EnableRandomWeight as well as under EnableScale.
                If Me._WhenSalesReceiptChanged IsNot Nothing Then Me._WhenSalesReceiptChanged.Dispose()
                If getAppSetting("EnableScale") Then
                    Me._WhenTenderChanged.Dispose()

                    Me.tmrShowScaleWindow.Enabled = False
                    RemoveHandler tmrShowScaleWindow.Tick, AddressOf Me.tmrShowScaleWindow_Tick
                    Me.tmrShowScaleWindow.Dispose()

                    RemoveHandler WeightReceivedFromScale, AddressOf UpdateDisplayedWeight
                    RemoveHandler ScaleCommunication.ScaleStoppedResponding, AddressOf ScaleStoppedResponding
                    RemoveHandler ScaleCommunication.BarcodeScanned, AddressOf BarcodeScanned

                    ' The display is hidden and reading stopped before the scan pipeline is
                    ' disposed, so no further weight or scan events reach this worker's handlers.
                    ScaleDisplay.HideWindow()
                    StopReadingScaleData()
                    _subscription.Dispose()
                    WriteLog(String.Format("RWID({0}) ReceiptWorker_Dispose(): Killed ScaleDisplay", myRWID), POSLoggerSeverity.Debug)
                End If
            End If
        Catch ex As Exception

            WriteErrorLog(DateAndTime.Now.ToString() & " --- QBPOSAddon.EditReceiptState.Leave() --- " & ex.Message)
        End Try

        WriteLog(String.Format("RWID({0}) ReceiptWorker disposed", myRWID), POSLoggerSeverity.Debug)
        Console.WriteLine("Worker Disposed")
    End Sub

    ''' <summary>
    ''' Runs on the finalizer thread when the worker is collected, and only logs.
    ''' </summary>
    Protected Overrides Sub Finalize()
        WriteLog(String.Format("RWID({0}) ReceiptWorker destroyed", myRWID), POSLoggerSeverity.Debug)
        Console.WriteLine("Worker Destroyed")
    End Sub

    ''' <summary>
    ''' Raised by the scale connection when a barcode is read, and works on CachedReceiptEntity, the
    ''' last receipt seen by ReceiptItemCountChanged; before any receipt change has arrived, the
    ''' scan is only logged.
    ''' </summary>
    Private Sub BarcodeScanned(ByVal sender As System.Object, ByVal e As ScaleCommunication.BarcodeScannedArgs)
        If CachedReceiptEntity IsNot Nothing Then
            WriteLog("BarcodeScanned.HandleScan() --- ", POSLoggerSeverity.Debug)
            Dim documentItems As IPOSDocumentItems = CType(CachedReceiptEntity, IPOSDocumentItems)
            Dim ItemInfo As ScannedItemInfo = ParseRandomWeightBarcode(QBPOSDocumentType.SalesReceipt, e.Barcode)

            ' Barcodes that do not parse as random-weight data, or parse with an empty item UPC,
            ' are added exactly as scanned so the host looks them up as a normal item.
            If ItemInfo Is Nothing OrElse ItemInfo.itemUPC = String.Empty Then
                'UPC is not convertable to RW data
                'Is it intended to be found by UPC lookup?
                documentItems.AddItem(e.Barcode)
                Return
            Else
                'Does the UPC return only one result from QBPOS API, or should it be run through Misc Item sale?
                If getAppSetting("LookupMatchingUPC") Then
                    'user has chosen to lookup all UPCs and convert to RW results

                    Dim matchedUPC As Long = FindItemByUPC(_service, e.Barcode)
                    ' With LookupMatchingUPC on, a full barcode that matches an existing item (a
                    ' result above zero) is sold as that item, and its random-weight data is
                    ' ignored.
                    If matchedUPC > 0 Then
                        documentItems.AddItem(e.Barcode)
                        Return
                    End If
                End If
                'Treating as Random Weight Barcode and Converting to MISC SKU
                _whenScanHandled.OnNext(ItemInfo)
                ' An item UPC of "00000" is added as the fixed numeric item instead of being
                ' looked up by its text.
                If ItemInfo.itemUPC = "00000" Then
                    documentItems.AddItem(1000000009L)
                Else
                    documentItems.AddItem(ItemInfo.itemUPC)
                End If
            End If
        Else
            WriteLog("AbilityScaleReceiptWorker.BarcodeScanned() --- CachedReceiptEntity Is Null, Unable to add Misc Item", POSLoggerSeverity.Error)
        End If
    End Sub


    ''' <summary>
    ''' Called from the Do step of the scan pipeline; exceptions are caught here because an
    ''' exception escaping Do would end the subscription and no later scan would be paired.
    ''' </summary>
    Private Sub UpdateQuantity(ByVal data As Tuple(Of ScannedItemInfo, IPOSEntity))
        Try
            ' The four field names tell UpdateDocumentQuantities which receipt fields hold
            ' quantity, extended price, line price and base price.
            UpdateDocumentQuantities(QBPOSDocumentType.SalesReceipt, data, _service, "Qty", "ExtPrc", "InvcItemPrc", "QBPrc1")
        Catch ex As Exception
            WriteLog("AbilityScaleReceiptWorker.UpdateQuantity() --- " & ex.Message, POSLoggerSeverity.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Handler for WeightReceivedFromScale, showing the latest Weight and UoM in the first display
    ''' slot.
    ''' </summary>
    Private Sub UpdateDisplayedWeight()
        If ScaleDisplay IsNot Nothing Then
            ScaleDisplay.UpdateWeight(1, Weight, UoM)
        End If
    End Sub

    Private Sub ScaleStoppedResponding()
        If ScaleDisplay IsNot Nothing Then
            ' In disco scale mode a silent scale hides the display; otherwise the display stays up
            ' and shows "No Scale" with an empty unit.
            If getAppSetting("EnableDiscoScaleMode") Then
                ScaleDisplay.HideWindow()
            Else
                ScaleDisplay.UpdateWeight(1, "No Scale", String.Empty)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Runs every 250 ms and keeps the scale display shown while the scale is connected, top-most
    ''' only while the POS or one of the add-on's own windows is in the foreground.
    ''' </summary>
    Private Sub tmrShowScaleWindow_Tick(sender As Object, e As EventArgs)
        Try
            If Not IsNothing(ScaleDisplay) Then
                Dim ThisStepsForegroundWindowHandle As IntPtr = GetForegroundWindow()

                If IsConnected Then ScaleDisplay.ShowWindow()

                ' A zero handle means no window is in the foreground, and TopMost is then left
                ' unchanged.
                If ThisStepsForegroundWindowHandle <> Nothing Then
                    Try


                        'If the active window is POS or the scale window then set the scale display top most
                        If ThisStepsForegroundWindowHandle = POShandle OrElse _
                               ThisStepsForegroundWindowHandle = ScaleDisplay.Handle OrElse _
                               ThisStepsForegroundWindowHandle = WeightPromptHandle OrElse _
                               ThisStepsForegroundWindowHandle = TruckTareHandle OrElse _
                               ThisStepsForegroundWindowHandle = SimpleTareHandle OrElse _
                               ThisStepsForegroundWindowHandle = PromptDisplayHandle Then
                            ' TopMost is assigned only when it differs, so the window is not reset
                            ' four times a second.
                            If Not ScaleDisplay.TopMost Then ScaleDisplay.TopMost = True
                        Else
                            ' Clearing TopMost when another application is in front keeps the
                            ' scale display from covering it.
                            If (ScaleDisplay.TopMost) Then ScaleDisplay.TopMost = False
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
    ''' For a new, modified receipt whose tender changed, finds truck lines by the "Truck ID:" text
    ''' in Desc2 and stores the lighter of their in and out weights as that truck's tare.
    ''' </summary>
    Public Sub ReceiptTenderChanged(ByVal posEntity As IPOSEntity)
        Dim IsNew As Boolean = posEntity.IsNew
        Dim IsModified As Boolean = posEntity.IsModified
        Try
            If IsModified And IsNew Then
                Dim posDocument As IPOSDocumentItems = CType(posEntity, IPOSDocumentItems)
                Dim posItem As IPOSData
                For Each posItem In posDocument.Items

                    Dim truck As New StoredTareInfo
                    Dim itemDesc As String = posItem.GetFieldValue(Of String)("Desc2")

                    If InStr(itemDesc, "Truck ID:") <> 0 Then
                        'Check for Truck ID
                        Dim startIndex As Integer = InStr(itemDesc, "Truck ID:") + 10
                        ' If "Time In:" is missing, the end is 0, the Mid length goes negative and
                        ' Mid throws; the Catch at the end of the method then ends the loop for
                        ' the whole receipt.
                        Dim endIndex As Integer = InStr(startIndex, itemDesc, "Time In:")
                        truck.UniqueLookUp = Trim(Mid(itemDesc, startIndex, endIndex - startIndex - 1))
                        If truck.UniqueLookUp <> String.Empty Then
                            'get weights
                            startIndex = InStr(itemDesc, "Weight In:") + Len("Weight In: ")
                            endIndex = InStr(startIndex, itemDesc, "Time Out:")
                            ' Mid returns text that is converted to Double implicitly, so
                            ' non-numeric text between the labels throws and stops the loop.
                            Dim WeightIn As Double = Mid(itemDesc, startIndex, endIndex - startIndex - 1)

                            startIndex = InStr(itemDesc, "Weight Out:") + Len("Weight Out: ")
                            endIndex = InStr(startIndex, itemDesc, "Net Weight:")
                            Dim WeightOut As Double = Mid(itemDesc, startIndex, endIndex - startIndex - 1)

                            Dim tareWeight As Double
                            ' The smaller weight is the tare. Example: in 32000 and out 14500
                            ' gives a tare of 14500, whichever pass was first.
                            If WeightIn <= WeightOut Then tareWeight = WeightIn Else tareWeight = WeightOut
                            ' The stored truck record replaces the parsed one, so UniqueLookUp,
                            ' UID and the customer now come from FindTruckTare.
                            truck = FindTruckTare(truck.UniqueLookUp)
                            If truck.allowAutoUpdate Then
                                Dim UpdateCustSid As Boolean = False
                                If truck.UID <> Nothing Then
                                    ' A truck with no customer is linked to the receipt's bill-to
                                    ' customer, and UpdateCustSid asks SaveTareToTruck to store
                                    ' that link as well.
                                    If truck.CustomerListID = Nothing Then
                                        truck.CustomerListID = CachedReceiptEntity.GetFieldValue(Of Long)("BillToCustSID")
                                        UpdateCustSid = True
                                    End If
                                    SaveTareToTruck(truck.UID, tareWeight, truck.CustomerListID, UpdateCustSid)
                                End If
                            End If
                        End If
                    End If
                Next
            End If
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Runs on the delay thread and returns whether weighing may go ahead. It returns False as soon
    ''' as one line has been given an origin and destination, True when no line needed a prompt or
    ''' every prompt gave no results, and False on any exception.
    ''' </summary>
    Private Function PromptforSOOriginDest(ByRef MainPOSThreadDispatcher As Dispatcher) As Boolean
        Try
            Dim LineItemDocument As IPOSDocumentItems = CType(CachedReceiptEntity, IPOSDocumentItems)
            Dim posItem As IPOSData
            For Each posItem In LineItemDocument.Items

                Dim lineScaleFields As ScaleFields = ParseScaleFieldsFromItemDescription(posItem.GetFieldString("Desc2"))

                ' A line is prompted when either value is empty; only the first such line is
                ' handled per call because of the Return False below.
                If lineScaleFields.Destination = String.Empty Or lineScaleFields.Origin = String.Empty Then
                    Dim prompts As New List(Of frmPromptDisplay.PopUpPrompt)
                    Dim itemName As String
                    Dim Results As List(Of String)
                    prompts.Add(New frmPromptDisplay.PopUpPrompt("Origin", True))
                    prompts.Add(New frmPromptDisplay.PopUpPrompt("Destination", True))
                    itemName = posItem.GetFieldString("Desc1")

                    'send the prompt to the POS's Main thread. It can handle the UI thread blocking.
                    MainPOSThreadDispatcher.Invoke(Sub()
                                                       Dim pd As New frmPromptDisplay(prompts, True, String.Format("{0} - Information Required", itemName))
                                                       pd.ShowDialog()
                                                       Results = pd.Results
                                                       pd.Close()
                                                       pd.Dispose()
                                                   End Sub)
                    If Results IsNot Nothing Then
                        lineScaleFields.Origin = Results(0)
                        lineScaleFields.Destination = Results(1)
                        ' Desc2 is rebuilt as "Origin: x", a new line, " Destination: y", a new
                        ' line, then the original text, in the form
                        ' ParseScaleFieldsFromItemDescription reads back on the next change.
                        posItem.SetFieldString("Desc2", String.Format("Origin: {1}{0} Destination: {2}{0}{3}", vbNewLine, lineScaleFields.Origin, lineScaleFields.Destination, lineScaleFields.OriginalString))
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
    ''' Handler for every sales-receipt change. It caches the receipt, then acts on the selected
    ''' line of a new, modified receipt: surcharge lines are priced, lines on a truck receipt take
    ''' their weights from the header comments, scale lines are weighed and tared, and other lines
    ''' lose an earlier weight marker.
    ''' </summary>
    Public Sub ReceiptItemCountChanged(ByVal posEntity As IPOSEntity)

        Dim IsNew As Boolean = posEntity.IsNew
        Dim IsModified As Boolean = posEntity.IsModified
        Dim canWeigh As Boolean = False

        ' Set for the whole handler and cleared at its normal and error exits, so other code can
        ' tell a receipt change is being processed.
        _gReceiptWorkerIsRunning = True

        Try
            ' Cached before any setting is checked so that BarcodeScanned and
            ' PromptforSOOriginDest have a receipt even when the scale is disabled.
            CachedReceiptEntity = posEntity
        Catch ex As Exception

        End Try

        If getAppSetting("EnableScale") Then
            Try
                If IsModified And IsNew Then
                    Dim PosDoc As IPOSDocumentItems = CType(posEntity, IPOSDocumentItems)
                    If PosDoc.SelectedItem IsNot Nothing Then


                        Dim ScaleSearchField As String = getAppSetting("ScaleSearchField")
                        ' The search text, UoM setting and field text are lower-cased so that the
                        ' Contains and Equals tests below ignore case.
                        Dim ScaleSearchText As String = getAppSetting("ScaleSearchText").ToLower
                        Dim ScaleUoMValue As String = getAppSetting("ScaleUoMValue").ToLower()
                        ' Concatenating with String.Empty turns a Nothing field into an empty
                        ' string, so later string calls do not fail on a missing value.
                        Dim Desc1 As String = String.Empty & PosDoc.SelectedItem.GetFieldString("Desc1")
                        Dim Desc2 As String = String.Empty & PosDoc.SelectedItem.GetFieldString("Desc2")
                        Dim SoLookup As String = String.Empty & posEntity.GetFieldString("SOLookup")
                        Dim ScaleFieldText As String = String.Empty & PosDoc.SelectedItem.GetFieldString(ScaleSearchField)
                        ScaleFieldText = ScaleFieldText.ToLower
                        Dim Units As String = String.Empty
                        If PosDoc.SelectedItem.GetFieldString("UnitOfMeasure") IsNot Nothing Then Units = PosDoc.SelectedItem.GetFieldString("UnitOfMeasure").ToLower

                        If getAppSetting("EnableOriginDestination") Then
                            'Check if Origin/Destination is enabled. If enabled check if a SO is being converted.
                            If SODelayThreadExists = False And (OriginDestinationSODelay Is Nothing OrElse Not OriginDestinationSODelay.Status = TaskStatus.Running) Then
                                SODelayThreadExists = True
                                ' The setting is read as Double and stored in an Integer, so a
                                ' fractional value is rounded to a whole number of seconds.
                                Dim SOConversionDelay As Integer = CDbl(getAppSetting("SoConversionDelay"))
                                Dim MainPOSThreadDispatcher As Dispatcher = System.Windows.Threading.Dispatcher.CurrentDispatcher
                                ' The thread polls every 300 ms until SoConversionDelay seconds
                                ' have passed since the worker was created, then prompts for
                                ' origin and destination; canWeigh is captured by the lambda and
                                ' set from this thread, and is read only after the wait loop
                                ' below.
                                Dim OriginDestinationThread As New Threading.Thread(Sub()
                                                                                         While DateDiff(DateInterval.Second, ReceiptWorkerTimeCreated, Now) < SOConversionDelay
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
                                                                                         Else
                                                                                             WriteLog(" --- QBPOSAddon.EditReceiptState.ReceiptItemCountChanged(Finished waiting for SO conversion)", POSLoggerSeverity.Info)
                                                                                             canWeigh = PromptforSOOriginDest(MainPOSThreadDispatcher)
                                                                                             SODelayThreadExists = False
                                                                                         End If

                                                                                     End Sub)
                                OriginDestinationThread.Start()
                                ' Waits for the thread to end, pumping messages so that the prompt
                                ' it invokes on this thread's dispatcher can run.
                                While OriginDestinationThread.IsAlive
                                    Threading.Thread.Sleep(100)
                                    Application.DoEvents()
                                End While
                            End If
                        Else
                            canWeigh = True
                        End If
                        Dim lineScaleFields As ScaleFields = ParseScaleFieldsFromItemDescription(PosDoc.SelectedItem.GetFieldString("Desc2"))
                        ' A line whose scale field contains the surcharge text is a surcharge line
                        ' and is priced, not weighed.
                        If ScaleFieldText.ToLower.Contains(getAppSetting("SurchargeSearchText").ToLower) Then
                            Try
                                Dim SurchargePercent As Double = 0
                                If (IsNumeric(PosDoc.SelectedItem.GetFieldString(getAppSetting("SurchargePercentFieldName")))) Then
                                    Try
                                        SurchargePercent = PosDoc.SelectedItem.GetFieldString(getAppSetting("SurchargePercentFieldName"))
                                    Catch x As Exception
                                    End Try
                                    ' Example: a percent field of 0.05 and a subtotal of 210 give
                                    ' 10.5, which Math.Round turns into 10 because it rounds
                                    ' halves to even.
                                    Dim SurchargeLineTotal As Double = Math.Round(SurchargePercent * posEntity.GetFieldValue(Of Double)("Subtotal"))
                                    ' The price is written only while the line price is still 0,
                                    ' so a price already set or edited by hand is kept; the second
                                    ' test always holds once the first does unless the rounded
                                    ' total is also 0.
                                    If PosDoc.SelectedItem.GetFieldValue(Of Double)("InvcItemPrc") = 0 _
                                    AndAlso PosDoc.SelectedItem.GetFieldValue(Of Double)("InvcItemPrc") <> SurchargeLineTotal Then
                                        ' The value written is the unrounded product, 10.5 in the
                                        ' example above, not SurchargeLineTotal.
                                        PosDoc.SelectedItem.SetFieldValue(Of Double)("InvcItemPrc", SurchargePercent * posEntity.GetFieldValue(Of Double)("Subtotal"))
                                    End If
                                End If

                                ' A surcharge line stops here, so it never reaches the truck or
                                ' weighing branches or the tare clear at the end; the running flag
                                ' is cleared first.
                                _gReceiptWorkerIsRunning = False
                                Exit Sub
                            Catch ex As Exception
                                WriteErrorLog(" --- QBPOSAddon.EditReceiptState.ReceiptItemCountChanged(Surcharge) --- " & ex.Message)
                                _gReceiptWorkerIsRunning = False
                                Exit Sub
                            End Try
                        ElseIf posEntity.GetFieldString("Comments") IsNot Nothing AndAlso posEntity.GetFieldString("Comments").Contains("Truck ID: ") Then
                            If ScaleFieldText.Contains(ScaleSearchText) = True Then
                                'get truck id from header
                                Dim TruckTareComments As String
                                Dim Commentstring As String = posEntity.GetFieldString("Comments")
                                Dim Commentstart As Integer = InStr(Commentstring, "/*")
                                Dim Commentend As Integer = InStr(Commentstring, "*/")
                                TruckTareComments = Mid(Commentstring, 1, Commentstart - 1) & Mid(Commentstring, Commentend + 2)

                                Commentstart = InStr(Commentstring, "Truck ID: ") + Len("Truck ID: ")
                                Commentend = InStr(Commentstart, Commentstring, "Time In: ")
                                ' Each field runs from just after its label to one character
                                ' before the next label; as with the tender parser, a missing
                                ' label makes Mid throw and the outer Catch logs it.
                                lineScaleFields.TruckID = Mid(Commentstring, Commentstart, Commentend - Commentstart - 1)

                                Commentstart = InStr(Commentstring, "Time In: ") + Len("Time In: ")
                                Commentend = InStr(Commentstart, Commentstring, "Truck Weight: ")
                                lineScaleFields.TimeIn = Mid(Commentstring, Commentstart, Commentend - Commentstart - 1)

                                Commentstart = InStr(Commentstring, "Truck Weight: ") + Len("Truck Weight: ")
                                ' The end label is the next "Weight " after the truck weight,
                                ' which matches either "Weight In: " or "Weight Out: ".
                                Commentend = InStr(Commentstart, Commentstring, "Weight ")
                                Dim TruckWeight As String = Mid(Commentstring, Commentstart, Commentend - Commentstart - 1)

                                Commentstart = InStr(Commentstring, "Weight In: ")
                                If Commentstart = 0 Then
                                    Commentstart = InStr(Commentstring, "Weight Out: ")
                                    If Commentstart <> 0 Then
                                        Commentstart = Commentstart + Len("Weight Out: ")
                                        Commentend = InStr(Commentstart, Commentstring, "*/")
                                        lineScaleFields.WeightOut = Mid(Commentstring, Commentstart, Commentend - Commentstart - 1)
                                    End If
                                Else
                                    Commentstart = Commentstart + Len("Weight In: ")
                                    Commentend = InStr(Commentstart, Commentstring, "*/")
                                    lineScaleFields.WeightIn = Mid(Commentstring, Commentstart, Commentend - Commentstart - 1)
                                End If
                                ' Whichever weight the comment carried as non-zero keeps its
                                ' value, and the truck weight becomes the other one.
                                If (CDbl(lineScaleFields.WeightIn) <> 0) Then
                                    lineScaleFields.WeightOut = TruckWeight
                                ElseIf (CDbl(lineScaleFields.WeightOut) <> 0) Then
                                    lineScaleFields.WeightIn = TruckWeight
                                End If
                                lineScaleFields.TimeOut = DateAndTime.Now.ToShortDateString & " " & DateAndTime.Now.ToShortTimeString

                                Dim ItemUoM As String = GetItemUoM(_service, PosDoc.SelectedItem.GetFieldValue(Of Long)("ItemSID"))

                                'Log new truck line item info
                                LogTruckScaleLineItem(posEntity.GetFieldValue(Of Long)("DocSID"), posEntity.GetFieldValue(Of Integer)("InvcNum"),
                                                      DateAndTime.Now.ToString, Desc1, lineScaleFields.TruckID, CDbl(lineScaleFields.WeightIn), lineScaleFields.TimeIn, TruckWeight, lineScaleFields.TimeOut)
                                PosDoc.SelectedItem.SetFieldString("Desc2", FormatTruckScaleLineItemDesc(lineScaleFields, ItemUoM, True, True))

                                ' Qty becomes the weight difference converted by ConvertedQty to
                                ' the item's unit of measure.
                                PosDoc.SelectedItem.SetFieldValue(Of Double)("Qty", CType(lineScaleFields.ConvertedQty(ItemUoM), Double))
                                posEntity.SetFieldString("Comments", TruckTareComments)
                            End If
                        ElseIf ScaleFieldText.Contains(ScaleSearchText) And canWeigh Then
                            'Track if the unit of measure is the same of the one set in the API setings
                            If Units.Equals(ScaleUoMValue) _
                                             OrElse ScaleUoMValue.Equals("all") _
                                             OrElse ScaleUoMValue.Equals("not in use") Then

                                'Make sure the qty has not already been updated for this weight
                                If InStr(Desc2, "*W", CompareMethod.Text) <> 0 Then
                                    'Do nothing It was marked gross 0 for kiosk to update weight, so do not blank it
                                Else
                                    Try
                                        ' A line that already has a non-zero quantity is reset to
                                        ' 0 in this pass instead of being weighed.
                                        If PosDoc.SelectedItem.GetFieldValue(Of Double)("Qty") <> 0 Then
                                            'If the Item already has a Weight Value, Set it to 0
                                            PosDoc.SelectedItem.SetFieldValue(Of Double)("Qty", 0)

                                        Else

                                            ' Leaves at once while another change for this worker
                                            ' is already waiting on a weight or tare dialog.
                                            If itemNeedsWeight Then
                                                Exit Sub
                                            End If
                                            itemNeedsWeight = True

                                            'Read the scale weight
                                            Dim Weight As Decimal = ScaleManagment.ReadSharedScaleWeight(True, getAppSetting("StableWeightTimeout"))
                                            Dim GrossWeight As Decimal = Weight
                                            If Weight > 0 Then

                                                WriteLog(" --- Called ReceiptItemCountChanged. Weight:= " & Weight.ToString(), POSLoggerSeverity.Info)
                                                Dim PromptedForTare As Boolean = False
                                                Try
                                                    ' PromptForTare is compared to the exact text
                                                    ' "True", unlike the other flags, which are
                                                    ' converted to Boolean.
                                                    If getAppSetting("PromptForTare") = "True" Then
                                                        If getAppSetting("AllowManualTares") Then
                                                            'Prompt for the tare.
                                                            ScaleDisplay.HideWindow()
                                                            ' gPromptedTareValue is cleared before each dialog,
                                                            ' so a tare above zero afterward means the user
                                                            ' chose one in this dialog.
                                                            gPromptedTareValue.Clear()
                                                            Dim trucktarewindow As New frmPromptTare(posEntity.GetFieldValue(Of Long)("BillToCustSID"))
                                                            trucktarewindow.FocusThisForm(getAppSetting("TareWindowFocusDelay"))
                                                            trucktarewindow.ShowDialog()
                                                            trucktarewindow.Dispose()
                                                            ScaleDisplay.ShowWindow()
                                                            If gPromptedTareValue.TareValue > 0 Then PromptedForTare = True
                                                        Else
                                                            ScaleDisplay.HideWindow()
                                                            gPromptedTareValue.Clear()
                                                            Dim frmTares As New frmStoredTares("Select", posEntity.GetFieldValue(Of Long)("BillToCustSID"), "")
                                                            APP_Display.Display.CenterByHWND(POShandle, frmTares, False, 0)
                                                            frmTares.ShowDialog()
                                                            frmTares.Dispose()
                                                            ScaleDisplay.ShowWindow()
                                                            If gPromptedTareValue.TareValue > 0 Then PromptedForTare = True
                                                        End If
                                                    End If
                                                Catch ex As Exception

                                                End Try
                                                If getAppSetting("AllowScrapFunctions") Then
                                                    ' Scrap mode uses whatever tare gPromptedTareValue
                                                    ' holds and keeps the size of the difference.
                                                    ' Example: 1200 gross with 1000 tare gives 200, and
                                                    ' 800 gross with 1000 tare also gives 200.
                                                    If Convert.ToDouble(Weight) >= gPromptedTareValue.TareValue Then
                                                        Weight = Convert.ToDouble(Weight) - gPromptedTareValue.TareValue

                                                    Else
                                                        Weight = gPromptedTareValue.TareValue - Convert.ToDouble(Weight)
                                                    End If
                                                Else
                                                    ' Outside scrap mode the net weight never goes below
                                                    ' zero. Example: 1200 gross less a 1000 tare gives
                                                    ' 200, while 800 gross gives 0; GlobalTare is used
                                                    ' the same way when no tare was prompted.
                                                    If PromptedForTare Then
                                                        If Convert.ToDouble(Weight) - gPromptedTareValue.TareValue > 0 Then
                                                            Weight = Convert.ToDouble(Weight) - gPromptedTareValue.TareValue
                                                        Else
                                                            Weight = 0
                                                        End If
                                                    Else
                                                        'subtract the Global Tare value
                                                        If (Weight - getAppSetting("GlobalTare")) > 0 Then
                                                            Weight = Weight - getAppSetting("GlobalTare")
                                                        Else
                                                            Weight = 0
                                                        End If
                                                    End If
                                                End If

                                                Dim StoreQtyForDocument As Double = 0
                                                Dim UoM As String = GetItemUoM(_service, PosDoc.SelectedItem.GetFieldValue(Of Long)("ItemSID"))
                                                ' The unit is lower-cased before the Select, so
                                                ' TonUOM and MetricTonUOM match only when their
                                                ' settings are lower-case. Example: 3000 with the
                                                ' ton unit gives 1.5, and 4409.2452436 with the
                                                ' metric ton unit gives 2; any other unit keeps the
                                                ' net weight.
                                                Select Case UoM.ToLower
                                                    Case getAppSetting("TonUOM")
                                                        StoreQtyForDocument = CDec(Weight / 2000)
                                                    Case getAppSetting("MetricTonUOM")
                                                        StoreQtyForDocument = CDec(Weight / 2204.6226218)
                                                    Case Else
                                                        StoreQtyForDocument = CDec(Weight)
                                                End Select

                                                If StoreQtyForDocument <> 0 Then
                                                    ' Rounding to five decimals turns 1234.567891 into
                                                    ' 1234.56789 before the value goes into Qty.
                                                    StoreQtyForDocument = Math.Round(StoreQtyForDocument, 5)
                                                End If

                                                PosDoc.SelectedItem.SetFieldValue(Of Double)("Qty", CDec(StoreQtyForDocument))

                                                If getAppSetting("UseQuantityDiscounts") Then
                                                    ' With quantity discounts on, the line price comes
                                                    ' from priceFromQuantity using the net weight, not
                                                    ' the converted quantity.
                                                    Dim NetDiscountedPrice As Decimal = priceFromQuantity(_service, Weight, PosDoc.SelectedItem.GetFieldValue(Of Long)("ItemSID").ToString())
                                                    PosDoc.SelectedItem.SetFieldValue(Of Double)("InvcItemPrc", NetDiscountedPrice)
                                                End If
                                                lineScaleFields.TimeIn = DateAndTime.Now.ToShortDateString & " " & DateAndTime.Now.ToShortTimeString        'set the time in to now.
                                                ' Desc2 records the gross reading as WeightIn and
                                                ' the tare used as WeightOut, either the prompted
                                                ' tare or GlobalTare.
                                                lineScaleFields.WeightIn = CStr(GrossWeight)
                                                If PromptedForTare Then
                                                    lineScaleFields.WeightOut = gPromptedTareValue.TareValue.ToString()
                                                Else
                                                    lineScaleFields.WeightOut = getAppSetting("GlobalTare")
                                                End If
                                                ' The current Desc2 is kept as OriginalString so the
                                                ' formatted description can carry the original text.
                                                lineScaleFields.OriginalString = PosDoc.SelectedItem.GetFieldString("Desc2")
                                                If getAppSetting("RecordTareInDesc") Then
                                                    If getAppSetting("AllowScrapFunctions") Then
                                                        PosDoc.SelectedItem.SetFieldString("Desc2", FormatTruckScaleLineItemDesc(lineScaleFields, UoM, True, True))
                                                        'Log weight 
                                                        LogTruckScaleLineItem(posEntity.GetFieldValue(Of Long)("DocSID"), posEntity.GetFieldValue(Of Integer)("InvcNum"),
                                                              DateAndTime.Now.ToString, Desc1, gPromptedTareValue.UniqueLookUp, CDbl(Weight), lineScaleFields.TimeIn, gPromptedTareValue.TareValue, lineScaleFields.TimeOut)
                                                    Else
                                                        PosDoc.SelectedItem.SetFieldString("Desc2", FormatTruckScaleLineItemDesc(lineScaleFields, UoM, True, False))
                                                    End If
                                                Else
                                                    PosDoc.SelectedItem.SetFieldString("Desc2", FormatTruckScaleLineItemDesc(lineScaleFields, UoM, False, False))
                                                End If
                                                ' Marks that this worker wrote a weight, so a later
                                                ' non-scale change can undo the " *W" marker.
                                                ItemAltered = True
                                            ElseIf posEntity Is Nothing Or _service Is Nothing Then
                                                WriteErrorLog(" --- QBPOSAddon.EditReceiptState.ReceiptItemCountChanged(No weight but no service) --- ")
                                            Else
                                                ' With no positive weight the line is removed from
                                                ' the receipt, and the message appears only while at
                                                ' least one worker is still live.
                                                PosDoc.DeleteItem(PosDoc.SelectedItem)
                                                If RWCurrent > 0 Then
                                                    _service.ShowMessage("No weight was received from the scale. Item was removed from the receipt.")
                                                    WriteErrorLog(" --- QBPOSAddon.EditReceiptState.ReceiptItemCountChanged(No weight) --- ")
                                                End If
                                            End If
                                            ' Cleared on both the weighed and the no-weight paths,
                                            ' and by the Catch below, so the next scale line can
                                            ' be weighed.
                                            itemNeedsWeight = False
                                        End If
                                    Catch ex As Exception
                                        itemNeedsWeight = False
                                        WriteErrorLog(" --- QBPOSAddon.EditReceiptState.ReceiptItemCountChangedSetFields() --- " & ex.Message)

                                    End Try

                                End If
                            End If
                        Else
                            'reset to unaltered because it has been changed back to the original quantity in the next line
                            If ItemAltered Then
                                'Check to make sure it is still has the W for weight
                                If InStr(Desc2, "*W", CompareMethod.Text) <> 0 Then
                                    PosDoc.SelectedItem.SetFieldString("Desc2", Desc2.Replace(" *W", String.Empty))
                                    PosDoc.SelectedItem.SetFieldString("Qty", "0")
                                    ItemAltered = False
                                End If
                            End If

                        End If
                    End If
                End If
            Catch ex As Exception
                ' An error here ends the handler early, so the scrap-mode tare clear below is
                ' skipped for this change.
                WriteErrorLog(" --- QBPOSAddon.EditReceiptState.ReceiptItemCountChanged() --- " & ex.Message)
                _gReceiptWorkerIsRunning = False
                Return
            End Try

            ' In scrap mode the tare is cleared after each handled change so the next weighing
            ' does not reuse it.
            If getAppSetting("AllowScrapFunctions") Then
                If gPromptedTareValue.TareValue > 0 Then gPromptedTareValue.Clear()
            End If

        End If
        _gReceiptWorkerIsRunning = False
    End Sub

End Class
End Namespace
