' STAND-IN: the point-of-sale host's service and documents, for the host stand-in (PosHost). The
' add-on gets PosService as its IPOSService; the receipt and voucher are PosDocument objects whose
' lines are PosLine objects, their fields read and set by name.
Imports System.Reactive.Subjects
Imports Intuit.RSG.AddonContracts
Imports Intuit.RSG.AddonContracts.Host

''' <summary>
''' What the host offers the add-on: document changes, queries over the store data, messages and
''' console loggers.
''' </summary>
Public Class PosService
    Implements IPOSService

    Private ReadOnly _whenDocumentChanged As New Subject(Of IPOSEntity)

    Public Sub New(store As PosStore)
        Me.Store = store
    End Sub

    Public ReadOnly Property Store As PosStore

    ''' <summary>False shows messages on the console only (for tests), True also in a message box.</summary>
    Public Property ShowMessageBoxes As Boolean = True

    Public ReadOnly Property WhenDocumentChanged As IObservable(Of IPOSEntity) Implements IPOSService.WhenDocumentChanged
        Get
            Return _whenDocumentChanged
        End Get
    End Property

    Public Function ProcessQBPOSXMLRequest(request As String) As String Implements IPOSService.ProcessQBPOSXMLRequest
        Return Store.ProcessRequest(request)
    End Function

    Public Sub ShowMessage(message As String) Implements IPOSService.ShowMessage
        Console.WriteLine("MESSAGE: " & message)
        If ShowMessageBoxes Then MessageBox.Show(message, "Point of Sale")
    End Sub

    Public Function GetLogger(type As Type) As IPOSLogger Implements IPOSService.GetLogger
        Return New PosLogger(type.Name)
    End Function

    Private _emitting As Boolean
    Private _pending As PosDocument

    ''' <summary>
    ''' Writes the document and its lines to the console, then emits it on the caller's thread. A
    ''' change that a subscriber makes while it handles an emission is not emitted into it: the
    ''' document is emitted once more after the subscribers return.
    ''' </summary>
    Friend Sub DocumentChanged(document As PosDocument)
        _pending = document
        If _emitting Then Exit Sub
        _emitting = True
        Try
            While _pending IsNot Nothing
                document = _pending
                _pending = Nothing
                Console.WriteLine(document.Describe())
                _whenDocumentChanged.OnNext(document)
            End While
        Finally
            _emitting = False
        End Try
    End Sub

End Class

Public Class PosLogger
    Implements IPOSLogger

    Private ReadOnly _source As String

    Public Sub New(source As String)
        _source = source
    End Sub

    Private Sub Write(level As String, message As String)
        Console.WriteLine("{0:HH:mm:ss} {1} {2}: {3}", Now, level, _source, message)
    End Sub

    Public Sub Inform(message As String) Implements IPOSLogger.Inform
        Write("INFO", message)
    End Sub

    Public Sub Verbose(message As String) Implements IPOSLogger.Verbose
        Write("VERBOSE", message)
    End Sub

    Public Sub Debug(message As String) Implements IPOSLogger.Debug
        Write("DEBUG", message)
    End Sub

    Public Sub [Error](message As String) Implements IPOSLogger.Error
        Write("ERROR", message)
    End Sub

    Public Sub Fatal(message As String) Implements IPOSLogger.Fatal
        Write("FATAL", message)
    End Sub

    Public Sub Warn(message As String) Implements IPOSLogger.Warn
        Write("WARN", message)
    End Sub

End Class

''' <summary>Fields by name. GetFieldValue converts the stored value to the type asked for.</summary>
Public MustInherit Class PosFields
    Implements IPOSData

    Private ReadOnly _fields As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)

    ''' <summary>The stored value, read or written without any recomputing or change notice.</summary>
    Friend Property Field(name As String) As Object
        Get
            Dim value As Object = Nothing
            _fields.TryGetValue(name, value)
            Return value
        End Get
        Set(value As Object)
            ' Text keeps its line breaks as bare line feeds, as XML-backed documents keep them.
            If TypeOf value Is String Then value = CStr(value).Replace(vbCrLf, vbLf).Replace(vbCr, vbLf)
            _fields(name) = value
        End Set
    End Property

    Friend Function Number(name As String) As Decimal
        Return GetFieldValue(Of Decimal)(name)
    End Function

    Public Function GetFieldValue(Of T)(fieldName As String) As T Implements IPOSDataReader.GetFieldValue
        Dim value As Object = Field(fieldName)
        If value Is Nothing Then Return Nothing
        If TypeOf value Is T Then Return DirectCast(value, T)
        If TypeOf value Is String AndAlso CStr(value).Trim() = String.Empty Then Return Nothing
        Return DirectCast(Convert.ChangeType(value, GetType(T), CultureInfo.InvariantCulture), T)
    End Function

    Public Function GetFieldString(fieldName As String) As String Implements IPOSDataReader.GetFieldString
        Dim value As Object = Field(fieldName)
        If value Is Nothing Then Return Nothing
        Return Convert.ToString(value, CultureInfo.InvariantCulture)
    End Function

    Public Sub SetFieldValue(Of T)(fieldName As String, value As T) Implements IPOSData.SetFieldValue
        Field(fieldName) = value
        FieldChanged(fieldName)
    End Sub

    Public Sub SetFieldString(fieldName As String, value As String) Implements IPOSData.SetFieldString
        Field(fieldName) = value
        FieldChanged(fieldName)
    End Sub

    Protected MustOverride Sub FieldChanged(fieldName As String)

