Imports PosHost

''' <summary>
''' A truck line's description is written by FormatTruckScaleLineItemDesc into the line's Desc2 when
''' the truck weighs in and read back by ParseScaleFieldsFromItemDescription when it weighs out
''' (WeighTruckItem).
''' </summary>
Public Class TruckLineTests
    Inherits FreshConfig

    <Fact>
    Public Sub WeighInLineReadsBackForWeighOut()
        Dim weighedIn As New APP_Common.ScaleFields With {.TruckID = "ABC123", .TimeIn = "3/1/2024 8:00 AM",
            .WeightIn = "42000", .Origin = "North Yard", .Destination = "Mill"}

        Dim receipt As New PosDocument(HostService(), POSSchemaType.SalesReceipt)
        receipt.AddItem("2001")
        receipt.SelectedItem.SetFieldString("Desc2", APP_Common.FormatTruckScaleLineItemDesc(weighedIn, "tons"))

        Dim back = APP_Common.ParseScaleFieldsFromItemDescription(receipt.SelectedItem.GetFieldString("Desc2"))
        back.TimeOut = "3/1/2024 9:30 AM"
        back.WeightOut = "18000"

        Assert.Equal(String.Join(vbNewLine, "Truck ID: ABC123", "Time In: 3/1/2024 8:00 AM", "Weight In: 42000",
                                 "Time Out: 3/1/2024 9:30 AM", "Weight Out: 18000", "Net Weight: 24000 lbs. / 12 tons",
                                 "Origin: North Yard", "Destination: Mill", " *W"),
                     APP_Common.FormatTruckScaleLineItemDesc(back, "tons"))
    End Sub

End Class
