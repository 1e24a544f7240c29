' Adds three command buttons to the point-of-sale checkout screen by exporting them to MEF as
' IAccessPoint: a settings button, a truck-select button and a weigh-in button. The settings
' button's constructor does the add-on's start-up work: it sets the shared config paths, validates
' the config and database, checks the license through SecureLicenseManager, and sets the flags and
' the AllowScrapFunctions setting that the other two buttons read. The truck-select button writes
' a weighing block into the receipt comments and then adds the customer's items one at a time. The
' weigh-in button passes its work to the shared WeighTruckItem routine. Long work runs while a
' progress dialog shows on its own thread, and stopThread is cleared before each such thread
' starts.
Imports System.Text
Imports Intuit.RSG.AddonContracts
Imports Intuit.RSG.AddonContracts.Host
Imports Intuit.RSG.AddonContracts.Context
Imports System.ComponentModel.Composition
Imports System.Xml
Imports System.Reactive.Concurrency
Imports DeployLX.Licensing.v5

Namespace AbilityScaleQBPOSAddon
''' <summary>
''' Placed in the checkout command area; MEF builds it through the importing constructor, which is
''' where start-up runs.
''' </summary>
<Intuit.RSG.AddonContracts.AccessPointMetadata(AccessPoint:=POSAccessPoint.CheckoutItemsDemandModifier, Area:=POSArea.Command)> _
<System.ComponentModel.Composition.Export(GetType(Intuit.RSG.AddonContracts.IAccessPoint))> _
Public Class AbilityScaleSideSettingsButton
    Implements Intuit.RSG.AddonContracts.IAccessPoint

    ''' <summary>
    ''' MEF fills this import only after the constructor returns, so it is Nothing inside New; the
    ''' Nothing checks in Execute and the timer tick cover that gap.
    ''' </summary>
    <Import()> _
    Dim _service As IPOSService
    ''' <summary>
    ''' Created only on a first run, so the setup interview opens about 2.5 seconds after load
    ''' rather than inside the constructor.
    ''' </summary>
    Private WithEvents initTIMER As Timer
    Public Event CanExecuteChanged As System.EventHandler Implements System.Windows.Input.ICommand.CanExecuteChanged

    ''' <summary>
    ''' Order matters: the config paths must be set before ValidateAppConfig and logging, the splash
    ''' stays up through both check stages, and POShandle is read only after the splash is disposed,
    ''' so it does not point at the splash window.
    ''' </summary>
    <ImportingConstructor()> _
    Protected Sub New(service As IPOSService)
        Dim tmpSplashScreen As frmSplashScreen

        Try
            tmpSplashScreen = New frmSplashScreen()
            tmpSplashScreen.Show()
            ' Lets the splash screen paint before the blocking config and license work that runs
            ' on this same thread.
            Application.DoEvents()

            ' These paths sit under common application data, shared by all users; Execute and
            ' CanExecute reuse them later.
            configDirPath = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) + "\AlroLor\GarvoMex\"
            configFilepath = configDirPath + "IntegratedScale.config"
            WriteLog("QBPOSAddon.AbilityScaleSideSettingsButton.New() --- This is haunted debug version", POSLoggerSeverity.Info)
            WriteLog("QBPOSAddon.AbilityScaleSideSettingsButton.New() ---", POSLoggerSeverity.Info)

            Try
                'Load my POS company system, read config 
                If ValidateAppConfig(configDirPath, configFilepath) Then
                    'prepare for license check 
                    IntegratedScaleLicenseIsValid = True 'Not performing License check for now
                    ' CBool throws on a value that is not boolean text; the inner Catch logs it
                    ' with marker 1, and ValidateDatabase is then skipped for this load.
                    If CBool(getAppSetting("FirstRun")) = True Then
                        initTIMER = New Timer
                        initTIMER.Interval = 2500
                        initTIMER.Enabled = True
                        initTIMER.Start()
                    End If
                    ' Runs only when ValidateAppConfig succeeded, after any first-run timer has
                    ' been armed.
                    ValidateDatabase(configDirPath)

                End If

            Catch ex As Exception
                WriteLog("QBPOSAddon.ScaleSettingsButton.New() 1 --- " + ex.Message, POSLoggerSeverity.Error)
            End Try

            ' The license stage runs even if the config stage failed, and its exceptions are
            ' caught here, so the splash teardown below still happens.
            Try
                If UseLicensing Then
                    ' The handlers are attached before Validate so that a delayed result is
                    ' caught; a delayed failure later sets IntegratedScaleLicenseIsValid to False.
                    DelayedLimitEvents()
                    WriteLog("QBPOSAddon.AbilityScaleSideSettingsButton.New() --- SecureLicenseManager.Validate", POSLoggerSeverity.Debug)
                    Dim info As New LicenseValidationRequestInfo()
                    ' Any earlier license object is disposed first, and errors from that are
                    ' ignored, so building the button again does not keep two licenses.
                    Try
                        If _license IsNot Nothing Then
                            _license.Dispose()
                        End If
                    Catch
                    End Try
                    _license = SecureLicenseManager.Validate(Me, GetType(AbilityScaleQBPOSAddon.AbilityScaleSideSettingsButton), info)
                    ' Truck features follow the PerformanceMonitoring serial flag, and trial
                    ' licenses always get them; for example, a paid license without the flag
                    ' leaves this False, which writes AllowScrapFunctions as False, and both scrap
                    ' buttons then disable themselves.
                    LicAllowsTruckScaleFeatures = _license.GetFlag(SerialNumberFlags.PerformanceMonitoring)
                    If LicAllowsTruckScaleFeatures = False AndAlso _license.IsTrial Then
                        LicAllowsTruckScaleFeatures = True
                    End If

                    If Not LicAllowsTruckScaleFeatures Then
                        'Make sure that if we dont have a valid license for truck scale that truck functions are not available to minimize possible time spent for support
                        setAppSetting("AllowScrapFunctions", "False")
                    End If
                Else
                    ' With licensing off, only a date check against timedExpire decides validity.
                    If Now > timedExpire Then
                        MsgBox(String.Format("Beta Copy, this software expired on {0}.", timedExpire.ToShortDateString()))
                        IntegratedScaleLicenseIsValid = False
                    Else
                        IntegratedScaleLicenseIsValid = True
                    End If
                End If
            Catch NoLsc As NoLicenseException
                ' When there is no license, a second silent validation with DontShowForms is
                ' tried: a trial passes with truck features, any other result is marked invalid
                ' and starts the install assistant, and an error here just marks it invalid.
                Try
                    Dim info As New LicenseValidationRequestInfo()
                    info.DontShowForms = True
                    _license = SecureLicenseManager.Validate(Me, GetType(AbilityScaleQBPOSAddon.AbilityScaleSideSettingsButton), info)
                    If _license.IsTrial Then
                        IntegratedScaleLicenseIsValid = True
                        LicAllowsTruckScaleFeatures = True
                    Else
                        IntegratedScaleLicenseIsValid = False
                        RunInstallAssist()
                    End If
                Catch
                    IntegratedScaleLicenseIsValid = False
                End Try

            Catch ex As Exception
                ' Any other license error is logged with marker 2, starts the install assistant
                ' and marks the license invalid.
                WriteLog("QBPOSAddon.AbilityScaleSideSettingsButton.New() 2 --- " + ex.Message, POSLoggerSeverity.Error)
                RunInstallAssist()
                IntegratedScaleLicenseIsValid = False
            End Try

            tmpSplashScreen.Hide()
            tmpSplashScreen.Dispose()

            POShandle = GetForegroundWindow()

        Catch ex As Exception
            ' The outer handler hides and disposes the splash only if it is still showing.
            If tmpSplashScreen IsNot Nothing Then
                If tmpSplashScreen.Visible Then
                    tmpSplashScreen.Hide()
                    tmpSplashScreen.Dispose()
                End If
            End If
            WriteLog("QBPOSAddon.AbilityScaleSideSettingsButton.New() 3 --- " + ex.Message, POSLoggerSeverity.Error)
        End Try


    End Sub

    ''' <summary>
    ''' Starts the install assistant from the 32-bit Program Files folder through the shell and does
    ''' not wait for it to exit.
    ''' </summary>
    Private Sub RunInstallAssist()
        Dim IAssistProcess As New Process
        With IAssistProcess
            .StartInfo.UseShellExecute = True
            .StartInfo.Arguments = String.Empty
            .StartInfo.FileName = System.Environment.GetFolderPath(Environment.SpecialFolder.ProgramFilesX86) & "\AlroLor\InstallAssistant.exe"
            .Start()
        End With
    End Sub

    Sub DelayedLimitEvents()
        AddHandler SecureLicenseManager.DelayedValidationComplete, AddressOf Me.SecureLicenseManager_DelayedValidationComplete
        AddHandler SecureLicenseManager.DelayedValidationFailed, AddressOf Me.SecureLicenseManager_DelayedValidationFailed
    End Sub
    ''' <summary>
    ''' A failure reported after start-up withdraws validity that was granted earlier; the
    ''' completion handler only pumps messages.
    ''' </summary>
    Sub SecureLicenseManager_DelayedValidationFailed(ByVal sender As Object, ByVal e As LicenseEventArgs)
        IntegratedScaleLicenseIsValid = False
    End Sub
    Sub SecureLicenseManager_DelayedValidationComplete(ByVal sender As Object, ByVal e As LicenseEventArgs)
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' POShandle is read again on every click. The progress thread starts before BuildUoMList, and
    ''' the blackout overlay covers the host until the setup dialog closes. The Catch also removes
    ''' the overlay, so an error does not leave the host screen darkened.
    ''' </summary>
    Public Sub Execute(ByVal parameter As Object) Implements System.Windows.Input.ICommand.Execute
        Dim tmpHandle As IntPtr
        Try
            POShandle = GetForegroundWindow()
            If ValidateAppConfig(configDirPath, configFilepath) Then
                If _service IsNot Nothing Then
                    Dim proc As New Threading.Thread(New System.Threading.ThreadStart(AddressOf showProgress))
                    stopThread = False
                    proc.Start()

                    If _service IsNot Nothing Then BuildUoMList(_service)
                    tmpHandle = Display.Blackout.POSShow(POShandle, 4, 0, "GarvoMex", "Set up Screen")
                    SetupInterview = New frmSetupInterview()
                    Display.CenterByHWND(POShandle, SetupInterview, False, 0)
                    SetupInterview.ShowDialog()
                    Display.Blackout.Dispose(tmpHandle, POShandle)
                End If
            Else
                If _service IsNot Nothing Then
                    ' This message is shown whenever the config check fails, not only on license
                    ' problems.
                    _service.ShowMessage("License could not be validated, Please contact AlroLor")
                End If
            End If
        Catch ex As Exception
            WriteErrorLog(DateAndTime.Now.ToString() & " --- " & "QBPOSAddon.ScaleSettingsButton.Execute() --- " & ex.Message)
            Display.Blackout.Dispose(tmpHandle, POShandle)
        End Try
    End Sub
    ''' <summary>
    ''' The config is validated again each time the host asks whether the button is enabled.
    ''' </summary>
    Public Function CanExecute(ByVal parameter As Object) As Boolean Implements System.Windows.Input.ICommand.CanExecute
        Return ValidateAppConfig(configDirPath, configFilepath)
    End Function
    Public ReadOnly Property Caption() As String Implements Intuit.RSG.AddonContracts.IAccessPoint.Caption
        Get
            Return "Ability Scale Settings"
        End Get
    End Property
    ''' <summary>
    ''' Only logs the collection of the button and holds no resources.
    ''' </summary>
    Protected Overloads Overrides Sub Finalize()
        WriteLog("QBPOSAddon.AbilityScaleSideSettingsButton.Finalize() --- ", POSLoggerSeverity.Info)
        Console.WriteLine("Button Destroyed")
    End Sub
    Public Sub Dispose() Implements IDisposable.Dispose
        Console.WriteLine("Button Disposed")
    End Sub
    ''' <summary>
    ''' Enabled is set to False before ShowDialog because the modal loop keeps pumping messages and
    ''' would otherwise fire this handler again. Until every condition holds (for example, while
    ''' _service is still Nothing or FirstRun reads False), the timer keeps ticking every 2.5
    ''' seconds. Unlike Execute, no overlay or centering is used.
    ''' </summary>
    Private Sub initTIMER_Tick(sender As Object, e As EventArgs) Handles initTIMER.Tick
        Try
            If initTIMER.Enabled AndAlso _service IsNot Nothing AndAlso IntegratedScaleLicenseIsValid AndAlso CBool(getAppSetting("FirstRun")) = True Then
                initTIMER.Enabled = False
                Dim proc As New Threading.Thread(New System.Threading.ThreadStart(AddressOf showProgress))
                stopThread = False
                proc.Start()
                BuildUoMList(_service)

                SetupInterview = New frmSetupInterview()
                SetupInterview.ShowDialog()

                ' The timer is released only after the dialog closes, so first-run setup is shown
                ' once for this instance.
                initTIMER.Dispose() : initTIMER = Nothing
            End If
        Catch ex As Exception
            WriteErrorLog(DateAndTime.Now.ToString & " --- QBPOSAddon.ScaleSettingsButton.initTIMER_Tick() --- " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Runs on its own thread and blocks that thread until the dialog closes; Progress is shared so
    ''' other code can reach the form.
    ''' </summary>
    Private Sub showProgress()
        Progress = New frmProgress()
        Progress.ShowDialog()
    End Sub
End Class


''' <summary>
''' Placed in the checkout item area; whether the button is enabled is fixed when MEF builds it.
''' </summary>
<Intuit.RSG.AddonContracts.AccessPointMetadata(AccessPoint:=POSAccessPoint.CheckoutItemsDemandModifier, Area:=POSArea.Item)> _
<System.ComponentModel.Composition.Export(GetType(Intuit.RSG.AddonContracts.IAccessPoint))> _
Public Class AbilityScaleScrapSelectTruckAndItem
    Implements Intuit.RSG.AddonContracts.IAccessPoint

    <Import()> _
    Private _service As IPOSService
    Dim ButtonIsEnabled As Boolean
    Public Event CanExecuteChanged As System.EventHandler Implements System.Windows.Input.ICommand.CanExecuteChanged
    Protected Sub New()
        ' The setting is read once, so a later change to AllowScrapFunctions alters CanExecute
        ' only for a newly built instance.
        ButtonIsEnabled = CBool(getAppSetting("AllowScrapFunctions"))

    End Sub

    ''' <summary>
    ''' Reads the customer from the cached receipt, lets the user pick a stored tare, reads the
    ''' scale, writes the weighing block into the comments and then adds the customer's items.
    ''' </summary>
    Public Sub Execute(ByVal parameter As Object) Implements System.Windows.Input.ICommand.Execute
        Try
            If CBool(getAppSetting("AllowScrapFunctions")) = True Then
                Dim tmpCustomerSID As Long
                tmpCustomerSID = CachedReceiptEntity.GetFieldValue(Of Long)("BillToCustSID")
                Dim tmpfrmStoredTares As frmStoredTares
                ' With manual tares allowed, the form opens in "SelectAdd" mode so a new tare can
                ' also be entered; otherwise it is select-only.
                If CBool(getAppSetting("AllowManualTares")) Then
                    tmpfrmStoredTares = New frmStoredTares("SelectAdd", CachedReceiptEntity.GetFieldValue(Of Long)("BillToCustSID"), "")
                Else
                    tmpfrmStoredTares = New frmStoredTares("Select", CachedReceiptEntity.GetFieldValue(Of Long)("BillToCustSID"), "")
                End If

                Display.CenterByHWND(POShandle, tmpfrmStoredTares, False, 0)
                tmpfrmStoredTares.ShowDialog()
                ' The weight is read after the tare dialog closes and waits up to
                ' StableWeightTimeout for a stable reading; it is read even when no tare was
                ' chosen.
                Dim stableWeight As Decimal = ReadSharedScaleWeight(True, CInt(getAppSetting("StableWeightTimeout")))
                ' A UID of 0 means no tare was picked; the comments are then left unchanged, but
                ' the items below are still added.
                If gPromptedTareValue.UID = 0 Then
                    _service.ShowMessage("No Tare Value Selected")
                Else
                    Dim tmpTimeIn As String = DateAndTime.Now.ToShortDateString() & " " & DateAndTime.Now.ToShortTimeString()
                    Dim tmpComment As String = CachedReceiptEntity.GetFieldString("Comments")
                    Dim tmpCommentStartPos As Integer = InStr(tmpComment, "/*", CompareMethod.Binary)
                    Dim tmpCommentEndPos As Integer = InStr(tmpComment, "*/", CompareMethod.Binary)
                    ' Only a whole block, its opening marker before its closing one, is cut out.
                    If tmpCommentStartPos <> 0 And tmpCommentEndPos > tmpCommentStartPos Then tmpComment = Mid(tmpComment, 1, tmpCommentStartPos - 1) & Mid(tmpComment, tmpCommentEndPos + 2)
                    ' In "Mixed" mode, _gTruckScaleMode keeps whatever value it already holds; any
                    ' other setting is copied into it.
                    If Not CStr(getAppSetting("TruckScaleMode")) = "Mixed" Then _gTruckScaleMode = getAppSetting("TruckScaleMode")
                    ' "Selling" stores the tare as truck weight and the scale reading as Weight
                    ' Out, "ReceivingNoTare" writes a truck weight of 0 with Weight In, and any
                    ' other mode writes the tare with Weight In. Because the old block was removed
                    ' above, running this again replaces the block instead of adding another.
                    If _gTruckScaleMode = "Selling" Then
                        CachedReceiptEntity.SetFieldString("Comments", String.Format("/*{0}Truck ID: {1}{0}" & "Time In: {2}{0}Truck Weight: {3}{0}Weight Out: {4}{0}*/{5}", vbNewLine, gPromptedTareValue.UniqueLookUp, tmpTimeIn, gPromptedTareValue.TareValue, stableWeight, tmpComment))
                    ElseIf _gTruckScaleMode = "ReceivingNoTare" Then
                        CachedReceiptEntity.SetFieldString("Comments", String.Format("/*{0}Truck ID: {1}{0}" & "Time In: {2}{0}Truck Weight: 0{0}Weight In: {3}{0}*/{4}", vbNewLine, gPromptedTareValue.UniqueLookUp, tmpTimeIn, stableWeight, tmpComment))
                    Else
                        CachedReceiptEntity.SetFieldString("Comments", String.Format("/*{0}Truck ID: {1}{0}" & "Time In: {2}{0}Truck Weight: {3}{0}Weight In: {4}{0}*/{5}", vbNewLine, gPromptedTareValue.UniqueLookUp, tmpTimeIn, gPromptedTareValue.TareValue, stableWeight, tmpComment))
                    End If
                End If
                Dim tmpItemList As String
                ' Expected to be comma separated; entries that are not numeric, such as error
                ' text, are skipped by the IsNumeric check.
                tmpItemList = GetCustomerBulkItemItemList(tmpCustomerSID, _service)
                Dim tmpDocItem As IPOSDocumentItems = CType(CachedReceiptEntity, IPOSDocumentItems)
                Dim tmpItemArray() As String
                tmpItemArray = tmpItemList.Split(","c)
                For i As Integer = 0 To tmpItemArray.Count - 1
                    If IsNumeric(tmpItemArray(i)) Then
                        ' Each AddItem is followed by a 200 ms pause and then a 500 ms poll until
                        ' _gReceiptWorkerIsRunning is False, so items go in one at a time; this
                        ' blocks the UI thread and has no time limit.
                        tmpDocItem.AddItem(tmpItemArray(i))
                        Threading.Thread.Sleep(200)
                        Do
                            If _gReceiptWorkerIsRunning = False Then Exit Do
                            Threading.Thread.Sleep(500)
                        Loop
                        Application.DoEvents()
                    End If
                Next
            Else
                _service.ShowMessage("Ability Scale doesnt seem to be configured to use truck functions at this time, Please contact AlroLor")
            End If
        Catch ex As Exception
            WriteErrorLog(DateAndTime.Now.ToString() & " --- " & "QBPOSAddon.AbilityScaleScrapSelectTruckAndItem.Execute() --- " & ex.Message)
        End Try
    End Sub
    Private Function GetCustomerBulkItemListID(ByVal inCustomerListID As Long) As String
        Dim strRequestXML As New StringBuilder
        Dim tmpResponseXMLDOC As System.Xml.XmlDocument
        Dim tmpResponseXML As String
        Dim tmpXNList As XmlNodeList
        Dim xNodeCust As XmlNode
        Dim xNodeCustListExt As XmlNodeList
        Dim xNodeDataExt As XmlNode
        Dim strTmpBulkItemNumber As String
        strTmpBulkItemNumber = String.Empty
        strRequestXML.Append("<?xml version=""1.0"" encoding=""UTF-8""?><?qbposxml version=""2.0""?>")
        strRequestXML.Append("<QBPOSXML><QBPOSXMLMsgsRq onError = ""stopOnError"">")
        strRequestXML.AppendFormat("<CustomerQueryRq requestID=""{0}"">", 234523)
        strRequestXML.Append("<OwnerID>0</OwnerID>")
        strRequestXML.Append("<IncludeRetElement>CompanyName</IncludeRetElement>")
        strRequestXML.Append("<IncludeRetElement>FullName</IncludeRetElement>")
        strRequestXML.Append("<IncludeRetElement>ListID</IncludeRetElement>")
        strRequestXML.Append("<IncludeRetElement>CustomerID</IncludeRetElement>")
        strRequestXML.Append("<IncludeRetElement>DataExtRet</IncludeRetElement>")
        strRequestXML.Append("</CustomerQueryRq>")
        strRequestXML.Append("</QBPOSXMLMsgsRq>")
        strRequestXML.Append("</QBPOSXML>")

        tmpResponseXMLDOC = New System.Xml.XmlDocument
        tmpResponseXML = _service.ProcessQBPOSXMLRequest(strRequestXML.ToString)

        tmpResponseXMLDOC.LoadXml(tmpResponseXML)

        tmpXNList = tmpResponseXMLDOC.SelectNodes("//QBPOSXML/QBPOSXMLMsgsRs/CustomerQueryRs/CustomerRet")


        For Each xNodeCust In tmpXNList
            xNodeCustListExt = xNodeCust.SelectNodes("DataExtRet")

            For Each xNodeDataExt In xNodeCustListExt
                If xNodeDataExt.SelectSingleNode("DataExtName").InnerText.ToLower = getAppSetting("ScrapItemNumberField").ToLower Then
                    strTmpBulkItemNumber = IsNullXML(xNodeDataExt.SelectSingleNode("DataExtValue"), "0")
                End If
            Next
        Next

        If Not strTmpBulkItemNumber = String.Empty Then
            strRequestXML.Clear()
            strRequestXML.Append("<?xml version=""1.0"" encoding=""UTF-8""?><?qbposxml version=""2.0""?>")
            strRequestXML.Append("<QBPOSXML><QBPOSXMLMsgsRq onError = ""stopOnError"">")
            strRequestXML.AppendFormat("<ItemInventoryQueryRq requestID=""{0}"">", 234523)
            strRequestXML.AppendFormat("<ItemNumberFilter><MatchNumericCriterion>Equal</MatchNumericCriterion><ItemNumber>{0}</ItemNumber></ItemNumberFilter>", strTmpBulkItemNumber)
            strRequestXML.Append("<IncludeRetElement>ListID</IncludeRetElement>")
            strRequestXML.Append("<IncludeRetElement>ItemNumber</IncludeRetElement>")
            strRequestXML.Append("</ItemInventoryQueryRq></QBPOSXMLMsgsRq></QBPOSXML>")
            tmpResponseXML = _service.ProcessQBPOSXMLRequest(strRequestXML.ToString)

            Dim xNodeItem As XmlNode
            Dim tmpXNItemList As XmlNodeList

            tmpResponseXMLDOC.LoadXml(tmpResponseXML)

            tmpXNItemList = tmpResponseXMLDOC.SelectNodes("//QBPOSXML/QBPOSXMLMsgsRs/ItemInventoryQueryRs/ItemInventoryRet")

            If tmpXNItemList.Count > 1 Then
                strTmpBulkItemNumber = String.Concat("Error, More than one item with Item Number ", strTmpBulkItemNumber)
            ElseIf tmpXNItemList.Count < 1 Then
                strTmpBulkItemNumber = String.Concat("Error, Unable to find an item with Item Number", strTmpBulkItemNumber)
            Else
                For Each xNodeItem In tmpXNItemList
                    strTmpBulkItemNumber = IsNullXML(xNodeItem.SelectSingleNode("ListID"), 0)
                Next
            End If
        End If

        Return strTmpBulkItemNumber
    End Function


    Public Function CanExecute(ByVal parameter As Object) As Boolean Implements System.Windows.Input.ICommand.CanExecute
        Return ButtonIsEnabled
    End Function
    Public ReadOnly Property Caption() As String Implements Intuit.RSG.AddonContracts.IAccessPoint.Caption
        Get
            Return "Select Truck"
        End Get
    End Property
    Protected Overloads Overrides Sub Finalize()
        Console.WriteLine("Button Destroyed")
    End Sub
    Public Sub Dispose() Implements IDisposable.Dispose
        Console.WriteLine("Button Disposed")
    End Sub

End Class

''' <summary>
''' Also placed in the item area; it only passes the work to the shared WeighTruckItem routine in
''' its "In" direction.
''' </summary>
<System.ComponentModel.Composition.Export(GetType(Intuit.RSG.AddonContracts.IAccessPoint))> _
<Intuit.RSG.AddonContracts.AccessPointMetadata(AccessPoint:=POSAccessPoint.CheckoutItemsDemandModifier, Area:=POSArea.Item)> _
Public Class AbilityScaleScrapWeighInTruck
    Implements Intuit.RSG.AddonContracts.IAccessPoint

    <Import()> _
    Dim _service As IPOSService
    Dim ButtonIsEnabled As Boolean
    Public Event CanExecuteChanged As System.EventHandler Implements System.Windows.Input.ICommand.CanExecuteChanged
    Protected Sub New()
        ' As with the truck-select button, this is read once at construction, and CanExecute
        ' returns the stored value.
        ButtonIsEnabled = CBool(getAppSetting("AllowScrapFunctions"))
    End Sub

    Public Sub Execute(ByVal parameter As Object) Implements System.Windows.Input.ICommand.Execute
        WeighTruckItem(_service, "In")
    End Sub
    Public Function CanExecute(ByVal parameter As Object) As Boolean Implements System.Windows.Input.ICommand.CanExecute
        Return ButtonIsEnabled
    End Function
    Public ReadOnly Property Caption() As String Implements Intuit.RSG.AddonContracts.IAccessPoint.Caption
        Get
            Return "Weigh In Truck"
        End Get
    End Property
    Protected Overloads Overrides Sub Finalize()
        Console.WriteLine("Button Destroyed")
    End Sub
    Public Sub Dispose() Implements IDisposable.Dispose
        Console.WriteLine("Button Disposed")
    End Sub

End Class
End Namespace
