' Adds two parts to the point-of-sale host through MEF exports: an inventory item button that
' weighs a truck out, and a system add-on that keeps the latest voucher entity in the shared
' CachedVoucherEntity. The button reads AllowScrapFunctions once and passes the injected host
' service to APP_Common.WeighTruckItem. The add-on subscribes to the host's document-changed
' stream only when the scale license is valid and EnableScale is set. On Dispose it checks both
' conditions again before ending that subscription.
Imports DeployLX.Licensing.v5
Imports System.Data
Imports System.Data.SqlClient
Imports System.ComponentModel.Composition
Imports System.ComponentModel
Imports Intuit.RSG.AddonContracts
Imports Intuit.RSG.AddonContracts.Host
Imports Intuit.RSG.BusinessSuite
Imports System.Xml.Serialization
Imports CustomControls
Imports System.Drawing.Imaging
Imports System.Windows
Imports System.Reactive.Linq
Imports System.Reactive.Subjects

Namespace AbilityScaleQBPOSAddon
    <Export(GetType(IAccessPoint)), AccessPointMetadata(Area:=POSArea.Inventory, AccessPoint:=POSAccessPoint.Item)>
    Public Class AbilityScaleScrapWeighOutTruck
        Implements IAccessPoint, IDisposable
        ''' <summary>
        ''' MEF fills this after construction, so Execute can use it but the constructor cannot.
        ''' </summary>
        <Import()> Private _service As Host.IPOSService
        Private ButtonIsEnabled As Boolean
        Protected Sub New()
            ' Read only once, here. CanExecute returns this value and the class never raises
            ' CanExecuteChanged, so the host sees it fixed for the instance's life. A setting that
            ' CBool cannot convert makes construction throw.
            ButtonIsEnabled = CBool(APP_Config.getAppSetting("AllowScrapFunctions"))
        End Sub
        Public Sub Execute(parameter As Object) Implements IAccessPoint.Execute
            APP_Common.WeighTruckItem(_service, "Out")
        End Sub

        Public Function CanExecute(parameter As Object) As Boolean Implements IAccessPoint.CanExecute
            Return ButtonIsEnabled
        End Function

        Public Event CanExecuteChanged As EventHandler Implements IAccessPoint.CanExecuteChanged
        ReadOnly Property Caption As String Implements IAccessPoint.Caption
            Get
                Return "Weigh Out Truck"
            End Get
        End Property
        Protected Overrides Sub Finalize()
            MyBase.Finalize()
            Console.WriteLine("Button Destroyed")
        End Sub
        Sub Dispose() Implements IDisposable.Dispose
            Console.WriteLine("Button Disposed")
        End Sub
    End Class

    <Export(GetType(IAddon)), AddonMetadata(Area:=POSArea.System)>
    Public Class UpdateLocalCauchOfVoucherEntity
        Implements IAddon, IDisposable
        Private ReadOnly _WhenVoucherChanged As IDisposable

        <ImportingConstructor>
        Public Sub New(service As Host.IPOSService)
            WriteLog("UpdateLocalCauchOfEntity Entered", POSLoggerSeverity.Debug)
            ' The subscription exists only when both tests pass, and Dispose repeats them to
            ' decide whether there is one to release. CBool is outside the Try, so a bad setting
            ' value throws from the constructor.
            If IntegratedScaleLicenseIsValid AndAlso CBool(APP_Config.getAppSetting("EnableScale")) Then
                Try
                    'Below we subscribe to the WhenDocumentChanged Event
                    'So that everytime a new voucher entity is created e.g. on opening the voucher sreen, this code updates the cached Entity. If you need to execute logic on every new voucher entity, this is where you would create that logic.
                    _WhenVoucherChanged = service.WhenDocumentChanged.Where(Function(x) (x.SchemaType = POSSchemaType.Voucher)).Subscribe(AddressOf UpdateCauchedVoucherEntity)

                Catch ex As Exception
                    WriteErrorLog("QBPOSAddon.UpdateLocalCauchOfVoucherEntity.New() --- " & ex.Message)
                End Try
            End If
        End Sub
        Private Sub UpdateCauchedVoucherEntity(posEntity As IPOSEntity)
            ' Each voucher event overwrites the previous entity, so the shared field holds only
            ' the most recent one.
            CachedVoucherEntity = posEntity
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Try
                If IntegratedScaleLicenseIsValid AndAlso CBool(APP_Config.getAppSetting("EnableScale")) Then
                    ' Ends the Rx subscription so the host stream stops calling
                    ' UpdateCauchedVoucherEntity.
                    _WhenVoucherChanged.Dispose()
                End If
            Catch ex As Exception
                WriteErrorLog(Now.ToString & " --- " & "QBPOSAddon.UpdateLocalCauchOfEntity.Leave() --- " & ex.Message)
            End Try
            WriteLog("UpdateLocalCauchOfEntity disposed", POSLoggerSeverity.Debug)
            Console.WriteLine("Worker Disposed")
        End Sub
        Protected Overrides Sub Finalize()
            WriteLog("UpdateLocalCauchOfEntity destroyed", POSLoggerSeverity.Debug)
            Console.WriteLine("Worker Destroyed")
        End Sub
    End Class
End Namespace
