' STAND-IN: the point-of-sale host's add-on contracts (assembly Intuit.RSG.AddonContracts), which no
' package registry serves. Only the types and members the add-on uses; interfaces, attributes and
' enums, with no behaviour. The behaviour behind them is the host stand-in's (stubs/PosHost).
Imports System.ComponentModel.Composition

Namespace Intuit.RSG.AddonContracts

    Public Enum POSArea
        Command
        Item
        SalesReceipt
        Voucher
        Inventory
        System
        EditReceipt
        WeightedMeasureVoucher
    End Enum

    Public Enum POSAccessPoint
        CheckoutItemsDemandModifier
        Item
    End Enum

    Public Enum POSScanType
        Text
        Barcode
    End Enum

    Public Enum POSSchemaType
        SalesReceipt
        Voucher
    End Enum

    ''' <summary>A command button that the host shows at its access point.</summary>
    Public Interface IAccessPoint
        Inherits System.Windows.Input.ICommand, IDisposable
        ReadOnly Property Caption As String
    End Interface

    ''' <summary>
    ''' Gets each scan first. String.Empty: the scan was used up; the scan unchanged: the host
    ''' handles it as usual; any other text: the item code the host looks up instead.
    ''' </summary>
    Public Interface IScanHandler
        Inherits IDisposable
        Function HandleScan(scan As String) As String
    End Interface

    ''' <summary>A worker that lives while the host's screen of its area is open.</summary>
    Public Interface IAddon
        Inherits IDisposable
    End Interface

    <MetadataAttribute(), AttributeUsage(AttributeTargets.Class, AllowMultiple:=False)>
    Public Class AccessPointMetadataAttribute
        Inherits Attribute
        Public Property AccessPoint As POSAccessPoint
        Public Property Area As POSArea
    End Class

    <MetadataAttribute(), AttributeUsage(AttributeTargets.Class, AllowMultiple:=False)>
    Public Class ScanHandlerMetadataAttribute
        Inherits Attribute
        Public Property Area As POSArea
        Public Property ScanType As POSScanType
    End Class

    <MetadataAttribute(), AttributeUsage(AttributeTargets.Class, AllowMultiple:=False)>
    Public Class AddonMetadataAttribute
        Inherits Attribute
        Public Property Area As POSArea
    End Class

End Namespace

Namespace Intuit.RSG.AddonContracts.Host

    Public Interface IPOSService
        ReadOnly Property WhenDocumentChanged As IObservable(Of IPOSEntity)
        Function ProcessQBPOSXMLRequest(request As String) As String
        Sub ShowMessage(message As String)
        Function GetLogger(type As Type) As IPOSLogger
    End Interface

    Public Interface IPOSLogger
        Sub Inform(message As String)
        Sub Verbose(message As String)
        Sub Debug(message As String)
        Sub [Error](message As String)
        Sub Fatal(message As String)
        Sub Warn(message As String)
    End Interface

    Public Interface IPOSDataReader
        Function GetFieldValue(Of T)(fieldName As String) As T
        Function GetFieldString(fieldName As String) As String
    End Interface

    Public Interface IPOSData
        Inherits IPOSDataReader
        Sub SetFieldValue(Of T)(fieldName As String, value As T)
        Sub SetFieldString(fieldName As String, value As String)
    End Interface

    ''' <summary>A document; the host's entity object also implements IPOSDocumentItems.</summary>
    Public Interface IPOSEntity
        Inherits IPOSData
        ReadOnly Property SchemaType As POSSchemaType
        ReadOnly Property IsNew As Boolean
        ReadOnly Property IsModified As Boolean
    End Interface

    Public Interface IPOSDocumentItems
        ReadOnly Property SelectedItem As IPOSData
        ReadOnly Property Items As IEnumerable(Of IPOSData)
        Sub AddItem(code As String)
        Sub AddItem(itemNumber As Long)
        Sub DeleteItem(item As IPOSData)
    End Interface

End Namespace
