Imports Intuit.RSG.AddonContracts
Imports System.ComponentModel.Composition
Imports System.Xml

Namespace AbilityScaleQBPOSAddon
    ''' <summary>
    ''' The Export attribute lets the host's composition container find this button, and the
    ''' metadata places it among the side buttons of the receipt area.
    ''' </summary>
    <Export(GetType(IAccessPoint))>
    <AccessPointMetadata(AccessPoint:=POSAccessPoint.SideButton, Area:=POSArea.Receipt)>
    Public Class AbilityScaleScrapSelectTruckAndItem
        Implements Intuit.RSG.AddonContracts.IAccessPoint

        ''' <summary>
        ''' Composition fills this field after the constructor has run, so it is only usable from
        ''' Execute and later calls.
        ''' </summary>
        <Import>
        Private _service As Intuit.RSG.AddonContracts.Host.IPOSService


        ''' <summary>
        ''' This value is read once, when the instance is built. CanExecute returns this cached
        ''' value, but Execute reads the setting again, so a later change to AllowScrapFunctions
        ''' affects what a click does but not whether the button is enabled.
        ''' </summary>
        Dim ButtonIsEnabled As Boolean = CBool(getAppSetting("AllowScrapFunctions"))

        'This button replaced a similar button that was scan based. this new button now works like
        'a stock thingy, you pick a customer and then pick the type of material
        Protected Sub New()

        End Sub

        ''' <summary>
        ''' The click runs in three steps: pick a tare, stamp the truck block into the comments,
        ''' then add the customer's bulk items. Steps two and three depend on globals that the
        ''' picker dialog and the receipt worker leave behind.
        ''' </summary>
        Public Sub Execute(parameter As Object) Implements IAccessPoint.Execute
            Try
                If CBool(getAppSetting("AllowScrapFunctions")) Then
                    ' The customer is captured here, before the dialog opens, and this value is
                    ' the one used later to build the item list.
                    Dim customerID As Long = CachedReceiptEntity.GetFieldValue(Of Long)("BillToCustSID")

                    Dim myTares As frmStoredTares
                    ' The first argument sets the dialog mode: "SelectAdd" when the
                    ' AllowManualTares setting is true, "Select" otherwise.
                    If CBool(getAppSetting("AllowManualTares")) Then
                        myTares = New frmStoredTares("SelectAdd", CachedReceiptEntity.GetFieldValue(Of Long)("BillToCustSID"), "")
                    Else
                        myTares = New frmStoredTares("Select", CachedReceiptEntity.GetFieldValue(Of Long)("BillToCustSID"), "")
                    End If
                    Display.CenterByHWND(POShandle, myTares, False, 0)
                    myTares.ShowDialog()


                    ' The weight is read after the dialog closes, whether or not a tare was
                    ' chosen, and waits at most the StableWeightTimeout setting.
                    Dim stableWeight As Decimal = ReadSharedScaleWeight(True, getAppSetting("StableWeightTimeout"))

                    ' A UID of 0 counts as no selection. In that case only a message is shown and
                    ' the comments are left alone, but the item loop below still runs.
                    If gPromptedTareValue.UID = 0 Then
                        _service.ShowMessage("No Tare Value Selected")
                    Else
                        Dim TimeStamp As String = Now.ToShortDateString & " " & Now.ToShortTimeString
                        Dim existingComments As String = CachedReceiptEntity.GetFieldString("Comments")
                        Dim Start As Integer = InStr(existingComments, "/*")
                        Dim Ending As Integer = InStr(existingComments, "*/")
                        ' Only a whole block, its opening marker before its closing one, is cut out.
                        If Start <> 0 And Ending > Start Then
                            existingComments = Mid(existingComments, 1, (Start - 1)) & Mid(existingComments, (Ending + 2))
                        End If

                        'option to set truck value
                        If getAppSetting("TruckScaleMode") <> "Mixed" Then
                            _gTruckScaleMode = getAppSetting("TruckScaleMode")
                        End If

                        'New truck format for weigh ins / outs
                        If _gTruckScaleMode = "Selling" Then
                            CachedReceiptEntity.SetFieldString("Comments", String.Format("/*{0}Truck ID: {1}{0}Time In: {2}{0}Truck Weight: {3}{0}Weight Out: {4}{0}*/{5}", vbCrLf,
                                gPromptedTareValue.UniqueLookUp, TimeStamp, gPromptedTareValue.TareValue, stableWeight, existingComments))
                        ElseIf _gTruckScaleMode = "ReceivingNoTare" Then
                            CachedReceiptEntity.SetFieldString("Comments", String.Format("/*{0}Truck ID: {1}{0}Time In: {2}{0}Truck Weight: 0{0}Weight In: {3}{0}*/{4}", vbCrLf,
                                gPromptedTareValue.UniqueLookUp, TimeStamp, stableWeight, existingComments))
                        Else
                            CachedReceiptEntity.SetFieldString("Comments", String.Format("/*{0}Truck ID: {1}{0}Time In: {2}{0}Truck Weight: {3}{0}Weight In: {4}{0}*/{5}", vbCrLf,
                                gPromptedTareValue.UniqueLookUp, TimeStamp, gPromptedTareValue.TareValue, stableWeight, existingComments))
                        End If


                    End If

                    ' The list is split on commas and only numeric entries are added. For example,
                    ' "101,abc,102" adds items 101 and 102.
                    Dim itemList As String = GetCustomerBulkItemItemList(customerID, _service)
                    Dim myReceiptItems As Host.IPOSDocumentItems = CachedReceiptEntity
                    For Each itemnumber As String In itemList.Split(",")
                        If IsNumeric(itemnumber) Then
                            myReceiptItems.AddItem(itemnumber)
                            ' After each add, the loop pauses 200 ms, then polls the receipt
                            ' worker flag every 500 ms until it clears, so the next AddItem does
                            ' not start while the receipt is still being processed.
                            Threading.Thread.Sleep(200)
                            Do Until _gReceiptWorkerIsRunning = False
                                Threading.Thread.Sleep(500)
                            Loop
                            Application.DoEvents()
                        End If
                    Next
                Else
                    _service.ShowMessage("Ability Scale doesnt seem to be configured to use truck functions at this time, Please contact Fabrikam Systems")
                End If

            Catch ex As Exception
                ' Errors are only logged, not shown. Items added before the failure stay on the
                ' receipt.
                WriteErrorLog(Now.ToString & " --- QBPOSAddon.AbilityScaleScrapSelectTruckAndItem.Execute() --- " & ex.Message)

            End Try
        End Sub

        ''' <summary>
        ''' This runs two host XML queries. The customer query has no customer filter, so every
        ''' returned customer's DataExtRet entries are scanned. The last one whose name matches the
        ''' ScrapItemNumberField setting, ignoring case, supplies the item number.
        ''' </summary>
        Private Function GetCustomerBulkItemListID(ByVal inCustomerListID As Long) As String
            Dim sb As New System.Text.StringBuilder,
                doc As New XmlDocument,
                nodelist_Customers As XmlNodeList,
                nodelist_Customer_ItemExtension As XmlNodeList,
                nodelist_Helper As XmlNodeList,
                node_Helper As XmlNode,
                tmpItemListID As String = String.Empty

            sb.Append("<?xml version=""1.0"" encoding=""UTF-8""?><?qbposxml version=""2.0""?>")
            sb.Append("<QBPOSXML><QBPOSXMLMsgsRq onError = ""stopOnError"">")
            sb.AppendFormat("<CustomerQueryRq requestID=""{0}"">", 234523)
            sb.Append("<OwnerID>0</OwnerID>")
            sb.Append("<IncludeRetElement>CompanyName</IncludeRetElement>")
            sb.Append("<IncludeRetElement>FullName</IncludeRetElement>")
            sb.Append("<IncludeRetElement>ListID</IncludeRetElement>")
            sb.Append("<IncludeRetElement>CustomerID</IncludeRetElement>")
            sb.Append("<IncludeRetElement>DataExtRet</IncludeRetElement>")
            sb.Append("</CustomerQueryRq>")
            sb.Append("</QBPOSXMLMsgsRq>")
            sb.Append("</QBPOSXML>")

            doc.LoadXml(_service.ProcessQBPOSXMLRequest(sb.ToString))

            nodelist_Customers = doc.SelectNodes("//QBPOSXML/QBPOSXMLMsgsRs/CustomerQueryRs/CustomerRet")

            For Each node As XmlNode In nodelist_Customers
                nodelist_Customer_ItemExtension = node.SelectNodes("DataExtRet")
                For Each node_Helper In nodelist_Customer_ItemExtension
                    ' SelectSingleNode returns Nothing when a DataExtRet has no DataExtName child,
                    ' and reading InnerText on that throws.
                    If node_Helper.SelectSingleNode("DataExtName").InnerText.ToLower = getAppSetting("ScrapItemNumberField").ToLower Then
                        tmpItemListID = IsNullXML(node_Helper.SelectSingleNode("DataExtValue"), "0")
                    End If
                Next
            Next

            'grab  number if found

            If tmpItemListID <> String.Empty Then
                ' The second query runs only when an item number was found. Otherwise the empty
                ' string is returned.
                sb.Clear()
                sb.Append("<?xml version=""1.0"" encoding=""UTF-8""?><?qbposxml version=""2.0""?>")
                sb.Append("<QBPOSXML><QBPOSXMLMsgsRq onError = ""stopOnError"">")
                sb.AppendFormat("<ItemInventoryQueryRq requestID=""{0}"">", 234523)
                ' The item number is escaped so that characters such as < or & cannot break the
                ' request XML.
                sb.AppendFormat("<ItemNumberFilter><MatchNumericCriterion>Equal</MatchNumericCriterion><ItemNumber>{0}</ItemNumber></ItemNumberFilter>", System.Security.SecurityElement.Escape(tmpItemListID))
                sb.Append("<IncludeRetElement>ListID</IncludeRetElement>")
                sb.Append("<IncludeRetElement>ItemNumber</IncludeRetElement>")
                sb.Append("</ItemInventoryQueryRq></QBPOSXMLMsgsRq></QBPOSXML>")
                Dim strResponse As String = _service.ProcessQBPOSXMLRequest(sb.ToString)
                doc.LoadXml(strResponse)
                nodelist_Helper = doc.SelectNodes("//QBPOSXML/QBPOSXMLMsgsRs/ItemInventoryQueryRs/ItemInventoryRet")
                ' The result is a ListID only when exactly one item matches. With zero or several
                ' matches, an "Error, ..." message is returned in the same string, so callers must
                ' check for that text.
                If nodelist_Helper.Count > 1 Then
                    tmpItemListID = "Error, More than one item with Item Number " & tmpItemListID
                ElseIf nodelist_Helper.Count < 1 Then
                    tmpItemListID = "Error, Unable to find an item with Item Number" & tmpItemListID
                Else
                    For Each node As XmlNode In nodelist_Helper
                        tmpItemListID = IsNullXML(node.SelectSingleNode("ListID"), 0)
                    Next
                End If
            End If




            Return tmpItemListID
        End Function

        ''' <summary>
        ''' The host calls this to enable or disable the button. It returns the value cached at
        ''' construction.
        ''' </summary>
        Public Function CanExecute(parameter As Object) As Boolean Implements IAccessPoint.CanExecute
            Return ButtonIsEnabled

        End Function

        Public Event CanExecuteChanged As EventHandler Implements IAccessPoint.CanExecuteChanged

        Public ReadOnly Property Caption As String Implements IAccessPoint.Caption
            Get
                Return "Select Truck"
            End Get
        End Property

        ''' <summary>
        ''' The finalizer and Dispose only write a console line; they release nothing.
        ''' </summary>
        Protected Overrides Sub Finalize()
            Console.WriteLine("Button Destroyed")
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Console.WriteLine("Button Disposed")
        End Sub

    End Class
    ''' <summary>
    ''' The weigh-in button's enabled state is cached from AllowScrapFunctions in the same way as
    ''' the select-truck button.
    ''' </summary>
    <AccessPointMetadata(AccessPoint:=POSAccessPoint.SideButton, Area:=POSArea.Receipt)>
    <Export(GetType(IAccessPoint))>
    Public Class AbilityScaleScrapWeighInTruck
        Implements Intuit.RSG.AddonContracts.IAccessPoint

        <Import>
        Private _service As Intuit.RSG.AddonContracts.Host.IPOSService

        Dim ButtonIsEnabled As Boolean = CBool(getAppSetting("AllowScrapFunctions"))
        Protected Sub New()

        End Sub

        Public Sub Execute(parameter As Object) Implements IAccessPoint.Execute
            ' All the work happens in WeighTruckItem, with "In" naming the direction. Unlike the
            ' select-truck button, this click does not recheck the setting here.
            WeighTruckItem(_service, "In")


        End Sub

        Public Function CanExecute(parameter As Object) As Boolean Implements IAccessPoint.CanExecute
            Return ButtonIsEnabled
        End Function

        Public Event CanExecuteChanged As EventHandler Implements IAccessPoint.CanExecuteChanged

        Public ReadOnly Property Caption As String Implements IAccessPoint.Caption
            Get
                Return "Weigh In Truck"
            End Get
        End Property

        Protected Overrides Sub Finalize()
            Console.WriteLine("Button Destroyed")
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Console.WriteLine("Button Disposed")
        End Sub

    End Class
    <AccessPointMetadata(AccessPoint:=POSAccessPoint.SideButton, Area:=POSArea.Receipt)>
    <Export(GetType(IAccessPoint))>
    Public Class AbilityScaleScrapWeighOutTruck
        Implements Intuit.RSG.AddonContracts.IAccessPoint

        <Import>
        Private _service As Intuit.RSG.AddonContracts.Host.IPOSService

        ''' <summary>
        ''' The weigh-out button is read from the same setting at construction, so all three receipt
        ''' buttons share one enable switch.
        ''' </summary>
        Dim ButtonIsEnabled As Boolean = CBool(getAppSetting("AllowScrapFunctions"))
        Protected Sub New()

        End Sub

        Public Sub Execute(parameter As Object) Implements IAccessPoint.Execute
            ' This is the same shared routine as weigh-in, with "Out" as the direction.
            WeighTruckItem(_service, "Out")

        End Sub

        Public Function CanExecute(parameter As Object) As Boolean Implements IAccessPoint.CanExecute
            Return ButtonIsEnabled
        End Function

        Public Event CanExecuteChanged As EventHandler Implements IAccessPoint.CanExecuteChanged

        Public ReadOnly Property Caption As String Implements IAccessPoint.Caption
            Get
                Return "Weigh Out Truck"
            End Get
        End Property

        Protected Overrides Sub Finalize()
            Console.WriteLine("Button Destroyed")
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Console.WriteLine("Button Disposed")
        End Sub

    End Class
End Namespace
