' Two MEF-exported scan handlers, one for sales receipts and one for weighted-measure vouchers,
' rewrite random-weight and truck-ticket barcodes before the host uses them. HandleScan returns
' one of three things: the scan unchanged, an empty string, or a parsed item UPC. Before it
' returns a parsed UPC or adds the misc item, it pushes the parsed info into a Subject. The
' constructor's Rx pipeline pairs each pushed item with the next document change of the matching
' schema type and passes that pair to UpdateQuantity. A scan therefore has to be pushed before the
' document change it should pair with.
Imports System.ComponentModel.Composition
Imports Intuit.RSG.AddonContracts
Imports Intuit.RSG.AddonContracts.Host
Imports System.Reactive.Subjects
Imports System.Reactive.Linq

<Export(GetType(IScanHandler))>
<ScanHandlerMetadata(ScanType:=POSScanType.Barcode, Area:=POSArea.SalesReceipt)>
Public Class ZenlenixScaleReceiptScanHandler
    Implements IScanHandler


    ''' <summary>
    ''' HandleScan and UpdateQuantity use this imported field, while the constructor works only with
    ''' its own parameter.
    ''' </summary>
    <Import> Dim _service As IPOSService
    ''' <summary>
    ''' Carries parsed scans into the pairing pipeline; pushing here does nothing once the
    ''' subscription is disposed.
    ''' </summary>
    ReadOnly _whenScanHandled As New Subject(Of ScannedItemInfo)()
    ReadOnly _subscription As IDisposable
    <ImportingConstructor> Public Sub New(service As IPOSService)
        Try
            APP_Common.WriteLog("ZenlenixScaleReceiptScanHandler Created", APP_Common.POSLoggerSeverity.Debug)
            ' Document changes of other schema types are filtered out, so a voucher change can
            ' never be paired with a receipt scan.
            Dim filteredSource = From x In service.WhenDocumentChanged Where x.SchemaType = POSSchemaType.SalesReceipt
            ' For each pushed scan, SelectMany subscribes afresh and takes only the first matching
            ' change that arrives after the push. For example, scan A pushed, then receipt change
            ' D1, yields the pair (A, D1); changes that happened before A are never seen.
            Dim changedItems = _whenScanHandled.SelectMany(Function(ScanedInfo) filteredSource.Take(1), Function(ScanedInfo, entity) Tuple.Create(ScanedInfo, entity))
            ' Do runs UpdateQuantity for each pair, and the subscription is kept so Dispose can
            ' stop the pipeline.
            _subscription = changedItems.Do(AddressOf UpdateQuantity).Subscribe()

        Catch ex As Exception
            ' If building the pipeline fails, the error is only logged and _subscription stays
            ' unset.
            APP_Common.WriteLog("ZenlenixScaleReceiptScanHandler.New() --- " & ex.Message, APP_Common.POSLoggerSeverity.Error)
        End Try

    End Sub
    Public Function HandleScan(scan As String) As String Implements IScanHandler.HandleScan
        Try
            Dim isTruckTicket As Boolean = False
            Dim parsedInfo As ScannedItemInfo = Nothing

            ' When the license or the random-weight setting is off, the barcode passes through
            ' untouched.
            If APP_Globals.IntegratedScaleLicenseIsValid = False Or APP_Config.getAppSetting("EnableRandomWeight") = False Then
                APP_Common.WriteLog("ZenlenixScaleReceiptScanHandler.HandleScan() --- Scan handler is disabled", APP_Common.POSLoggerSeverity.Debug)
                Return scan
            End If

            Try
                APP_Common.WriteLog("ZenlenixScaleReceiptScanHandler.HandleScan() --- Entered Scan handler", APP_Common.POSLoggerSeverity.Debug)
                ' A leading t or T marks a truck ticket. An empty scan makes Substring throw, and
                ' the catch below turns that into a pass-through.
                If scan.Substring(0, 1).ToLower <> "t" Then
                    parsedInfo = APP_Common.ParseRandomWeightBarcode(APP_Common.QBPOSDocumentType.SalesReceipt, scan)
                Else
                    If APP_Config.getAppSetting("AllowScrapFunctions") Then
                        ' ParseTruckBarcode's Boolean result decides whether the scan is swallowed
                        ' with an empty return below.
                        isTruckTicket = APP_Common.ParseTruckBarcode(scan, _service, "BillToCustSID", "Comments")
                    Else
                        ' Only a message is shown and isTruckTicket stays False, so the raw scan
                        ' is returned.
                        _service.ShowMessage("Zenlenix Scale doesnt seem to be configured to use truck functions at this time, Please contact Zenlenix Business")
                    End If

                End If

            Catch ex As Exception
                APP_Common.WriteErrorLog(Now.ToString & " --- ZenlenixScaleReceiptScanHandler.HandleScan(mid) --- " & ex.Message)
            End Try

            ' Nothing parsed or an empty UPC means this handler did not claim the scan. A handled
            ' truck ticket gives an empty string; anything else returns the scan as is.
            If parsedInfo Is Nothing OrElse parsedInfo.itemUPC = String.Empty Then
                If isTruckTicket = True Then
                    APP_Common.WriteLog("ZenlenixScaleReceiptScanHandler.HandleScan() --- Haunted Handle return Empty", APP_Common.POSLoggerSeverity.Debug)
                    Return String.Empty
                Else
                    APP_Common.WriteLog("ZenlenixScaleReceiptScanHandler.HandleScan() --- Haunted Handle return Scan 2", APP_Common.POSLoggerSeverity.Debug)
                    Return scan
                End If
            End If

            ' A 00000 UPC adds the misc item to the cached receipt instead of returning a UPC.
            If parsedInfo.itemUPC = "00000" Then
                If APP_Globals.CachedReceiptEntity IsNot Nothing Then
                    ' Pushed before AddItem so the pairing subscription already exists when
                    ' AddItem changes the document.
                    _whenScanHandled.OnNext(parsedInfo)
                    CType(APP_Globals.CachedReceiptEntity, IPOSDocumentItems).AddItem(1000000009) 'misc item
                Else
                    APP_Common.WriteLog("ZenlenixScaleReceiptScanHandler.HandleScan() --- CachedReceiptEntity Is Null, Unable to add Misc Item", APP_Common.POSLoggerSeverity.Error)
                End If
                APP_Common.WriteLog("ZenlenixScaleReceiptScanHandler.HandleScan() --- Haunted Handle return Empty", APP_Common.POSLoggerSeverity.Debug)
                Return String.Empty
            End If

            ' The raw scan is looked up first; a match means it is an ordinary item barcode, so
            ' nothing is queued and no quantity update follows.
            If APP_Config.getAppSetting("LookupMatchingUPC") = True Then
                If APP_Common.FindItemByUPC(_service, scan) > 0 Then
                    APP_Common.WriteLog("ZenlenixScaleReceiptScanHandler.HandleScan() --- Haunted Handle return Scan", APP_Common.POSLoggerSeverity.Debug)
                    Return scan
                End If
                _whenScanHandled.OnNext(parsedInfo)
                APP_Common.WriteLog("ZenlenixScaleReceiptScanHandler.HandleScan() --- Haunted Handle return UPC 1", APP_Common.POSLoggerSeverity.Debug)
                Return parsedInfo.itemUPC
            Else
                _whenScanHandled.OnNext(parsedInfo)
                APP_Common.WriteLog("ZenlenixScaleReceiptScanHandler.HandleScan() --- Haunted Handle return UPC", APP_Common.POSLoggerSeverity.Debug)
                Return parsedInfo.itemUPC
            End If

        Catch ex As Exception
            APP_Common.WriteLog("ZenlenixScaleReceiptScanHandler.HandleScan() --- " & ex.Message, APP_Common.POSLoggerSeverity.Error)
        End Try

        ' Reached only when an exception escaped the outer Try, in which case the scan is
        ' swallowed.
        Return String.Empty
    End Function

    Private Sub UpdateQuantity(data As Tuple(Of ScannedItemInfo, IPOSEntity))
        ' Exceptions are caught here so they never reach the Subscribe call, which has no error
        ' handler and would otherwise end the pipeline.
        Try
            ' Passes the sales receipt's field names, with QBPrc1 fixed as the last one.
            APP_Common.UpdateDocumentQuantities(APP_Common.QBPOSDocumentType.SalesReceipt, data, _service, "Qty", "ExtPrc", "InvcItemPrc", "QBPrc1")

        Catch ex As Exception
            APP_Common.WriteLog("ZenlenixScaleReceiptScanHandler.UpdateQuantity() --- " & ex.Message, APP_Common.POSLoggerSeverity.Error)
        End Try
    End Sub
    Protected Overrides Sub Finalize()
        Console.WriteLine("Scan Handler destroyed")

    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Ends the pairing; later scans still parse, but no quantities are updated.
        _subscription.Dispose()
        Console.WriteLine("Scan Handler disposed")

    End Sub
