' Does the same barcode interception as the sales receipt handler, but for vouchers. Decoded scans
' are pushed into _whenScanHandled, and the constructor's pipeline pairs each one with the next
' voucher change and sends the pair to UpdateQuantity. The handler differs in two ways: it checks
' for a matching UPC before parsing, and it reads the quantity column from configuration.
Imports Intuit.RSG.AddonContracts
Imports Intuit.RSG.AddonContracts.Host
Imports System.Reactive.Linq
Imports System.ComponentModel.Composition
Imports System.Reactive.Subjects

Namespace AbilityScaleQBPOSAddon
<Export(GetType(IScanHandler))>
<ScanHandlerMetadata(Area:=POSArea.Voucher, ScanType:=POSScanType.Text)>
Public Class AbilityScaleVoucherScanHandler
    Implements IScanHandler
    <Import> _
    Private _service As IPOSService
    Private ReadOnly _whenScanHandled As New Subject(Of ScannedItemInfo)
    Private ReadOnly _Vouchersubscription As IDisposable
    <ImportingConstructor> _
    Public Sub New(service As IPOSService)
        Dim voucherChanged As IObservable(Of IPOSEntity) = service.WhenDocumentChanged.Where(Function(x) x.SchemaType = POSSchemaType.Voucher)
        ' Each pushed scan gets its own Take(1) subscription, so it pairs with the first voucher
        ' change after it. Scans pushed before any change all share that change.
        _Vouchersubscription = _whenScanHandled.SelectMany(Function(ScanedInfo) voucherChanged.Take(1), Function(ScanedInfo As ScannedItemInfo, entity As IPOSEntity) Tuple.Create(Of ScannedItemInfo, IPOSEntity)(ScanedInfo, entity)).Do(AddressOf UpdateQuantity).Subscribe()
    End Sub
    Public Function HandleScan(scan As String) As String Implements IScanHandler.HandleScan
        Dim isTruckTicket As Boolean = False
        Dim Data As ScannedItemInfo = Nothing
        If APP_Globals.IntegratedScaleLicenseIsValid = False Or APP_Config.getAppSetting("EnableRandomWeight") = False Then
            If APP_Config.getAppSetting("DebugMode") Then APP_Common.WriteLog("AbilityScaleVoucherScanHandler.HandleScan() --- Scan handler is disabled", APP_Common.POSLoggerSeverity.Debug)
            Return scan
        End If
        Try
            If APP_Config.getAppSetting("DebugMode") Then APP_Common.WriteLog("AbilityScaleVoucherScanHandler.HandleScan() --- Entered Scan handler", APP_Common.POSLoggerSeverity.Debug)
            ' The lookup runs before parsing, so a scan matching an existing UPC is returned
            ' unchanged even if it starts with t.
            If APP_Config.getAppSetting("LookupMatchingUPC") Then
                'Check the DB for the UPC. If such UPC exists send the original scan.
                If APP_Common.FindItemByUPC(_service, scan) > 0 Then
                    Return scan
                End If
            End If

            ' For an empty scan, Mid returns an empty string rather than throwing, so the empty
            ' scan reaches ParseRandomWeightBarcode.
            If Mid(scan, 1, 1).ToLower = "t" Then
                If APP_Config.getAppSetting("AllowScrapFunctions") Then
                    isTruckTicket = APP_Common.ParseTruckBarcode(scan, _service, "BillToCustSID", "Comments")
                Else
                    _service.ShowMessage("Integrated Scale doesnt seem to be configured to use truck functions at this time, Please contact Contoso Systems")
                End If
            Else
                Data = APP_Common.ParseRandomWeightBarcode(APP_Common.QBPOSDocumentType.Voucher, scan)
            End If
        Catch ex As Exception
            APP_Common.WriteErrorLog(Now.ToString & " --- AbilityScaleVoucherScanHandler.HandleScan() --- " & ex.Message)
        End Try
        ' A truck ticket that ParseTruckBarcode reports handled is consumed. Any other undecoded
        ' scan, including one whose parse threw, is returned unchanged.
        If Data Is Nothing OrElse Data.itemUPC = String.Empty Then
            If isTruckTicket Then Return String.Empty
            Return scan
        End If


        ' With no voucher cached there is nothing to add the misc item to, so nothing is queued
        ' that a later, unrelated change would pair with.
        If Data.itemUPC = "00000" AndAlso APP_Globals.CachedVoucherEntity Is Nothing Then
            APP_Common.WriteLog("AbilityScaleVoucherScanHandler.HandleScan() --- CachedVoucherEntity Is Null, Unable to add Misc Item", APP_Common.POSLoggerSeverity.Error)
            Return String.Empty
        End If
        ' Emitted for every other decoded scan, including 00000, and before AddItem. This way the
        ' next voucher change is paired with Data.
        _whenScanHandled.OnNext(Data)

        ' 00000 adds item 1000000009 to the cached voucher, which the log calls the Misc Item, and
        ' consumes the scan. Any other code is returned for the host to look up.
        If Data.itemUPC = "00000" Then
            CType(APP_Globals.CachedVoucherEntity, IPOSDocumentItems).AddItem(1000000009L)
            Return String.Empty
        Else
            Return Data.itemUPC
        End If
    End Function
    ''' <summary>
    ''' The voucher field used for quantity comes from VoucherFieldUsedToCalcQty. There is no try
    ''' block here, unlike the receipt handler's UpdateQuantity.
    ''' </summary>
    Private Sub UpdateQuantity(data As Tuple(Of ScannedItemInfo, IPOSEntity))
        Dim VouchQtyCol = APP_Config.getAppSetting("VoucherFieldUsedToCalcQty")
        APP_Common.UpdateDocumentQuantities(APP_Common.QBPOSDocumentType.Voucher, data, _service, "ItmRcvd", "ExtCost", "VouItmCost", VouchQtyCol)
    End Sub

    Protected Overrides Sub Finalize()
        Console.WriteLine("Scan Handler destroyed")
    End Sub
    ''' <summary>
    ''' Ends the voucher pairing so no further scans reach UpdateQuantity.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        _Vouchersubscription.Dispose()
        Console.WriteLine("Scan Handler disposed")
    End Sub
End Class
End Namespace