End Class

''' <summary>A line of a receipt or voucher.</summary>
Public Class PosLine
    Inherits PosFields

    Private ReadOnly _document As PosDocument

    Friend Sub New(document As PosDocument)
        _document = document
    End Sub

    Protected Overrides Sub FieldChanged(fieldName As String)
        _document.LineChanged(Me, fieldName)
    End Sub

End Class

''' <summary>
''' A receipt or voucher. Receipt lines hold Qty, InvcItemPrc and ExtPrc; voucher lines ItmRcvd,
''' VouItmCost and ExtCost. Each change recomputes the totals and is emitted by the service.
''' </summary>
Public Class PosDocument
    Inherits PosFields
    Implements IPOSEntity, IPOSDocumentItems

    Private Shared _lastDocSid As Long = 930000
    Private ReadOnly _service As PosService
    Private ReadOnly _lines As New List(Of PosLine)
    Private _selected As PosLine
    Private _isNew As Boolean = True
    Private _isModified As Boolean

    Public Sub New(service As PosService, schemaType As POSSchemaType)
        _service = service
        Me.SchemaType = schemaType
        Dim sid As Long = Threading.Interlocked.Increment(_lastDocSid)
        Field("DocSID") = sid
        Field("InvcNum") = CInt(sid - 930000)
        Field("BillToCustSID") = 0L
        Field("Comments") = String.Empty
        Field("Subtotal") = 0D
        Field("Tax") = 0D
        Field("DocTaxPrc") = 0D
        Field("DiscPrc") = 0D
    End Sub

    Public ReadOnly Property SchemaType As POSSchemaType Implements IPOSEntity.SchemaType

    Public ReadOnly Property IsNew As Boolean Implements IPOSEntity.IsNew
        Get
            Return _isNew
        End Get
    End Property

    Public ReadOnly Property IsModified As Boolean Implements IPOSEntity.IsModified
        Get
            Return _isModified
        End Get
    End Property

    Public ReadOnly Property QtyField As String
        Get
            Return If(SchemaType = POSSchemaType.SalesReceipt, "Qty", "ItmRcvd")
        End Get
    End Property

    Public ReadOnly Property PriceField As String
        Get
            Return If(SchemaType = POSSchemaType.SalesReceipt, "InvcItemPrc", "VouItmCost")
        End Get
    End Property

    Public ReadOnly Property ExtendedField As String
        Get
            Return If(SchemaType = POSSchemaType.SalesReceipt, "ExtPrc", "ExtCost")
        End Get
    End Property

    Public ReadOnly Property Lines As IList(Of PosLine)
        Get
            Return _lines.AsReadOnly()
        End Get
    End Property

    Public ReadOnly Property SelectedItem As IPOSData Implements IPOSDocumentItems.SelectedItem
        Get
            Return _selected
        End Get
    End Property

    Public ReadOnly Property Items As IEnumerable(Of IPOSData) Implements IPOSDocumentItems.Items
        Get
            Return _lines.ToArray()
        End Get
    End Property

    ''' <summary>Selects a line (no document change).</summary>
    Public Sub SelectLine(index As Integer)
        If index >= 0 AndAlso index < _lines.Count Then _selected = _lines(index)
    End Sub

    ''' <summary>
    ''' Adds the item whose UPC, ALU or item number is the code, or sets the customer whose
    ''' CustomerID it is.
    ''' </summary>
    Public Sub AddItem(code As String) Implements IPOSDocumentItems.AddItem
        Dim item As XmlElement = _service.Store.FindItem(code)
        If item IsNot Nothing Then
            AddLine(item)
            Return
        End If
        Dim customer As XmlElement = _service.Store.FindCustomer(code)
        If customer IsNot Nothing Then
            SetFieldValue(Of Long)("BillToCustSID", CLng(PosStore.Text(customer, "ListID")))
        Else
            _service.ShowMessage(String.Format("No item or customer was found for ""{0}"".", code))
        End If
    End Sub

    Public Sub AddItem(itemNumber As Long) Implements IPOSDocumentItems.AddItem
        Dim item As XmlElement = _service.Store.FindItem(itemNumber)
        If item Is Nothing Then
            _service.ShowMessage(String.Format("No item number {0} was found.", itemNumber))
        Else
            AddLine(item)
        End If
    End Sub

    Public Sub DeleteItem(item As IPOSData) Implements IPOSDocumentItems.DeleteItem
        Dim index As Integer = _lines.IndexOf(TryCast(item, PosLine))
        If index < 0 Then Return
        _lines.RemoveAt(index)
        _selected = If(_lines.Count = 0, Nothing, _lines(Math.Min(index, _lines.Count - 1)))
        Changed()
    End Sub

    ''' <summary>Tenders the receipt's total: sets Tender, then the receipt counts as saved.</summary>
    Public Sub Tender()
        SetFieldString("Tender", (Number("Subtotal") + Number("Tax")).ToString("0.00", CultureInfo.InvariantCulture))
        _isNew = False
        _isModified = False
    End Sub

    ''' <summary>Emits the document as it stands (when its screen opens).</summary>
    Friend Sub Publish()
        _service.DocumentChanged(Me)
    End Sub

    Private Sub AddLine(item As XmlElement)
        Dim line As New PosLine(Me)
        line.Field("ItemSID") = CLng(PosStore.Text(item, "ListID"))
        line.Field("ItemNum") = CLng(PosStore.Text(item, "ItemNumber"))
        For Each name As String In {"UPC", "ALU", "Desc1", "Desc2", "Size", "UnitOfMeasure"}
            line.Field(name) = PosStore.Text(item, name)
        Next
        line.Field("SerialNum") = String.Empty
        line.Field("InvnUDF1") = PosStore.Text(item, "CustomField1")
        line.Field("QBPrc1") = ItemPrice(item, "Price1")
        line.Field(QtyField) = 1D
        line.Field(PriceField) = ItemPrice(item, If(SchemaType = POSSchemaType.SalesReceipt, "Price1", "Cost"))
        line.Field(ExtendedField) = line.Number(PriceField)
        _lines.Add(line)
        _selected = line
        Changed()
    End Sub

    Private Shared Function ItemPrice(item As XmlElement, name As String) As Decimal
        Dim text As String = PosStore.Text(item, name)
        Return If(text = String.Empty, 0D, Decimal.Parse(text, CultureInfo.InvariantCulture))
    End Function

    Friend Sub LineChanged(line As PosLine, fieldName As String)
        If fieldName.Equals(QtyField, StringComparison.OrdinalIgnoreCase) OrElse fieldName.Equals(PriceField, StringComparison.OrdinalIgnoreCase) Then
            line.Field(ExtendedField) = line.Number(QtyField) * line.Number(PriceField)
        End If
        Changed()
    End Sub

    Protected Overrides Sub FieldChanged(fieldName As String)
        Changed()
    End Sub

    Private Sub Changed()
        Field("Subtotal") = _lines.Sum(Function(x) x.Number(ExtendedField))
        Field("Tax") = Number("Subtotal") * Number("DocTaxPrc") / 100
        _isModified = True
        _service.DocumentChanged(Me)
    End Sub

    ''' <summary>The document and its lines as console text; the selected line is marked with >.</summary>
    Public Function Describe() As String
        Dim sb As New System.Text.StringBuilder
        sb.AppendFormat(CultureInfo.InvariantCulture, "{0} {1}{2}{3} customer={4} subtotal={5:0.00} tax={6:0.00} tender={7} comments=""{8}""",
                          If(SchemaType = POSSchemaType.SalesReceipt, "RECEIPT", "VOUCHER"), Field("DocSID"),
                          If(IsNew, " new", String.Empty), If(IsModified, " modified", String.Empty),
                          Field("BillToCustSID"), Number("Subtotal"), Number("Tax"), GetFieldString("Tender"),
                          (GetFieldString("Comments") & String.Empty).Replace(vbCr, String.Empty).Replace(vbLf, "\n"))
        For Each line As PosLine In _lines
            sb.AppendLine()
            sb.AppendFormat(CultureInfo.InvariantCulture, "  {0} {1} | {2} | {3} | {4}={5} | {6}={7} | {8}={9}",
                              If(line Is _selected, ">", " "), line.GetFieldString("ItemNum"), line.GetFieldString("Desc1"),
                              (line.GetFieldString("Desc2") & String.Empty).Replace(vbCr, String.Empty).Replace(vbLf, "\n"),
                              QtyField, line.GetFieldString(QtyField), PriceField, line.GetFieldString(PriceField),
                              ExtendedField, line.GetFieldString(ExtendedField))
        Next
        Return sb.ToString()
    End Function

End Class
