' Intercepts text scans on the sales receipt and decodes random-weight and truck-ticket barcodes
' before the host looks up an item. A decoded scan is pushed into _whenScanHandled and the handler
' returns the decoded UPC. The pipeline built in the constructor pairs each pushed scan with the
' next sales-receipt change and passes the pair to UpdateQuantity. Dispose ends that pairing.
Imports Intuit.RSG.AddonContracts
Imports Intuit.RSG.AddonContracts.Host
Imports System.Reactive.Linq
Imports System.ComponentModel.Composition
Imports System.Reactive.Subjects

Namespace AbilityScaleQBPOSAddon
<ScanHandlerMetadata(Area:=POSArea.SalesReceipt, ScanType:=POSScanType.Text)>
<Export(GetType(IScanHandler))>
Public Class AbilityScaleReceiptScanHandler
    Implements IScanHandler
    ''' <summary>
    ''' The composition container fills this field after construction, so the constructor uses its
    ''' service parameter instead.
    ''' </summary>
    <Import> _
    Private _service As IPOSService
    <ImportingConstructor> _
    Public Sub New(service As IPOSService)
        Try
            APP_Common.WriteLog("AbilityScaleReceiptScanHandler Created", APP_Common.POSLoggerSeverity.Debug)
            Dim receiptChanged As IObservable(Of IPOSEntity) = service.WhenDocumentChanged.Where(Function(x) x.SchemaType = POSSchemaType.SalesReceipt)
            ' SelectMany subscribes to receiptChanged.Take(1) for each pushed scan, which pairs
            ' the scan with the first receipt change that follows it. Two scans pushed before any
            ' change both pair with that same change.
            _subscription = _whenScanHandled.SelectMany(Function(ScanedInfo) receiptChanged.Take(1), Function(ScanedInfo As ScannedItemInfo, entity As IPOSEntity) Tuple.Create(Of ScannedItemInfo, IPOSEntity)(ScanedInfo, entity)).Do(AddressOf UpdateQuantity).Subscribe()
        Catch ex As Exception
            APP_Common.WriteLog("AbilityScaleReceiptScanHandler.New() --- " & ex.Message, APP_Common.POSLoggerSeverity.Error)
        End Try
    End Sub
    Public Function HandleScan(scan As String) As String Implements IScanHandler.HandleScan
        Try
            Dim isTruckTicket As Boolean = False
            Dim Data As ScannedItemInfo = Nothing
            ' Without a valid license or with the setting off, the scan goes back to the host
            ' untouched.
            If APP_Globals.IntegratedScaleLicenseIsValid = False Or APP_Config.getAppSetting("EnableRandomWeight") = False Then
                APP_Common.WriteLog("AbilityScaleReceiptScanHandler.HandleScan() --- Scan handler is disabled", APP_Common.POSLoggerSeverity.Debug)
                Return scan
            End If
            Try
                APP_Common.WriteLog("AbilityScaleReceiptScanHandler.HandleScan() --- Entered Scan handler", APP_Common.POSLoggerSeverity.Debug)
                ' An empty scan makes Substring throw. The inner catch logs it and leaves Data
                ' Nothing, so the scan is returned unchanged.
                If scan.Substring(0, 1).ToLower = "t" Then
                    If APP_Config.getAppSetting("AllowScrapFunctions") Then
                        isTruckTicket = APP_Common.ParseTruckBarcode(scan, _service, "BillToCustSID", "Comments")
                    Else
                        _service.ShowMessage("Integrated Scale doesnt seem to be configured to use truck functions at this time, Please contact Contoso Systems")
                    End If
                Else
                    Data = APP_Common.ParseRandomWeightBarcode(APP_Common.QBPOSDocumentType.SalesReceipt, scan)
                End If
            Catch ex As Exception
                APP_Common.WriteErrorLog(Now.ToString & " --- AbilityScaleReceiptScanHandler.HandleScan(mid) --- " & ex.Message)
            End Try
            ' A truck ticket that ParseTruckBarcode reports handled is consumed with an empty
            ' string. Any other undecoded scan is returned as is.
            If Data Is Nothing OrElse Data.itemUPC = String.Empty Then
                If isTruckTicket Then
                    APP_Common.WriteLog("AbilityScaleReceiptScanHandler.HandleScan() --- Haunted Handle return Empty", APP_Common.POSLoggerSeverity.Debug)
                    Return String.Empty
                End If
                APP_Common.WriteLog("AbilityScaleReceiptScanHandler.HandleScan() --- Haunted Handle return Scan 2", APP_Common.POSLoggerSeverity.Debug)
                Return scan
            ElseIf Data.itemUPC = "00000" Then
                If APP_Globals.CachedReceiptEntity IsNot Nothing Then
                    ' Data is pushed before AddItem so that the receipt change following the add
                    ' can be paired with it.
                    _whenScanHandled.OnNext(Data)
                    CType(APP_Globals.CachedReceiptEntity, IPOSDocumentItems).AddItem(1000000009L)
                Else
                    APP_Common.WriteLog("AbilityScaleReceiptScanHandler.HandleScan() --- CachedReceiptEntity Is Null, Unable to add Misc Item", APP_Common.POSLoggerSeverity.Error)
                End If
                APP_Common.WriteLog("AbilityScaleReceiptScanHandler.HandleScan() --- Haunted Handle return Empty", APP_Common.POSLoggerSeverity.Debug)
                Return String.Empty
            End If

            ' A scan that already matches an item UPC is returned as scanned with nothing pushed,
            ' so no quantity update follows.
            If APP_Config.getAppSetting("LookupMatchingUPC") Then
                'Check the DB for the UPC. If such UPC exists send the original scan.
                If APP_Common.FindItemByUPC(_service, scan) > 0 Then
                    APP_Common.WriteLog("AbilityScaleReceiptScanHandler.HandleScan() --- Haunted Handle return Scan", APP_Common.POSLoggerSeverity.Debug)
                    Return scan
                End If

                _whenScanHandled.OnNext(Data)
                APP_Common.WriteLog("AbilityScaleReceiptScanHandler.HandleScan() --- Haunted Handle return UPC 1", APP_Common.POSLoggerSeverity.Debug)
                Return Data.itemUPC
            End If

            ' Data is pushed before the UPC is returned, so the receipt change that follows is
            ' paired with it.
            _whenScanHandled.OnNext(Data)
            APP_Common.WriteLog("AbilityScaleReceiptScanHandler.HandleScan() --- Haunted Handle return UPC", APP_Common.POSLoggerSeverity.Debug)
            Return Data.itemUPC


        Catch ex As Exception
            APP_Common.WriteLog("AbilityScaleReceiptScanHandler.HandleScan() --- " & ex.Message, APP_Common.POSLoggerSeverity.Error)
        End Try
        Return String.Empty
    End Function
    Private Sub UpdateQuantity(data As Tuple(Of ScannedItemInfo, IPOSEntity))
        ' Errors are caught here because an exception inside Do would reach the pipeline as
        ' OnError and end the subscription for all later scans.
        Try
            APP_Common.UpdateDocumentQuantities(APP_Common.QBPOSDocumentType.SalesReceipt, data, _service, "Qty", "ExtPrc", "InvcItemPrc", "QBPrc1")
        Catch ex As Exception
            APP_Common.WriteLog("AbilityScaleReceiptScanHandler.UpdateQuantity() --- " & ex.Message, APP_Common.POSLoggerSeverity.Error)
        End Try
    End Sub
    Private ReadOnly _subscription As IDisposable
    Private ReadOnly _whenScanHandled As New Subject(Of ScannedItemInfo)
    Protected Overrides Sub Finalize()
        Console.WriteLine("Scan Handler destroyed")
    End Sub
    ''' <summary>
    ''' Unsubscribes from WhenDocumentChanged, so pending or later scans no longer reach
    ''' UpdateQuantity.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        _subscription.Dispose()
        Console.WriteLine("Scan Handler disposed")
    End Sub
End Class
End Namespace