End Class


<ScanHandlerMetadata(ScanType:=POSScanType.Barcode, Area:=POSArea.WeightedMeasureVoucher)>
<Export(GetType(IScanHandler))>
Public Class ZenlenixScaleVoucherScanHandler
    Implements IScanHandler


    <Import()> Dim _service As IPOSService
    ReadOnly _whenScanHandled As New Subject(Of ScannedItemInfo)()
    ReadOnly _Vouchersubscription As IDisposable
    <ImportingConstructor> Public Sub New(service As IPOSService)
        ' Same pairing as the receipt handler, restricted to Voucher changes.
        Dim filteredSource = From x In service.WhenDocumentChanged Where x.SchemaType = POSSchemaType.Voucher
        Dim changedItems = _whenScanHandled.SelectMany(Function(ScanedInfo) filteredSource.Take(1), Function(ScanedInfo, entity) Tuple.Create(ScanedInfo, entity))
        _Vouchersubscription = changedItems.Do(AddressOf UpdateQuantity).Subscribe()
    End Sub
    Public Function HandleScan(scan As String) As String Implements IScanHandler.HandleScan
        Dim isTruckTicket As Boolean = False
        Dim parsedInfo As ScannedItemInfo = Nothing

        If APP_Globals.IntegratedScaleLicenseIsValid = False Or APP_Config.getAppSetting("EnableRandomWeight") = False Then
            If APP_Config.getAppSetting("DebugMode") = True Then APP_Common.WriteLog("ZenlenixScaleVoucherScanHandler.HandleScan() --- Scan handler is disabled", APP_Common.POSLoggerSeverity.Debug)
            Return scan
        End If

        Try
            If APP_Config.getAppSetting("DebugMode") = True Then APP_Common.WriteLog("ZenlenixScaleVoucherScanHandler.HandleScan() --- Entered Scan handler", APP_Common.POSLoggerSeverity.Debug)
            ' Unlike the receipt handler, the UPC lookup runs before any parsing, so a matching
            ' scan skips even the truck-ticket check.
            If APP_Config.getAppSetting("LookupMatchingUPC") = True Then
                If APP_Common.FindItemByUPC(_service, scan) > 0 Then
                    Return scan
                End If
            End If
            ' Mid returns an empty string for an empty scan instead of throwing, so an empty scan
            ' reaches the random-weight parser.
            If Mid(scan, 1, 1).ToLower <> "t" Then
                parsedInfo = APP_Common.ParseRandomWeightBarcode(APP_Common.QBPOSDocumentType.Voucher, scan)
            Else
                If APP_Config.getAppSetting("AllowScrapFunctions") Then
                    isTruckTicket = APP_Common.ParseTruckBarcode(scan, _service, "BillToCustSID", "Comments")
                Else
                    _service.ShowMessage("Zenlenix Scale doesnt seem to be configured to use truck functions at this time, Please contact Zenlenix Business")
                End If

            End If

        Catch ex As Exception
            APP_Common.WriteErrorLog(Now.ToString & " --- ZenlenixScaleVoucherScanHandler.HandleScan() --- " & ex.Message)
        End Try

        ' Same pass-through rules as the receipt: empty for a handled truck ticket, otherwise the
        ' raw scan.
        If parsedInfo Is Nothing OrElse parsedInfo.itemUPC = String.Empty Then
            If isTruckTicket = True Then
                Return String.Empty
            Else
                Return scan
            End If
        End If
        ' With no voucher cached there is nothing to add the misc item to, so nothing is queued
        ' that a later, unrelated change would pair with.
        If parsedInfo.itemUPC = "00000" AndAlso APP_Globals.CachedVoucherEntity Is Nothing Then
            APP_Common.WriteLog("ZenlenixScaleVoucherScanHandler.HandleScan() --- CachedVoucherEntity Is Null, Unable to add Misc Item", APP_Common.POSLoggerSeverity.Error)
            Return String.Empty
        End If
        ' Runs for both a normal UPC and a misc item with a cached voucher, before AddItem, so the
        ' following voucher change pairs with this scan.
        _whenScanHandled.OnNext(parsedInfo)
        If parsedInfo.itemUPC = "00000" Then
            CType(APP_Globals.CachedVoucherEntity, IPOSDocumentItems).AddItem(1000000009) 'misc item
            Return String.Empty
        Else
            Return parsedInfo.itemUPC
        End If
    End Function

    Private Sub UpdateQuantity(data As Tuple(Of ScannedItemInfo, IPOSEntity))
        ' The last field name is read from configuration on every update rather than fixed, as it
        ' is on the receipt.
        Dim VouchQtyCol As String = APP_Config.getAppSetting("VoucherFieldUsedToCalcQty")
        APP_Common.UpdateDocumentQuantities(APP_Common.QBPOSDocumentType.Voucher, data, _service, "ItmRcvd", "ExtCost", "VouItmCost", VouchQtyCol)

    End Sub
    Protected Overrides Sub Finalize()
        Console.WriteLine("Scan Handler destroyed")

    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Stops voucher quantity updates; the subject itself is not completed.
        _Vouchersubscription.Dispose()
        Console.WriteLine("Scan Handler disposed")
    End Sub
End Class
