Imports System.Data.SQLite

''' <summary>
''' Jobs 4 to 12 through the host stand-in as it composes the add-on: its screens, scans and buttons,
''' with the licence flags set in each test. Each test starts the host on a fresh settings folder
''' that already holds the settings it names, as the setup interview leaves them (the truck buttons
''' read AllowScrapFunctions when they are composed). Expected values are worked out from the code;
''' the host keeps line breaks in text fields as bare line feeds.
''' </summary>
Public Class HostJobTests
    Implements IDisposable

    Private Host As PosHost.PosHostForm

    ''' <summary>Select Truck: the chosen truck's tare and the weight read go into the receipt comments, then the customer's bulk item is added.</summary>
    <Fact>
    Public Sub SelectTruckWritesTheTruckBlockAndAddsTheBulkItem()
        Start("AllowScrapFunctions=True;TruckScaleMode=Mixed;EnableScale=False")
        StoreTruck("TK4", 820001, 14000)
        APP_Globals.IntegratedScaleLicenseIsValid = True
        Host.OpenReceipt()
        Host.ChooseCustomer("C100")

        Dim before As String = Stamp()
        ReceiveTruck("TK4", "52000", Sub() Assert.True(Host.PressButton("Select Truck")))

        AssertTruckBlock("TK4", "14000", "52000", before)
        Assert.Equal({2001L}, Host.Document.Lines.Select(Function(x) x.GetFieldValue(Of Long)("ItemNum")))
    End Sub

    ''' <summary>A truck ticket typed: the truck's customer is set, the truck picked, and the weight read goes into the truck block.</summary>
    <Fact>
    Public Sub TruckTicketWritesTheWeightReadIntoTheTruckBlock()
        Start("AllowScrapFunctions=True;TruckScaleMode=Mixed;EnableScale=False")
        StoreTruck("TK9", 820001, 15000)
        APP_Globals.IntegratedScaleLicenseIsValid = True
        Host.OpenReceipt()

        Dim before As String = Stamp()
        ReceiveTruck("TK9", "47000", Sub() Host.Scan("TTK9", False))

        AssertTruckBlock("TK9", "15000", "47000", before)
    End Sub

    ''' <summary>Weigh In Truck on a line with no truck: asks for one, writes the weight in; no net weight yet.</summary>
    <Fact>
    Public Sub WeighInTruckNamesTheTruckAndWritesTheWeightIn()
        Start("AllowScrapFunctions=True;EnableScale=False")
        APP_Globals.IntegratedScaleLicenseIsValid = True
        Host.OpenReceipt()
        Host.Scan("2001", False)

        Dim before As String = Stamp()
        WhileEachShown(Answer("52000", "TK5"), Sub() Assert.True(Host.PressButton("Weigh In Truck")))

        AssertStamped(Function(t) String.Join(vbLf, "Truck ID: TK5", "Time In: " & t, "Weight In: 52000", "Time Out: ", "Weight Out: ", "Net Weight: 0 lbs. / 0 tons", " *W"),
                      Line.GetFieldString("Desc2"), before)
        Assert.Equal(0D, Line.GetFieldValue(Of Decimal)("Qty"))
    End Sub

    ''' <summary>Weigh Out Truck on a weighed-in line: the weight out, and the net weight in the item's tons as the quantity.</summary>
    <Fact>
    Public Sub WeighOutTruckSetsTheNetWeightInTons()
        Start("AllowScrapFunctions=True;EnableScale=False")
        APP_Globals.IntegratedScaleLicenseIsValid = True
        Host.OpenReceipt()
        Host.Scan("2001", False)
        Line.SetFieldString("Desc2", String.Join(vbLf, "Truck ID: TK6", "Time In: 3/1/2024 8:00 AM", "Weight In: 52000", "Time Out: ", "Weight Out: ", "Net Weight: 0 lbs. / 0 tons", " *W"))

        Dim before As String = Stamp()
        WhileEachShown(Answer("18000"), Sub() Assert.True(Host.PressButton("Weigh Out Truck")))

        AssertStamped(Function(t) String.Join(vbLf, "Truck ID: TK6", "Time In: 3/1/2024 8:00 AM", "Weight In: 52000", "Time Out: " & t,
                                              "Weight Out: 18000", "Net Weight: 34000 lbs. / 17 tons", " *W"),
                      Line.GetFieldString("Desc2"), before)
        Assert.Equal(17D, Line.GetFieldValue(Of Decimal)("Qty"))
    End Sub

    ''' <summary>Receipt scan handler, a weight and unit price label: 1.50 lb at 5.25.</summary>
    <Fact>
    Public Sub ReceiptScanHandlerTurnsAWeightAndPriceLabelIntoItsItemAndQuantity()
        Start("")
        Host.OpenReceipt()
        ScanUnlicensedThenLicensed("AbilityScaleReceiptScanHandler", "001001Q0150P0525", False)

        AssertLine({1001D, 1.5D, 5.25D, 7.875D}, "ItemNum", "Qty", "InvcItemPrc", "ExtPrc")
        Assert.Equal("sold by weight *W", Line.GetFieldString("Desc2"))
    End Sub

    ''' <summary>Receipt scan handler, a price label with the item code 00000: the misc item at the label's price.</summary>
    <Fact>
    Public Sub ReceiptScanHandlerAddsTheMiscItemForCodeZero()
        Start("")
        APP_Globals.IntegratedScaleLicenseIsValid = True
        Host.OpenReceipt()

        Host.Scan("200000012345", False)

        AssertLine({1000000009D, 1D, 12.34D, 12.34D}, "ItemNum", "Qty", "InvcItemPrc", "ExtPrc")
    End Sub

    ''' <summary>Voucher scan handler, a weight label (by the voucher's own setting): 1.25 lb received at the item's cost.</summary>
    <Fact>
    Public Sub VoucherScanHandlerTurnsAWeightLabelIntoItsItemAndQuantity()
        Start("VoucherTagsContainWeight=True")
        Host.OpenVoucher()
        ScanUnlicensedThenLicensed("AbilityScaleVoucherScanHandler", "201001001255", False)

        AssertLine({1001D, 1.25D, 3.1D, 3.875D}, "ItemNum", "ItmRcvd", "VouItmCost", "ExtCost")
        Assert.Equal("sold by weight *W", Line.GetFieldString("Desc2"))
    End Sub

    ''' <summary>Receipt worker, with a scale answering 1.25 on its port: the weight is the by-weight item's quantity.</summary>
    <Fact>
    Public Sub ReceiptWorkerWeighsAByWeightItem()
        Using scale As New FakeScale("W", ChrW(2) & "00125" & vbCr)
            OpenReceiptOnScale(scale)

            Host.Scan("1002", False)

            AssertLine({1002D, 1.25D, 6.49D, 8.1125D}, "ItemNum", "Qty", "InvcItemPrc", "ExtPrc")
            Assert.Equal("deli, by weight *W", Line.GetFieldString("Desc2"))
        End Using
    End Sub

    ''' <summary>Receipt worker, the tare prompt: text that is no number is not taken; the tare typed then is taken off the 1.25 read.</summary>
    <Fact>
    Public Sub ReceiptWorkerTakesTheTareTypedAtThePrompt()
        Using scale As New FakeScale("W", ChrW(2) & "00125" & vbCr)
            OpenReceiptOnScale(scale, "PromptForTare=True")
            Dim stayedOpen As Boolean
            WhileShown(Of frmPromptTare)(Sub(prompt)
                                              prompt.cmbTareValues.Text = "abc"
                                              prompt.btnUseTare.PerformClick()
                                              stayedOpen = prompt.Visible
                                              prompt.cmbTareValues.Text = "0.25"
                                              prompt.btnUseTare.PerformClick()
                                          End Sub, Sub() Host.Scan("1002", False))

            Assert.True(stayedOpen)
            AssertLine({1002D, 1D}, "ItemNum", "Qty")
        End Using
    End Sub

    ''' <summary>Receipt worker for random weight alone (no scale): once disposed it no longer takes in receipts.</summary>
    <Fact>
    Public Sub ReceiptWorkerForRandomWeightLetsGoOfReceiptsWhenDisposed()
        Start("EnableScale=False")
        APP_Globals.IntegratedScaleLicenseIsValid = True
        Host.OpenReceipt()
        Host.CloseScreen()
        APP_Globals.CachedReceiptEntity = Nothing

        Dim receipt As New PosHost.PosDocument(Host.Service, POSSchemaType.SalesReceipt)
        receipt.AddItem("1004")

        Assert.Null(APP_Globals.CachedReceiptEntity)
    End Sub

    ''' <summary>Receipt worker, a lot label's line: marked as weighed, so the label's weight and price stay and the scale's 1.10 is not read.</summary>
    <Fact>
    Public Sub ReceiptWorkerKeepsTheWeightOfALotLabel()
        Using scale As New FakeScale("W", ChrW(2) & "00110" & vbCr)
            OpenReceiptOnScale(scale)

            Host.Scan("020100101299120524471", True)

            AssertLine({1001D, 2.6D, 12.99D}, "ItemNum", "Qty", "ExtPrc")
            Assert.EndsWith(" *W", Line.GetFieldString("Desc2"))
        End Using
    End Sub

    ''' <summary>
    ''' Receipt worker, a label that a scanner-scale reads: a weight label that is no item's UPC
    ''' (LookupMatchingUPC) becomes its item with the label's weight.
    ''' </summary>
    <Fact>
    Public Sub ReceiptWorkerAddsTheLabelAScannerScaleReads()
        Using scale As New FakeScale("S14" & vbCr, "S08A201001001255" & vbCr & "S1440000" & vbCr, "S1440000" & vbCr)
            Start("EnableScale=True;ScaleType=Magellan_8500_Series;TagsContainWeight=True;LookupMatchingUPC=True;SerialPort=" & scale.Port)
            APP_Globals.IntegratedScaleLicenseIsValid = True
            Host.OpenReceipt()
            Dim deadline As Date = Now.AddSeconds(3)
            While Not Host.Document.Lines.Any() AndAlso Now < deadline
                Application.DoEvents()
            End While

            AssertLine({1001D, 1.25D, 4.99D, 6.2375D}, "ItemNum", "Qty", "InvcItemPrc", "ExtPrc")
        End Using
    End Sub

    ''' <summary>Receipt worker on tender: a weighed-out truck line saves its lighter weight as the truck's tare.</summary>
    <Fact>
    Public Sub ReceiptWorkerSavesTheTruckTareOnTender()
        Start("EnableScale=True;SerialPort=" & Path.Combine(Path.GetTempPath(), "no-scale"))
        StoreTruck("TK8", 820001, 14000)
        APP_Globals.IntegratedScaleLicenseIsValid = True
        Host.OpenReceipt()
        Host.Scan("2001", False)
        Line.SetFieldString("Desc2", String.Join(vbLf, "Truck ID: TK8", "Time In: 3/1/2024 8:00 AM", "Weight In: 52000", "Time Out: 3/1/2024 9:30 AM",
                                                 "Weight Out: 18000", "Net Weight: 34000 lbs. / 17 tons", " *W"))

        Host.Tender()

        Using db As New SQLiteConnection("Data Source=" & APP_Config.getAppSetting("DBPath"))
            db.Open()
            Assert.Equal(18000.0, New SQLiteCommand("SELECT TareValue FROM TruckTares ORDER BY rowid DESC LIMIT 1", db).ExecuteScalar())
        End Using
    End Sub

    ''' <summary>
    ''' Voucher scan handlers (typed and barcode), a misc-item label while no voucher is cached:
    ''' nothing is added, and the next item is not given the label's quantity.
    ''' </summary>
    <Theory>
    <InlineData(False)>
    <InlineData(True)>
    Public Sub VoucherHandlerWithNoCachedVoucherLeavesTheMiscLabel(barcode As Boolean)
        Start("")
        APP_Globals.IntegratedScaleLicenseIsValid = True
        Host.OpenVoucher()

        Host.Scan("200000012345", barcode)
        Host.Scan("1004", False)

        AssertLine({1004D, 1D}, "ItemNum", "ItmRcvd")
    End Sub

    ''' <summary>Voucher cache add-on: a voucher is cached as it changes, a receipt is not.</summary>
    <Fact>
    Public Sub VoucherCacheKeepsTheLatestVoucher()
        Start("EnableScale=True")
        APP_Globals.IntegratedScaleLicenseIsValid = True
        Using ComposeSystemAddons(Host)
            Host.OpenVoucher()
            Dim voucher As PosHost.PosDocument = Host.Document
            Assert.Same(voucher, APP_Globals.CachedVoucherEntity)

            Host.OpenReceipt()
            Assert.Same(voucher, APP_Globals.CachedVoucherEntity)
        End Using
    End Sub

    ''' <summary>
    ''' Second assembly's receipt handler, a price, date and lot label scanned: 12.99 / 4.99 = 2.603,
    ''' rounded to 2.6 lb (also the line's size), the label's 12.99 kept as the amount, the lot as
    ''' the serial number.
    ''' </summary>
    <Fact>
    Public Sub ZenlenixReceiptHandlerTurnsALotBarcodeIntoItsItemAndQuantity()
        Start("")
        Host.OpenReceipt()
        ScanUnlicensedThenLicensed("ZenlenixScaleReceiptScanHandler", "020100101299120524471", True)

        AssertLine({1001D, 2.6D, 2.6D, 4.99D, 12.99D}, "ItemNum", "Qty", "Size", "InvcItemPrc", "ExtPrc")
        Assert.Equal("471", Line.GetFieldString("SerialNum"))
    End Sub

    ''' <summary>Second assembly's voucher handler, a weight, unit price and unit label scanned: 2.50 of the item's second unit (bag) at 18.00.</summary>
    <Fact>
    Public Sub ZenlenixVoucherHandlerTurnsAnExtendedBarcodeIntoItsItemQuantityAndUnit()
        Start("")
        Host.OpenVoucher()
        ScanUnlicensedThenLicensed("ZenlenixScaleVoucherScanHandler", "4200000100302500018002", True)

        AssertLine({1003D, 2.5D, 18D, 45D}, "ItemNum", "ItmRcvd", "VouItmCost", "ExtCost")
        Assert.Equal({"bag", "loose, by weight *W"}, {Line.GetFieldString("UnitOfMeasure"), Line.GetFieldString("Desc2")})
    End Sub

    ''' <summary>
    ''' Starts the host on a fresh settings folder (where the settings button puts it) holding these
    ''' settings, "Name=Value;...", with the first-run interview already done.
    ''' </summary>
    Private Sub Start(settings As String)
        APP_Common.configDirPath = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\AlroLor\GarvoMex\"
        APP_Common.configFilepath = APP_Common.configDirPath & "IntegratedScale.config"
        RemoveSettings()
        APP_Config.ValidateAppConfig(APP_Common.configDirPath, APP_Common.configFilepath)
        For Each pair As String In ("FirstRun=False;" & settings).Split({";"c}, StringSplitOptions.RemoveEmptyEntries)
            APP_Config.setAppSetting(pair.Split("="c)(0), pair.Split("="c)(1))
        Next
        Host = StartHost()
    End Sub

    Private Shared Sub RemoveSettings()
        DeleteSettingsFolder(APP_Common.configDirPath)
    End Sub

    ''' <summary>The host goes first: its screen's workers let go of the scale only while the licence flag holds.</summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        If Host IsNot Nothing Then Host.Dispose()
        APP_Globals.IntegratedScaleLicenseIsValid = False
        APP_Globals.CachedReceiptEntity = Nothing
        APP_Globals.CachedVoucherEntity = Nothing
        RemoveSettings()
    End Sub

    ''' <summary>
    ''' Scans the label without a licence, when the handler hands it back unchanged and nothing is
    ''' added, then with one.
    ''' </summary>
    Private Sub ScanUnlicensedThenLicensed(handler As String, label As String, barcode As Boolean)
        Assert.Contains(handler & " returned """ & label & """", Said(Sub() Host.Scan(label, barcode)))
        Assert.Empty(Host.Document.Lines)

        APP_Globals.IntegratedScaleLicenseIsValid = True
        Host.Scan(label, barcode)
    End Sub

    ''' <summary>Starts the host with the scale on that port (and these settings) and the licence flag set, opens a receipt and waits for the scale to connect.</summary>
    Private Sub OpenReceiptOnScale(scale As FakeScale, Optional settings As String = "")
        Start("EnableScale=True;SerialPort=" & scale.Port & ";" & settings)
        APP_Globals.IntegratedScaleLicenseIsValid = True
        Host.OpenReceipt()
        Dim deadline As Date = Now.AddSeconds(3)
        While Not ScaleCommunication.IsConnected AndAlso Now < deadline
            Application.DoEvents()
        End While
    End Sub

    ''' <summary>Runs action, picking the truck of that plate for receiving in the stored tares dialog and answering the weight prompt with the weight.</summary>
    Private Shared Sub ReceiveTruck(plate As String, weight As String, action As Action)
        WhileShown(Of frmStoredTares)(Sub(tares)
                                          tares.DataGridView1.Rows.Cast(Of DataGridViewRow)().Single(Function(x) CStr(x.Cells("LicensePlate").Value) = plate).Selected = True
                                          tares.cmdSetReceivingMode.PerformClick()
                                      End Sub,
                                      Sub() WhileEachShown(Answer(weight), action))
    End Sub

    ''' <summary>The receipt comments begin with the truck block of a truck received.</summary>
    Private Sub AssertTruckBlock(plate As String, tare As String, weightIn As String, before As String)
        AssertStamped(Function(t) String.Join(vbLf, "/*", "Truck ID: " & plate, "Time In: " & t, "Truck Weight: " & tare, "Weight In: " & weightIn, "*/"),
                      Host.Document.GetFieldString("Comments"), before)
    End Sub

    ''' <summary>The document's single line.</summary>
    Private ReadOnly Property Line As PosHost.PosLine
        Get
            Return Host.Document.Lines.Single()
        End Get
    End Property

    Private Sub AssertLine(values As Decimal(), ParamArray fields As String())
        Assert.Equal(values, fields.Select(Function(x) Line.GetFieldValue(Of Decimal)(x)))
    End Sub

    ''' <summary>Actual is expected with the time stamped before the action, or now (a minute may have turned).</summary>
    Private Shared Sub AssertStamped(expected As Func(Of String, String), actual As String, before As String)
        Assert.Contains(actual, {expected(before), expected(Stamp())})
    End Sub

    ''' <summary>The time as the add-on stamps a weighing.</summary>
    Private Shared Function Stamp() As String
        Return Now.ToShortDateString() & " " & Now.ToShortTimeString()
    End Function

    ''' <summary>Answers the weight prompt with the weight, and the truck description prompt with the truck.</summary>
    Private Shared Function Answer(weight As String, Optional truck As String = Nothing) As Action(Of frmWeightPrompt)
        Return Sub(prompt)
                   prompt.txtResponse.Text = If(prompt.Text = "Enter Weight", weight, truck)
                   prompt.btnOK.PerformClick()
               End Sub
    End Function

    ''' <summary>Stores a truck of that customer with its tare, as the stored tares screen saves one.</summary>
    Private Shared Sub StoreTruck(plate As String, customerListId As Long, tare As Double)
        Using db As New SQLiteConnection("Data Source=" & APP_Config.getAppSetting("DBPath"))
            db.Open()
            Using add As New SQLiteCommand("INSERT INTO Trucks (Name, LicensePlate, CustomerListID, AllowAutoUpdate, DontAttachToCustomer) VALUES (@Plate, @Plate, @Customer, 1, 0)", db)
                add.Parameters.AddWithValue("@Plate", plate)
                add.Parameters.AddWithValue("@Customer", customerListId)
                add.ExecuteNonQuery()
            End Using
            Assert.True(APP_Common.SaveTareToTruck(db.LastInsertRowId, tare, 0, False))
        End Using
    End Sub

    ''' <summary>What the host writes to the console while action runs (its trace of each scan handler's answer).</summary>
    Private Shared Function Said(action As Action) As String
        Dim console As TextWriter = System.Console.Out
        Using written As New StringWriter
            System.Console.SetOut(written)
            Try
                action()
            Finally
                System.Console.SetOut(console)
            End Try
            Return written.ToString()
        End Using
    End Function

End Class
