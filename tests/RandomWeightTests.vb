Imports Layout = GarvoMex.ScannedItemInfo.scanInputTypes

''' <summary>
''' ParseRandomWeightBarcode: which layout a label is read as, and what its digits become. The
''' expected values are worked out by hand from the positions each layout reads.
''' </summary>
Public Class RandomWeightTests
    Inherits FreshConfig

    ''' <param name="extra">The unit digit, the lot number and the packing date (yyyy-MM-dd).</param>
    <Theory>
    <InlineData(False, "", "201234012995", Layout.RandomWeightWithTotalPrice, "1234", 0, 0, 12.99, "0||")>
    <InlineData(True, "VoucherTagsContainWeight=True", "201234012995", Layout.RandomWeightWithWeight, "1234", 12.99, 0, 0, "0||")>
    <InlineData(False, "TagsContainWeight=True;ThreeDecimalPlaceRandomWeight=True", "0201234012505", Layout.RandomWeightWithWeight, "1234", 1.25, 0, 0, "0||")>
    <InlineData(False, "TagsContainWeight=None", "201234012995", Layout.RandomWeightItemOnly, "1234", 0, 0, 0, "0||")>
    <InlineData(False, "UseExpandedTotalPrice=True;UseExpandedTotalPriceItemSKU=True", "212340012995", Layout.RandomWeightWithTotalPrice, "1234", 0, 0, 12.99, "0||")>
    <InlineData(False, "", "605375123015000000000000", Layout.RandomWeightWithWeight, "123", 1.5, 0, 0, "0||")>
    <InlineData(False, "", "123456 Q0150 P0899", Layout.Custom_Weight_And_UnitPrice, "123456", 1.5, 8.99, 13.485, "0||")>
    <InlineData(False, "", "4200001234502500012992", Layout.Extended_Custom_Weight_And_UnitPrice, "12345", 2.5, 12.99, 32.475, "2||")>
    <InlineData(False, "", "020123401250120524471", Layout.Custom_Weight_Date_LotNumber, "1234", 0, 0, 12.5, "0|471|2024-12-05")>
    <InlineData(False, "", "01000123456789053202001250132401052112345", Layout.GS1_128, "12345678905", 12.5, 0, 0, "0|12345|2024-01-05")>
    Public Sub ReadsEachLayout(voucher As Boolean, settings As String, scan As String, layout As Layout, upc As String,
                               weight As Double, unitPrice As Double, totalPrice As Double, extra As String)
        Apply(settings)

        Dim item = APP_Common.ParseRandomWeightBarcode(If(voucher, APP_Common.QBPOSDocumentType.Voucher, APP_Common.QBPOSDocumentType.SalesReceipt), scan)

        Assert.Equal(layout, item.scanType)
        Assert.Equal(upc, item.itemUPC)
        Assert.Equal(weight, item.unitWeight, 6)
        Assert.Equal(unitPrice, item.unitPrice, 6)
        Assert.Equal(totalPrice, item.totalPrice, 6)
        Assert.Equal(extra, String.Format("{0}|{1}|{2}", item.unitUOM, item.LotNumber,
                                          If(item.DatePrinted = Nothing, "", item.DatePrinted.ToString("yyyy-MM-dd"))))
    End Sub

    ''' <summary>GS1 data whose identifier 32 has no unit digit after it ends there, keeping the fields before it.</summary>
    <Fact>
    Public Sub GS1WeightIdentifierWithNoUnitDigitEndsTheParse()
        Dim parse = Threading.Tasks.Task.Run(Function() APP_Common.ParseRandomWeightBarcode(APP_Common.QBPOSDocumentType.SalesReceipt, "01000123456789053202001250" & "32" & ChrW(29)))

        Assert.True(parse.Wait(10000))
        Assert.Equal("12345678905", parse.Result.itemUPC)
        Assert.Equal(12.5, parse.Result.unitWeight, 6)
    End Sub

    ''' <summary>An ordinary product code, or GS1 data without a weight, is no random-weight label.</summary>
    <Theory>
    <InlineData("012345678905")>
    <InlineData("4006381333931")>
    <InlineData("01000123456789052112345")>
    Public Sub UnknownLabelGivesNothing(scan As String)
        Assert.Null(APP_Common.ParseRandomWeightBarcode(APP_Common.QBPOSDocumentType.SalesReceipt, scan))
    End Sub

End Class
