' STAND-IN: the point-of-sale host, which can't be had here; a plain Windows Forms program that
' does the host's part for the add-on and no more. At start it composes the add-on assemblies
' found in its add-on folder through MEF, exporting its IPOSService (PosService), makes a button
' for each IAccessPoint and creates the System area's IAddon workers. Its receipt and voucher
' screens create their areas' IAddon workers and IScanHandler scan handlers when they open and
' dispose them when they close. It never sets the add-on's licence flags.
' Start: mono PosHost.exe [add-on folder]   (the add-on folder defaults to the exe's own folder)
Imports System.ComponentModel.Composition
Imports System.ComponentModel.Composition.Hosting
Imports Intuit.RSG.AddonContracts
Imports Intuit.RSG.AddonContracts.Host

''' <summary>
''' The host's main window. Its screen actions are public and synchronous so that a run can be
''' driven in-process; document changes are written to the console.
''' </summary>
Public Class PosHostForm
    Inherits Form

    Private Shared ReadOnly AddonFiles As String() = {"GarvoMex.dll", "GarvoMexZenlenixScaleQBPOSAddon.dll"}
    Private Shared ReadOnly ReceiptAreas As POSArea() = {POSArea.EditReceipt, POSArea.SalesReceipt}
    Private Shared ReadOnly VoucherAreas As POSArea() = {POSArea.Voucher, POSArea.WeightedMeasureVoucher}

    <ImportMany()>
    Private _accessPointExports As IEnumerable(Of Lazy(Of IAccessPoint, IDictionary(Of String, Object))) = {}
    <ImportMany()>
    Private _addonFactories As IEnumerable(Of ExportFactory(Of IAddon, IDictionary(Of String, Object))) = {}
    <ImportMany()>
    Private _scanHandlerFactories As IEnumerable(Of ExportFactory(Of IScanHandler, IDictionary(Of String, Object))) = {}

    Private ReadOnly _addonFolder As String
    Private _container As CompositionContainer
    Private ReadOnly _accessPoints As New List(Of IAccessPoint)
    Private _systemAddons As New List(Of Tuple(Of IDictionary(Of String, Object), ExportLifetimeContext(Of IAddon)))
    Private _screenAddons As New List(Of Tuple(Of IDictionary(Of String, Object), ExportLifetimeContext(Of IAddon)))
    Private _screenScanHandlers As New List(Of Tuple(Of IDictionary(Of String, Object), ExportLifetimeContext(Of IScanHandler)))

    Private ReadOnly _addonButtons As New FlowLayoutPanel With {.Dock = DockStyle.Top, .AutoSize = True}
    Private ReadOnly _screenLabel As New Label With {.AutoSize = True, .Font = New Font(SystemFonts.DefaultFont, FontStyle.Bold), .Margin = New Padding(3, 8, 20, 3)}
    Private ReadOnly _customers As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Width = 250}
    Private ReadOnly _lines As New DataGridView With {.Dock = DockStyle.Fill, .AllowUserToAddRows = False, .AllowUserToDeleteRows = False,
                                                      .SelectionMode = DataGridViewSelectionMode.FullRowSelect, .MultiSelect = False,
                                                      .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill, .RowHeadersVisible = False}
    Private ReadOnly _comments As New TextBox With {.Dock = DockStyle.Bottom, .Multiline = True, .Height = 80, .ScrollBars = ScrollBars.Vertical}
    Private ReadOnly _scanBox As New TextBox With {.Width = 220}
    Private ReadOnly _totals As New Label With {.AutoSize = True, .Margin = New Padding(20, 8, 20, 3)}
    Private ReadOnly _tenderButton As New Button With {.Text = "Tender", .AutoSize = True}
    Private _refreshing As Boolean
    Private _document As PosDocument

    <STAThread()>
    Public Shared Sub Main(args As String())
        Application.EnableVisualStyles()
        Application.Run(New PosHostForm(If(args.Length > 0, Path.GetFullPath(args(0)), AppDomain.CurrentDomain.BaseDirectory)))
        ' The add-on's finalizers write to the console: they run here, while it is still open.
        GC.Collect()
        GC.WaitForPendingFinalizers()
    End Sub

    ''' <summary>The host with the add-ons of that folder; the data file is PosHostData.xml beside this program.</summary>
    Public Sub New(addonFolder As String)
        _addonFolder = addonFolder
        Service = New PosService(New PosStore(Path.Combine(Path.GetDirectoryName(GetType(PosHostForm).Assembly.Location), "PosHostData.xml")))
        Service.WhenDocumentChanged.Subscribe(Sub(changed) OnDocumentChanged())
        BuildScreen()
        AddHandler Application.Idle, AddressOf EnableFormsAfterHiddenDialogs
    End Sub

    Public ReadOnly Property Service As PosService

    ''' <summary>The open screen's document; Nothing when no screen is open.</summary>
    Public Property Document As PosDocument
        Get
            Return _document
        End Get
        Private Set(value As PosDocument)
            _document = value
        End Set
    End Property

    Public ReadOnly Property AccessPoints As IList(Of IAccessPoint)
        Get
            Return _accessPoints.AsReadOnly()
        End Get
    End Property

    Protected Overrides Sub OnShown(e As EventArgs)
        MyBase.OnShown(e)
        Start()
    End Sub

    ''' <summary>
    ''' Composes the add-ons (once): one button for each IAccessPoint, Command area first, then the
    ''' System area's IAddon workers.
    ''' </summary>
    Public Sub Start()
        If _container IsNot Nothing Then Return
        Dim catalog As New AggregateCatalog
        For Each name As String In AddonFiles
            Dim file As String = Path.Combine(_addonFolder, name)
            If Not IO.File.Exists(file) Then
                Console.WriteLine("PosHost: no add-on at " & file)
                Continue For
            End If
            Try
                catalog.Catalogs.Add(New AssemblyCatalog(file))
                Console.WriteLine("PosHost: composing " & file)
            Catch ex As Exception
                Console.WriteLine("PosHost: cannot load {0}: {1}", file, ex)
            End Try
        Next
        _container = New CompositionContainer(catalog)
        _container.ComposeExportedValue(Of IPOSService)(Service)
        Try
            _container.SatisfyImportsOnce(Me)
        Catch ex As Exception
            Console.WriteLine("PosHost: composition failed: " & ex.ToString())
        End Try

        For Each export As Lazy(Of IAccessPoint, IDictionary(Of String, Object)) In _accessPointExports.OrderBy(Function(x) Area(x.Metadata))
            Try
                Dim accessPoint As IAccessPoint = export.Value
                Dim button As New Button With {.Text = accessPoint.Caption, .AutoSize = True, .Tag = accessPoint}
                AddHandler button.Click, Sub() Press(accessPoint)
                AddHandler accessPoint.CanExecuteChanged, Sub() RefreshButtons()
                _accessPoints.Add(accessPoint)
                _addonButtons.Controls.Add(button)
                Console.WriteLine("PosHost: button ""{0}"" (area {1}, access point {2})", accessPoint.Caption, Area(export.Metadata), export.Metadata("AccessPoint"))
            Catch ex As Exception
                Console.WriteLine("PosHost: an access point failed: " & ex.ToString())
            End Try
        Next
        _systemAddons = Create(_addonFactories, {POSArea.System})
        RefreshButtons()
    End Sub

    Public Sub OpenReceipt()
        OpenScreen(POSSchemaType.SalesReceipt, ReceiptAreas)
    End Sub

    Public Sub OpenVoucher()
        OpenScreen(POSSchemaType.Voucher, VoucherAreas)
    End Sub

    ''' <summary>Disposes the open screen's scan handlers and workers and drops its document.</summary>
    Public Sub CloseScreen()
        DisposeParts(_screenScanHandlers)
        DisposeParts(_screenAddons)
        _screenScanHandlers.Clear()
        _screenAddons.Clear()
        Document = Nothing
        RefreshScreen()
    End Sub

    ''' <summary>
    ''' Hands the scan to the open screen's scan handlers of that type (Barcode from a scanner, Text
    ''' when typed), each getting what the one before returned. Empty: done; otherwise the item of
    ''' that code (UPC, ALU or item number) is added.
    ''' </summary>
    Public Sub Scan(text As String, barcode As Boolean)
        Dim current As PosDocument = Document
        If current Is Nothing Then
            Console.WriteLine("PosHost: scan ""{0}"" ignored, no screen is open", text)
            Return
        End If
        Dim scanType As POSScanType = If(barcode, POSScanType.Barcode, POSScanType.Text)
        Dim code As String = text
        For Each handler As Tuple(Of IDictionary(Of String, Object), ExportLifetimeContext(Of IScanHandler)) In _screenScanHandlers.ToList()
            If Not scanType.Equals(handler.Item1("ScanType")) Then Continue For
            code = handler.Item2.Value.HandleScan(code)
            Console.WriteLine("PosHost: {0} scan ""{1}"": {2} returned ""{3}""", scanType, text, handler.Item2.Value.GetType().Name, code)
            If String.IsNullOrEmpty(code) Then Return
        Next
        current.AddItem(code)
    End Sub

    ''' <summary>Executes the access point of that caption if it can execute; False when it can't or there is none.</summary>
    Public Function PressButton(caption As String) As Boolean
        Dim accessPoint As IAccessPoint = _accessPoints.FirstOrDefault(Function(x) x.Caption = caption)
        Return accessPoint IsNot Nothing AndAlso Press(accessPoint)
    End Function

    ''' <summary>Makes the customer of that CustomerID the document's customer (BillToCustSID).</summary>
    Public Sub ChooseCustomer(customerId As String)
        Dim customer As XmlElement = Service.Store.FindCustomer(customerId)
        If Document Is Nothing OrElse customer Is Nothing Then
            Console.WriteLine("PosHost: customer ""{0}"" not chosen", customerId)
            Return
        End If
        Document.SetFieldValue(Of Long)("BillToCustSID", CLng(PosStore.Text(customer, "ListID")))
    End Sub

    ''' <summary>Tenders the open receipt; it is then saved (no longer new or modified).</summary>
    Public Sub Tender()
        If Document Is Nothing OrElse Document.SchemaType <> POSSchemaType.SalesReceipt Then Return
        Document.Tender()
        RefreshScreen()
    End Sub

    Public Sub SelectLine(index As Integer)
        If Document Is Nothing Then Return
        Document.SelectLine(index)
        RefreshScreen()
    End Sub

    Protected Overrides Sub Dispose(disposing As Boolean)
        If disposing Then RemoveHandler Application.Idle, AddressOf EnableFormsAfterHiddenDialogs
        If disposing AndAlso _container IsNot Nothing Then
            CloseScreen()
            DisposeParts(_systemAddons)
            _container.Dispose()
            _container = Nothing
        End If
        MyBase.Dispose(disposing)
    End Sub

    ''' <summary>
    ''' Under Mono a modal dialog that ends by being hidden (as the add-on's tare dialogs do) leaves
    ''' every other form disabled, and one that disposes itself (as Edit Serial Settings does) leaves
    ''' the dialog under it disabled; Windows enables them again. So once no modal dialog is showing,
    ''' the disabled forms of this thread are enabled; while one is, the topmost (last opened) and
    ''' the forms it holds are.
    ''' </summary>
    Private Sub EnableFormsAfterHiddenDialogs(sender As Object, e As EventArgs)
        Dim forms As List(Of Form) = Application.OpenForms.Cast(Of Form)().Where(Function(x) Not x.InvokeRequired).ToList()
        Dim topDialog As Form = forms.LastOrDefault(Function(x) x.Modal AndAlso x.Visible)
        For Each form As Form In forms.Where(Function(x) Not x.Enabled AndAlso (topDialog Is Nothing OrElse x.TopLevelControl Is topDialog))
            form.Enabled = True
        Next
    End Sub

    Private Sub OpenScreen(schemaType As POSSchemaType, areas As POSArea())
        CloseScreen()
        _screenAddons = Create(_addonFactories, areas)
        _screenScanHandlers = Create(_scanHandlerFactories, areas)
        Document = New PosDocument(Service, schemaType)
        Document.Publish()
    End Sub

    Private Function Press(accessPoint As IAccessPoint) As Boolean
        If Not accessPoint.CanExecute(Nothing) Then Return False
        Console.WriteLine("PosHost: pressed """ & accessPoint.Caption & """")
        accessPoint.Execute(Nothing)
        RefreshButtons()
        Return True
    End Function

    Private Shared Function Area(metadata As IDictionary(Of String, Object)) As POSArea
        Dim value As Object = Nothing
        metadata.TryGetValue("Area", value)
        Return CType(value, POSArea)
    End Function

    Private Shared Function Create(Of T)(factories As IEnumerable(Of ExportFactory(Of T, IDictionary(Of String, Object))), areas As POSArea()) As List(Of Tuple(Of IDictionary(Of String, Object), ExportLifetimeContext(Of T)))
        Dim created As New List(Of Tuple(Of IDictionary(Of String, Object), ExportLifetimeContext(Of T)))
        For Each factory As ExportFactory(Of T, IDictionary(Of String, Object)) In factories.Where(Function(x) areas.Contains(Area(x.Metadata)))
            Try
                Dim part As ExportLifetimeContext(Of T) = factory.CreateExport()
                created.Add(Tuple.Create(factory.Metadata, part))
                Console.WriteLine("PosHost: created {0} (area {1})", part.Value.GetType().Name, Area(factory.Metadata))
            Catch ex As Exception
                Console.WriteLine("PosHost: a {0} failed: {1}", GetType(T).Name, ex)
            End Try
        Next
        Return created
    End Function

    Private Shared Sub DisposeParts(Of T)(parts As List(Of Tuple(Of IDictionary(Of String, Object), ExportLifetimeContext(Of T))))
        For Each part As Tuple(Of IDictionary(Of String, Object), ExportLifetimeContext(Of T)) In parts
            Try
                part.Item2.Dispose()
            Catch ex As Exception
                Console.WriteLine("PosHost: disposing a {0} failed: {1}", GetType(T).Name, ex)
            End Try
        Next
    End Sub

    Private Sub BuildScreen()
        Text = "Point of Sale (host stand-in)"
        Size = New Size(1000, 650)

        Dim hostBar As New FlowLayoutPanel With {.Dock = DockStyle.Top, .AutoSize = True}
        hostBar.Controls.Add(NewButton("Receipt", AddressOf OpenReceipt))
        hostBar.Controls.Add(NewButton("Voucher", AddressOf OpenVoucher))
        hostBar.Controls.Add(NewButton("Close screen", AddressOf CloseScreen))

        Dim header As New FlowLayoutPanel With {.Dock = DockStyle.Top, .AutoSize = True}
        header.Controls.Add(_screenLabel)
        header.Controls.Add(New Label With {.Text = "Customer:", .AutoSize = True, .Margin = New Padding(3, 8, 3, 3)})
        header.Controls.Add(_customers)
        For Each customer As XmlElement In Service.Store.Customers
            _customers.Items.Add(PosStore.Text(customer, "CustomerID") & " - " & PosStore.Text(customer, "FullName"))
        Next
        AddHandler _customers.SelectedIndexChanged, Sub()
                                                        If Not _refreshing AndAlso _customers.SelectedIndex >= 0 Then ChooseCustomer(PosStore.Text(Service.Store.Customers.ElementAt(_customers.SelectedIndex), "CustomerID"))
                                                    End Sub

        For Each column As String In {"Item #", "Desc1", "Desc2", "Qty", "Price", "Ext. Price"}
            _lines.Columns(_lines.Columns.Add(column, column)).ReadOnly = column <> "Qty" AndAlso column <> "Price"
        Next
        AddHandler _lines.CellClick, Sub(sender, e)
                                         If Document IsNot Nothing Then Document.SelectLine(e.RowIndex)
                                     End Sub
        AddHandler _lines.CellEndEdit, AddressOf LineEdited

        AddHandler _comments.Validated, Sub()
                                            If Document IsNot Nothing AndAlso _comments.Text <> Document.GetFieldString("Comments") & String.Empty Then Document.SetFieldString("Comments", _comments.Text)
                                        End Sub

        Dim scanBar As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .AutoSize = True}
        scanBar.Controls.Add(New Label With {.Text = "Scan:", .AutoSize = True, .Margin = New Padding(3, 8, 3, 3)})
        scanBar.Controls.Add(_scanBox)
        AddHandler _scanBox.KeyDown, Sub(sender, e)
                                         If e.KeyCode = Keys.Enter Then
                                             e.SuppressKeyPress = True
                                             ScanBox(False)
                                         End If
                                     End Sub
        scanBar.Controls.Add(NewButton("Barcode", Sub() ScanBox(True)))
        scanBar.Controls.Add(NewButton("Delete line", Sub()
                                                          If Document IsNot Nothing AndAlso Document.SelectedItem IsNot Nothing Then Document.DeleteItem(Document.SelectedItem)
                                                      End Sub))
        scanBar.Controls.Add(_totals)
        scanBar.Controls.Add(_tenderButton)
        AddHandler _tenderButton.Click, Sub() Tender()

        ' Docking goes from the last added control to the first.
        Controls.Add(_lines)
        Controls.Add(New Label With {.Text = "Comments:", .Dock = DockStyle.Bottom, .AutoSize = True})
        Controls.Add(_comments)
        Controls.Add(scanBar)
        Controls.Add(header)
        Controls.Add(_addonButtons)
        Controls.Add(hostBar)
        RefreshScreen()
    End Sub

    Private Shared Function NewButton(caption As String, action As Action) As Button
        Dim button As New Button With {.Text = caption, .AutoSize = True}
        AddHandler button.Click, Sub() action()
        Return button
    End Function

    Private Sub ScanBox(barcode As Boolean)
        Dim text As String = _scanBox.Text.Trim()
        _scanBox.Clear()
        If text <> String.Empty Then Scan(text, barcode)
    End Sub

    Private Sub LineEdited(sender As Object, e As DataGridViewCellEventArgs)
        Dim current As PosDocument = Document
        Dim value As Decimal
        If current Is Nothing OrElse e.RowIndex >= current.Lines.Count OrElse
                Not Decimal.TryParse(CStr(_lines.Rows(e.RowIndex).Cells(e.ColumnIndex).Value), value) Then
            BeginInvoke(New Action(AddressOf RefreshScreen))
            Return
        End If
        Dim line As PosLine = current.Lines(e.RowIndex)
        Dim field As String = If(_lines.Columns(e.ColumnIndex).Name = "Qty", current.QtyField, current.PriceField)
        ' The grid may not be refilled while it ends the edit.
        BeginInvoke(New Action(Sub() line.SetFieldValue(Of Decimal)(field, value)))
    End Sub

    Private Sub OnDocumentChanged()
        If InvokeRequired Then
            BeginInvoke(New Action(AddressOf RefreshScreen))
        Else
            RefreshScreen()
        End If
    End Sub

    Private Sub RefreshScreen()
        Dim current As PosDocument = Document
        _refreshing = True
        Try
            _lines.Rows.Clear()
            If current Is Nothing Then
                _screenLabel.Text = "No screen open"
                _comments.Text = String.Empty
                _customers.SelectedIndex = -1
                _totals.Text = String.Empty
            Else
                _screenLabel.Text = String.Format("{0} {1}{2}", If(current.SchemaType = POSSchemaType.SalesReceipt, "Receipt", "Voucher"),
                                                  current.GetFieldString("InvcNum"), If(current.IsNew, String.Empty, " (saved)"))
                For Each line As PosLine In current.Lines
                    Dim row As Integer = _lines.Rows.Add(line.GetFieldString("ItemNum"), line.GetFieldString("Desc1"), line.GetFieldString("Desc2"),
                                                         line.Number(current.QtyField), line.Number(current.PriceField).ToString("0.00"),
                                                         line.Number(current.ExtendedField).ToString("0.00"))
                    _lines.Rows(row).Selected = line Is current.SelectedItem
                Next
                If Not _comments.Focused Then _comments.Text = current.GetFieldString("Comments")
                _customers.SelectedIndex = Service.Store.Customers.ToList().FindIndex(Function(x) PosStore.Text(x, "ListID") = current.GetFieldString("BillToCustSID"))
                _totals.Text = String.Format("Subtotal {0:0.00}   Tax {1:0.00}   Tender {2}", current.Number("Subtotal"), current.Number("Tax"), current.GetFieldString("Tender"))
            End If
            _tenderButton.Enabled = current IsNot Nothing AndAlso current.SchemaType = POSSchemaType.SalesReceipt
        Finally
            _refreshing = False
        End Try
        RefreshButtons()
    End Sub

    ''' <summary>Enables each access point's button by its CanExecute.</summary>
    Private Sub RefreshButtons()
        If InvokeRequired Then
            BeginInvoke(New Action(AddressOf RefreshButtons))
            Return
        End If
        For Each button As Button In _addonButtons.Controls
            Try
                button.Enabled = DirectCast(button.Tag, IAccessPoint).CanExecute(Nothing)
            Catch ex As Exception
                button.Enabled = False
                Console.WriteLine("PosHost: CanExecute of ""{0}"" failed: {1}", button.Text, ex.Message)
            End Try
        Next
    End Sub

End Class
