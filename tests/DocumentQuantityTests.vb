Imports PosHost
Imports Layout = GarvoMex.ScannedItemInfo.scanInputTypes

''' <summary>
''' UpdateDocumentQuantities on a receipt of the host stand-in, with the fields the receipt scan
''' handler passes (Qty, ExtPrc, InvcItemPrc, QBPrc1): the line of the labelled item takes the
''' label's total price as a quantity (reverse calculation) or as its price, and the extended price
''' is held to the label's total (price enforcement).
''' </summary>
Public Class DocumentQuantityTests
    Inherits FreshConfig

    ''' <param name="lineTax">The line's tax on one unit; the tax rate is this over the unit price, or the
    ''' receipt's 7% where the price is 0.</param>
    ''' <param name="discount">The receipt's discount percent.</param>
    <Theory>
    <InlineData("", "1001", 12.48, 0, 10, 2.5, 4.99, 11.232)>
    <InlineData("UseReverseQtyCalc=False", "1001", 12.48, 0, 0, 1, 12.48, 12.48)>
    <InlineData("TagsIncludeTax=True", "2002", 10.7, 0.175, 0, 4, 2.5, 10)>
    <InlineData("TagsIncludeTax=True", "1000000009", 10.7, 0, 0, 1, 10.7, 10)>
    Public Sub TotalPriceLabelSetsTheLine(settings As String, itemNumber As String, labelTotal As Double, lineTax As Double,
                                          discount As Double, qty As Double, price As Double, extended As Double)
        Apply(settings)
        Dim host As PosService = HostService()
        Dim receipt As New PosDocument(host, POSSchemaType.SalesReceipt)
        receipt.AddItem(itemNumber)
        receipt.SetFieldValue("DiscPrc", discount)
        receipt.SetFieldValue("DocTaxPrc", 7.0)
        receipt.SelectedItem.SetFieldValue("Tax", lineTax)
        Dim description = receipt.SelectedItem.GetFieldString("Desc2")
        Dim data = Tuple.Create(Of ScannedItemInfo, IPOSEntity)(
            New ScannedItemInfo With {.scanType = Layout.RandomWeightWithTotalPrice, .itemUPC = itemNumber, .totalPrice = labelTotal}, receipt)

        APP_Common.UpdateDocumentQuantities(APP_Common.QBPOSDocumentType.SalesReceipt, data, host, "Qty", "ExtPrc", "InvcItemPrc", "QBPrc1")

        Dim line = receipt.SelectedItem
        Assert.Equal(qty, line.GetFieldValue(Of Double)("Qty"), 6)
        Assert.Equal(price, line.GetFieldValue(Of Double)("InvcItemPrc"), 6)
        Assert.Equal(extended, line.GetFieldValue(Of Double)("ExtPrc"), 6)
        Assert.Equal(description & " *W", line.GetFieldString("Desc2"))
    End Sub

    ''' <summary>
    ''' A lot label that carries a weight, on a voucher: the voucher's own setting says so, the weight
    ''' is received and the cost is not enforced to the label's (absent) price.
    ''' </summary>
    <Fact>
    Public Sub WeightLotLabelOnAVoucherReceivesTheWeight()
        Apply("VoucherTagsContainWeight=True")
        Dim host As PosService = HostService()
        Dim voucher As New PosDocument(host, POSSchemaType.Voucher)
        voucher.AddItem("1001")
        Dim data = Tuple.Create(Of ScannedItemInfo, IPOSEntity)(
            New ScannedItemInfo With {.scanType = Layout.Custom_Weight_Date_LotNumber, .itemUPC = "1001", .unitWeight = 1.5, .LotNumber = "471"}, voucher)

        APP_Common.UpdateDocumentQuantities(APP_Common.QBPOSDocumentType.Voucher, data, host, "ItmRcvd", "ExtCost", "VouItmCost", "QBPrc1")

        Dim line = voucher.SelectedItem
        Assert.Equal(1.5, line.GetFieldValue(Of Double)("ItmRcvd"), 6)
        Assert.Equal(1.5 * 3.1, line.GetFieldValue(Of Double)("ExtCost"), 6)
        Assert.Equal("471", line.GetFieldString("SerialNum"))
    End Sub

End Class
