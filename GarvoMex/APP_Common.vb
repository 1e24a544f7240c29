' Shared helpers for a point-of-sale add-on that weighs goods and trucks. Queries go to the host
' as XML through IPOSService.ProcessQBPOSXMLRequest, and the replies are read with XmlDocument;
' truck tares and a transaction log live in a SQLite file named by the DBPath setting. A scan is
' handled in two steps: ParseRandomWeightBarcode turns it into a ScannedItemInfo, then
' UpdateDocumentQuantities writes its weight or price onto the selected line. Truck lines go back
' and forth through ParseScaleFieldsFromItemDescription and FormatTruckScaleLineItemDesc. Logging
' reaches the host only after SetPOSLogger has run, and it also goes to a dated local file.
Imports Intuit.RSG.AddonContracts
Imports Intuit.RSG.AddonContracts.Host
Imports System.Security.AccessControl
Imports System.IO
Imports System.Text
Imports System.Reflection
Imports System.Drawing.Imaging
Imports System.Data.SQLite
Imports System.Xml
Imports System.Threading
Imports System.Runtime.InteropServices

Module APP_Common
#Region "Global - Declarations"
    ''' <summary>
    ''' Host logger used by WriteLog. It stays Nothing until SetPOSLogger stores one, and while it
    ''' is Nothing WriteLog skips the host call but still writes the local file.
    ''' </summary>
    Public posLogger As IPOSLogger

    ''' <summary>
    ''' myAsmVersion and myAsmName are filled on first use by GetAssemblyVersion and GetAssemblyName
    ''' and are then returned as they are, so reflection runs once per process for each.
    ''' </summary>
    Public myAsmVersion As String,
           myAsmName As String,
           configDirPath As String,
           configFilepath As String
    ''' <summary>
    ''' Scratch request builder and reply document shared by GetItemUoM, BuildUoMList,
    ''' priceFromQuantity, LookupCustomerIDFromSID and determineUoMuse. Each of those replaces both
    ''' with new objects before building its request, so nothing carries over from one call to the
    ''' next. Two such calls running at the same time on different threads would use the same two
    ''' fields.
    ''' </summary>
    Private myRequest As StringBuilder,
            myXML As Xml.XmlDocument

#End Region

#Region "Form Display"

    ''' <summary>
    ''' Returns the executing assembly's version text, cached after the first success. If reading it
    ''' throws, the fixed fallback is returned without being cached, so the next call tries again.
    ''' WriteLocalLog puts this value into the log file name, so each version writes to its own
    ''' daily file.
    ''' </summary>
    Public Function GetAssemblyVersion() As String
        Try
            If String.IsNullOrEmpty(myAsmVersion) Then myAsmVersion = Assembly.GetExecutingAssembly.GetName.Version.ToString
            Return myAsmVersion
        Catch ex As Exception
            Return "9.9.9.9"
        End Try
    End Function

    ''' <summary>
    ''' Caches the same way as GetAssemblyVersion but has no fallback, so a reflection failure
    ''' reaches the caller.
    ''' </summary>
    Public Function GetAssemblyName() As String
        If String.IsNullOrEmpty(myAsmName) Then myAsmName = Assembly.GetExecutingAssembly.GetName.Name
        Return myAsmName
    End Function


    ''' <summary>
    ''' Returns the node's text, or NullReturnValue when the node is Nothing, so callers can read
    ''' optional reply elements in one call. FindUOMName passes String.Empty and
    ''' GetCustomerBulkItemItemList passes '0'. Because of On Error Resume Next, any error inside
    ''' leaves the result at its default, Nothing, instead of throwing.
    ''' </summary>
    Public Function IsNullXML(ByVal incoming As Xml.XmlNode, ByVal NullReturnValue As Object) As Object
        On Error Resume Next
        If incoming Is Nothing Then
            IsNullXML = NullReturnValue
        Else
            IsNullXML = incoming.InnerText.ToString
        End If

    End Function

    ''' <summary>
    ''' Returns a new bitmap of the given size with src scaled into it at the top-left, two pixels
    ''' smaller in each direction. A 32 by 32 request draws the image at 30 by 30 and leaves a
    ''' two-pixel strip at the right and bottom unpainted. The parameters come in the order height
    ''' then width, while Bitmap takes width then height. Any failure, such as a zero size or a
    ''' Nothing image, returns Nothing instead of throwing.
    ''' </summary>
    Public Function AddResizedImageToButton(ByVal src As Image, ByVal height As Integer, ByVal width As Integer) As Image
        Dim result As Bitmap
        Try
            result = New Bitmap(width, height)

            Using canvas As Graphics = Graphics.FromImage(result)
                canvas.DrawImage(src, 0, 0, result.Width - 2, result.Height - 2)
            End Using
        Catch ex As Exception
            result = Nothing
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Managed id of the calling thread. WriteLog puts it on each message so that lines from
    ''' different threads can be told apart.
    ''' </summary>
    Public Function GetThreadID() As String
        Return System.Threading.Thread.CurrentThread.ManagedThreadId.ToString()
    End Function

    ''' <summary>
    ''' Stores the host logger for WriteLog; until this runs, log messages reach only the local
    ''' file.
    ''' </summary>
    Public Sub SetPOSLogger(ByRef _logger As IPOSLogger)

        posLogger = _logger

    End Sub


    ''' <summary>
    ''' Creates the folder only when it is missing. Right after creating it, the code grants the
    ''' Everyone account full control, inherited by subfolders and files, so every local account can
    ''' add log files there. An existing folder keeps its current permissions. Every error is
    ''' swallowed, so a folder that can't be created only makes the caller's later write fail inside
    ''' the caller's own handler. WriteLocalLog calls this on every write.
    ''' </summary>
    Public Sub CheckIfSettingsDirectoryExists(ByVal FolderPath As String)
        Try
            If My.Computer.FileSystem.DirectoryExists(FolderPath) = False Then
                My.Computer.FileSystem.CreateDirectory(FolderPath)
                Dim account As String = "Everyone"
                Dim di As New DirectoryInfo(FolderPath)
                Dim ds As New DirectorySecurity()
                ' ContainerInherit plus ObjectInherit with PropagationFlags.None makes the rule
                ' apply to the folder itself, its subfolders and its files.
                ds.AddAccessRule(New FileSystemAccessRule(account, FileSystemRights.FullControl, _
                    InheritanceFlags.ContainerInherit Or InheritanceFlags.ObjectInherit, _
                    PropagationFlags.None, AccessControlType.Allow))
                di.SetAccessControl(ds)
            End If

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Asks the host for one inventory item by ListID, requesting only UnitOfMeasure, and returns
    ''' the text of the first UnitOfMeasure element in the reply. Returns an empty string when the
    ''' reply has none, or when the request, the XML parse or the call throws; the error is logged
    ''' first. WeighTruckItem uses the result to choose the ton conversion for a truck line.
    ''' </summary>
    Public Function GetItemUoM(ByVal rProc As IPOSService, ByVal ItemListID As Long) As String
        Dim Response As String = String.Empty
        Try
            myXML = New Xml.XmlDocument
            myRequest = New Text.StringBuilder
            myRequest.Append("<?xml version=""1.0"" encoding=""UTF-8""?><?qbposxml version=""3.0""?>")
            myRequest.Append("<QBPOSXML><QBPOSXMLMsgsRq onError=""stopOnError"">")

            myRequest.Append("<ItemInventoryQueryRq requestID=""1234"">")
            myRequest.AppendFormat("<ListID>{0}</ListID>", ItemListID.ToString)
            myRequest.Append("<IncludeRetElement>UnitOfMeasure</IncludeRetElement>")
            myRequest.Append("</ItemInventoryQueryRq>")

            myRequest.Append("</QBPOSXMLMsgsRq></QBPOSXML>")
            myXML.LoadXml(rProc.ProcessQBPOSXMLRequest(myRequest.ToString))
            ' GetElementsByTagName searches the whole reply, so nested UnitOfMeasure elements
            ' under the higher unit levels match too. The loop exits after its first pass, which
            ' makes the result the first match in document order.
            If myXML.GetElementsByTagName("UnitOfMeasure").Item(0) IsNot Nothing Then

                For Each item As Xml.XmlElement In myXML.GetElementsByTagName("UnitOfMeasure")
                    Response = item.InnerText
                    Exit For
                Next

            End If
        Catch ex As Exception
            WriteErrorLog(Now.ToString & " --- APP_Common.GetItemUoM() --- " & ex.Message)
            Response = String.Empty
        End Try
        Return Response
    End Function


    ''' <summary>
    ''' Sets IsUsingUOM from the company settings. When units are in use, it fills AvailableUnits
    ''' with each distinct unit name used by any inventory item. The list is built once: while
    ''' AvailableUnits is not Nothing, later calls leave it as it is, so a caller must set it to
    ''' Nothing to rebuild it. stopThread is set to True at the end on success and on failure alike.
    ''' </summary>
    Public Sub BuildUoMList(ByVal rProc As IPOSService)
        Dim sRet As String = String.Empty

        Try
            IsUsingUOM = determineUoMuse(rProc)


            If IsUsingUOM = True Then
                If AvailableUnits Is Nothing Then

                    AvailableUnits = New List(Of String)

                    AvailableUnits.Clear()

                    myXML = New Xml.XmlDocument
                    myRequest = New Text.StringBuilder
                    myRequest.Append("<?xml version=""1.0"" encoding=""UTF-8""?><?qbposxml version=""3.0""?>")
                    myRequest.Append("<QBPOSXML><QBPOSXMLMsgsRq onError=""stopOnError"">")

                    ' There is no ListID filter here, so the reply covers every inventory item.
                    ' The loop below pumps window messages for each element it reads.
                    myRequest.Append("<ItemInventoryQueryRq requestID=""1234"">")

                    myRequest.Append("<IncludeRetElement>UnitOfMeasure</IncludeRetElement>")
                    myRequest.Append("</ItemInventoryQueryRq>")

                    myRequest.Append("</QBPOSXMLMsgsRq></QBPOSXML>")
                    myXML.LoadXml(rProc.ProcessQBPOSXMLRequest(myRequest.ToString))
                    If myXML.GetElementsByTagName("UnitOfMeasure").Item(0) IsNot Nothing Then

                        For Each item As Xml.XmlElement In myXML.GetElementsByTagName("UnitOfMeasure")
                            Application.DoEvents() 'will run other windows messgae that windows needs to run.

                            ' Contains is a case-sensitive linear search, so the list keeps
                            ' first-seen order and holds each exact name once. For example, 'lb'
                            ' and 'LB' would both be kept.
                            If AvailableUnits.Contains(item.InnerText) = False Then
                                AvailableUnits.Add(item.InnerText)
                            End If
                        Next

                    End If
                End If
            End If

            ' The Catch below sets the same flag, so stopThread ends True whether the work
            ' succeeded, was skipped or failed.
            stopThread = True


        Catch ex As Exception
            WriteErrorLog(Now.ToString & " --- APP_Common.BuildUoMList() --- " & ex.Message)
            stopThread = True
        End Try
    End Sub

    ''' <summary>
    ''' Severity for WriteLog. Each named value except Unknown maps to one host logger method;
    ''' Unknown writes only to the local file. WriteLocalLog prints the value's name in upper case,
    ''' so renaming a member changes the log text.
    ''' </summary>
    Public Enum POSLoggerSeverity
        Info = 1
        Verbose = 2
        Warning = 3
        [Error] = 4
        Debug = 5
        Fatal = 6
        Unknown = 7
    End Enum

    ''' <summary>
    ''' Tags the message with the thread id, sends it to the host logger at the matching level, then
    ''' appends the same tagged text to the local file. Empty or Nothing messages are dropped
    ''' entirely. A failing host call does not stop the local write: the failure is recorded locally
    ''' as Error, and the original line still follows. Example: WriteLog('x', Warning) on thread 7
    ''' calls Warn with 'THREAD(7) x' and writes a local line ending in '--- WARNING --- THREAD(7)
    ''' x'.
    ''' </summary>
    Public Sub WriteLog(ByVal LogMessage As String, Optional ByVal LogSeverity As POSLoggerSeverity = POSLoggerSeverity.Info)
        If Not String.IsNullOrEmpty(LogMessage) Then
            LogMessage = String.Format("THREAD({0}) {1}", GetThreadID, LogMessage) 'Put thread in front of logs as a good practice for debugging when in verbose mode
            Try


                If Not IsNothing(posLogger) Then

                    Select Case LogSeverity
                        ' Unknown skips the host; the local write below still happens.
                        Case POSLoggerSeverity.Unknown
                            Exit Select
                        Case POSLoggerSeverity.Info
                            posLogger.Inform(LogMessage)
                        Case POSLoggerSeverity.Verbose
                            posLogger.Verbose(LogMessage)
                        Case POSLoggerSeverity.Debug
                            posLogger.Debug(LogMessage)
                        Case POSLoggerSeverity.Error
                            posLogger.Error(LogMessage)
                        Case POSLoggerSeverity.Fatal
                            posLogger.Fatal(LogMessage)
                        Case POSLoggerSeverity.Warning
                            posLogger.Warn(LogMessage)
                        ' Reached only by values outside the enum, such as a severity cast from 0
                        ' or 8. The message is still sent, at Inform level, with a prefix.
                        Case Else
                            posLogger.Inform("NO LOGGING CLASS SPECIFIED" & ": " & LogMessage)
                    End Select

                End If
            Catch ex As Exception
                ' The failure note goes straight to WriteLocalLog rather than WriteLog, so a
                ' broken host logger can't make logging call itself again.
                WriteLocalLog("POS Log Call Failed: " & ex.ToString, POSLoggerSeverity.Error)
            End Try

            WriteLocalLog(LogMessage, LogSeverity)
        End If
    End Sub

    ''' <summary>
    ''' Appends one line, 'time --- SEVERITY --- message', to a text file named from the assembly
    ''' version and today's date, such as scale.1.2.3.4.YYYY-MM-DD.txt with month and day
    ''' zero-padded. The file sits in a fixed folder under the machine-wide CommonApplicationData
    ''' path. The folder is checked, and created if needed, on every call. All errors are swallowed,
    ''' so logging never throws into the caller, and a failed write leaves no trace.
    ''' </summary>
    Public Sub WriteLocalLog(ByVal LogMessage As String, Optional ByVal LogSeverity As POSLoggerSeverity = POSLoggerSeverity.Info)
        Try
            Dim sSeverity As String = LogSeverity.ToString
            Dim sLogFile As String = String.Format("scale.{0}.{1:0000}-{2:00}-{3:00}.txt", GetAssemblyVersion, Now.Year, Now.Month, Now.Day)
            Dim sAppdataFolder As String = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\AlroLor\GarvoMex\"
            Dim sLogFilePath As String = sAppdataFolder & sLogFile
            CheckIfSettingsDirectoryExists(sAppdataFolder)

            ' WriteAllText with append set to True creates the file when it is absent, so the
            ' first line of a new day starts a new file.
            My.Computer.FileSystem.WriteAllText(sLogFilePath, String.Format("{0} --- {1} --- {2}{3}", Now.ToString, sSeverity.ToUpper, LogMessage, vbNewLine), True)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Shorthand for WriteLog at Error level. Callers in this module put the time and method name
    ''' into the message themselves.
    ''' </summary>
    Public Sub WriteErrorLog(ByVal logMsg As String)
        WriteLog(logMsg, POSLoggerSeverity.Error)
    End Sub

    ''' <summary>
    ''' Shorthand for WriteLog at Unknown level, which writes only the local file.
    ''' </summary>
    Public Sub WriteUnknownLog(ByVal logMsg As String)
        WriteLog(logMsg, POSLoggerSeverity.Unknown)
    End Sub

    ''' <summary>
    ''' Records a barcode that no parser accepted, but only when the DebugMode setting is on and the
    ''' text is not empty. Each character is written as its Asc code, so 'A1' becomes
    ''' 'Chr(65)Chr(49)' and control characters such as Chr(29) show up in the file. The file is
    ''' capped: up to 1000 existing lines are read, the oldest is dropped when exactly 1000 were
    ''' read, the rest are written back, and the new line is appended. The file therefore holds at
    ''' most 1000 lines afterwards. Errors are logged at Error level.
    ''' </summary>
    Public Sub WriteUnrecognizedLog(ByVal logMsg As String, ByVal PlainText As String)
        Try

            If getAppSetting("DebugMode") = True AndAlso Not String.IsNullOrEmpty(logMsg) Then
                Dim sHex As New StringBuilder

                ' Mid and Len are 1-based, so i runs from the first character to the last.
                For i As Integer = 1 To Len(logMsg)
                    sHex.Append("Chr(" & Asc(Mid(logMsg, i, 1)) & ")")
                Next i

                If My.Computer.FileSystem.FileExists(APP_Constants.UnrecognizedlogFile) = True Then

                    Dim llist As New List(Of String)
                    Dim index As Integer = 0

                    Using sr As New StreamReader(APP_Constants.UnrecognizedlogFile)

                        While Not sr.EndOfStream

                            ' Reading stops after 1000 lines, so an oversized file is also cut
                            ' back here.
                            If index = 1000 Then
                                Exit While
                            End If

                            llist.Insert(index, sr.ReadLine)
                            index += 1
                        End While
                        sr.Close()
                    End Using

                    ' Removing item 0 drops the oldest entry, because this method appends new
                    ' entries at the end of the file.
                    If llist.Count = 1000 Then
                        llist.RemoveAt(0)
                    End If

                    ' The file is deleted and rebuilt from llist, and the new line is then
                    ' appended after the rewritten ones.
                    My.Computer.FileSystem.DeleteFile(APP_Constants.UnrecognizedlogFile)

                    Using sw As New StreamWriter(APP_Constants.UnrecognizedlogFile)
                        For Each myline As String In llist
                            sw.WriteLine(myline.ToString)
                        Next
                        sw.Close()
                    End Using


                End If
                ' Written whether or not the file existed before. The line holds the caller's
                ' label, a space, then the character codes.
                My.Computer.FileSystem.WriteAllText(APP_Constants.UnrecognizedlogFile, PlainText & " " & sHex.ToString & vbNewLine, True)

            End If
        Catch ex As Exception
            WriteErrorLog(Now.ToString & " --- APP_Common.WriteUnrecognizedLog() --- " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Inserts one row into TransactionLog in the SQLite file named by the DBPath setting, opening
    ''' a new connection for the call. Values are bound as parameters, so quotes or other SQL
    ''' characters in names and tags are stored as plain text. Errors, including a missing table or
    ''' a locked file, are only logged, so the caller cannot tell whether the row was written.
    ''' </summary>
    Public Sub LogTruckScaleLineItem(ByVal TxnListID As Int64, _
                                      ByVal DocumentNumber As String, _
                                      ByVal dteRecorded As String, _
                                      ByVal ItemName As String, _
                                      ByVal TagNumber As String, _
                                      ByVal WeightIn As Double, _
                                      ByVal TimeIn As String, _
                                      ByVal WeightOut As Double, _
                                      ByVal TimeOut As String)
        Try
            Dim DBPath As String = getAppSetting("DBPath")
            Dim scs As New SQLiteConnection
            scs.ConnectionString = "Data Source=" & DBPath
            scs.Open()

            Dim INSsql As String = "INSERT INTO TransactionLog (TxnListID, DocumentNumber, DteRecorded, ItemName, TagNumber, WeightIn, TimeIn, WeightOut, TimeOut) VALUES (@TxnListID, @DocumentNumber, @DteRecorded, @ItemName, @TagNumber, @WeightIn, @TimeIn, @WeightOut, @TimeOut)"
            Dim scmd2 As SQLiteCommand = scs.CreateCommand
            scmd2.CommandType = Data.CommandType.Text
            scmd2.CommandText = INSsql
            scmd2.Parameters.AddWithValue("@TxnListID", TxnListID)
            scmd2.Parameters.AddWithValue("@DocumentNumber", DocumentNumber)
            scmd2.Parameters.AddWithValue("@DteRecorded", dteRecorded)
            scmd2.Parameters.AddWithValue("@ItemName", ItemName)
            scmd2.Parameters.AddWithValue("@TagNumber", TagNumber)
            scmd2.Parameters.AddWithValue("@WeightIn", WeightIn)
            scmd2.Parameters.AddWithValue("@TimeIn", TimeIn)
            scmd2.Parameters.AddWithValue("@WeightOut", WeightOut)
            scmd2.Parameters.AddWithValue("@TimeOut", TimeOut)

            scmd2.ExecuteNonQuery()
            scmd2.Dispose()
            scs.Close()
            scs.Dispose()

        Catch ex As Exception
            WriteErrorLog(" --- QBPOSAddon.EditReceiptState.LogTruckScaleLineItem() --- " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Records a new tare reading for a truck and can also tie the truck to a customer. The tare
    ''' row's DteRecorded comes from FormatTextDate, whose zero-padded text sorts in time order;
    ''' FindTruckTare relies on this when it takes MAX of that column. Returns True when every step
    ''' ran, and False after logging any exception.
    ''' </summary>
    Public Function SaveTareToTruck(ByVal TareUID As Long, ByVal TareToSave As Double, ByVal CustomerListID As Long, ByVal UpdateCustomerListID As Boolean) As Boolean
        Try
            Dim DBPath As String = getAppSetting("DBPath")
            Dim sqlText As String
            Dim sqlDB As New SQLiteConnection
            sqlDB.ConnectionString = "Data Source=" & DBPath
            sqlDB.Open()

            Dim InsCmd As SQLiteCommand = sqlDB.CreateCommand
            sqlText = "INSERT INTO TruckTares (TrucksUID, TareValue, DteRecorded) VALUES " & _
                      "(@TrucksUID, @TareValue, @DteRecorded)"
            InsCmd.CommandText = sqlText
            InsCmd.Parameters.AddWithValue("@TrucksUID", TareUID)
            InsCmd.Parameters.AddWithValue("@TareValue", TareToSave)
            InsCmd.Parameters.AddWithValue("@DteRecorded", FormatTextDate(Now, True))
            InsCmd.ExecuteNonQuery()

            ' The update runs only when asked for and when the id is not 0, so passing 0 never
            ' overwrites a truck's stored customer. Trucks flagged DontAttachToCustomer are
            ' skipped by the WHERE clause.
            If UpdateCustomerListID = True And CustomerListID <> 0 Then

                sqlText = "UPDATE Trucks SET CustomerListID = @CustomerListID WHERE UID = @UID AND DontAttachToCustomer = 0"
                InsCmd.CommandText = sqlText
                ' The command object is reused, so the insert's parameters must be cleared before
                ' the update's are added. Without this, the old @TrucksUID, @TareValue and
                ' @DteRecorded bindings would still be attached.
                InsCmd.Parameters.Clear()
                InsCmd.Parameters.AddWithValue("@UID", CStr(TareUID))
                InsCmd.Parameters.AddWithValue("@CustomerListID", CStr(CustomerListID))
                InsCmd.ExecuteNonQuery()

            End If


            InsCmd.Dispose()
            sqlDB.Close()
            sqlDB.Dispose()


            Return True
        Catch ex As Exception
            WriteErrorLog(Now.ToString & " --- QBPOSAddon.Common.SaveTareToTruck() --- " & ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Keeps the cached POS window position and size in step with the real window. The first
    ''' GetWindowPlacement reads the current state. Only when top, left, right or show state differ
    ''' from the cached values does the code set the structure length, read again and copy the new
    ''' values; a change in the bottom edge alone does not trigger this. Errors are logged, and the
    ''' cache is left as it was.
    ''' </summary>
    Public Sub CapturePOS()
        Try
            'Obtain handle of POS so i can resize, minimize, it based on what window size looks like.
            GetWindowPlacement(POShandle, POSplacement)
            If POSTop <> POSplacement.rcNormalPosition.Top _
               Or POSLeft <> POSplacement.rcNormalPosition.Left _
               Or POSRight <> POSplacement.rcNormalPosition.Right _
               Or POSshwcmd <> POSplacement.showCmd Then
                ' Win32 GetWindowPlacement expects the structure's length field to hold its size;
                ' Marshal.SizeOf gives that size for the managed structure.
                POSplacement.Length = Marshal.SizeOf(POSplacement)
                GetWindowPlacement(POShandle, POSplacement)
                ' showCmd 1 is the normal, restored state, whose rectangle is the real window. For
                ' any other state the cache falls back to the full primary working area at 0,0.
                ' Example: a normal window from Left 100 to Right 900 and from Top 50 to Bottom
                ' 650 gives width 800 and height 600.
                If POSplacement.showCmd = 1 Then
                    POSTop = POSplacement.rcNormalPosition.Top
                    POSLeft = POSplacement.rcNormalPosition.Left
                    POSRight = POSplacement.rcNormalPosition.Right
                    POSwidth = POSplacement.rcNormalPosition.Right - POSplacement.rcNormalPosition.Left
                    POSheight = POSplacement.rcNormalPosition.Bottom - POSplacement.rcNormalPosition.Top
                    POSshwcmd = POSplacement.showCmd
                Else
                    POSTop = 0
                    POSLeft = 0
                    POSRight = Screen.PrimaryScreen.WorkingArea.Width
                    POSwidth = Screen.PrimaryScreen.WorkingArea.Width
                    POSheight = Screen.PrimaryScreen.WorkingArea.Height
                    POSshwcmd = POSplacement.showCmd
                End If


            End If
        Catch ex As Exception
            WriteErrorLog(Now.ToString & " --- APP_Common.CapturePOS() --- " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Looks up one customer and returns the value of the custom field whose name matches the
    ''' ScrapItemNumberField setting, compared case-insensitively. ParseTruckBarcode treats that
    ''' value as a comma-separated list of item numbers. Returns an empty string when no field
    ''' matches, and '0' when a matching field has no DataExtValue element. If several fields match,
    ''' the last one read wins. There is no error handler here, so a failed request or an unparsable
    ''' reply throws to the caller.
    ''' </summary>
    Public Function GetCustomerBulkItemItemList(ByVal inCustomerListID As Int64, ByVal _service As IPOSService) As String
        Dim request As New Text.StringBuilder
        Dim myBulkItemsDoc As New Xml.XmlDocument
        request.Append("<?xml version=""1.0"" encoding=""UTF-8""?><?qbposxml version=""2.0""?>")
        request.Append("<QBPOSXML><QBPOSXMLMsgsRq onError = ""stopOnError"">")
        request.AppendFormat("<CustomerQueryRq requestID=""{0}"">", 234523)
        request.Append("<OwnerID>0</OwnerID>")
        request.AppendFormat("<ListID>{0}</ListID>", inCustomerListID)
        request.Append("<IncludeRetElement>CompanyName</IncludeRetElement>")
        request.Append("<IncludeRetElement>FullName</IncludeRetElement>")
        request.Append("<IncludeRetElement>ListID</IncludeRetElement>")
        request.Append("<IncludeRetElement>CustomerID</IncludeRetElement>")
        request.Append("<IncludeRetElement>DataExtRet</IncludeRetElement>")
        request.Append("</CustomerQueryRq>")
        request.Append("</QBPOSXMLMsgsRq>")
        request.Append("</QBPOSXML>")

        myBulkItemsDoc.LoadXml(_service.ProcessQBPOSXMLRequest(request.ToString))

        'Note: When a "qbposxml" element is added to the POS XML document, the XML is parsed differently. Basic xPath works best
        Dim myCustomersList As XmlNodeList = myBulkItemsDoc.SelectNodes("//QBPOSXML/QBPOSXMLMsgsRs/CustomerQueryRs/CustomerRet")
        Dim myOtherfieldsList As XmlNodeList
        Dim myfieldNode As Xml.XmlNode
        Dim BulkItemslu As String = String.Empty
        For Each item As Xml.XmlNode In myCustomersList
            myOtherfieldsList = item.SelectNodes("DataExtRet")

            For Each fieldNode As XmlNode In myOtherfieldsList
                myfieldNode = fieldNode
                ' Both sides are lower-cased, so 'Scrap Items' in the reply matches a setting of
                ' 'SCRAP ITEMS'.
                If myfieldNode.SelectSingleNode("DataExtName").InnerText.ToLower = getAppSetting("ScrapItemNumberField").ToLower Then
                    BulkItemslu = IsNullXML(myfieldNode.SelectSingleNode("DataExtValue"), "0")
                End If

            Next
        Next

        Return BulkItemslu

    End Function

    ''' <summary>
    ''' Finds a truck by license plate and returns its details along with its newest tare. Rows are
    ''' sorted by tare date ascending and each row overwrites the result, so if several trucks share
    ''' the plate, the last row read wins, which is the one with the newest tare. When no truck
    ''' matches, the result stays cleared with UID 0, which ParseTruckBarcode treats as not found.
    ''' Errors inside the query are logged, and the object is returned as it stands at that point.
    ''' </summary>
    Public Function FindTruckTare(ByVal TruckID As String) As StoredTareInfo
        Dim DBPath As String = getAppSetting("DBPath")
        Dim TareInfo As New StoredTareInfo

        Try
            Dim scs As New SQLiteConnection
            Dim getTrucksCmd As SQLiteCommand = Nothing
            Dim reader As SQLiteDataReader = Nothing
            Try
                scs.ConnectionString = "Data Source=" & DBPath
                scs.Open()

                '--------Truck Tares---------
                ' MAX picks the newest tare row of each truck, and SQLite takes TareValue from
                ' that same row.
                Dim selectSQL As String = "SELECT Trucks.UID, Trucks.Name, Trucks.LicensePlate, Trucks.CustomerListID, Trucks.AllowAutoUpdate, TruckTares.TareValue, MAX(TruckTares.DteRecorded) AS DteRecorded FROM Trucks "
                selectSQL &= "LEFT JOIN TruckTares "
                selectSQL &= "ON Trucks.UID = TruckTares.TrucksUID "
                selectSQL &= "WHERE Trucks.LicensePlate = @LicensePlate "
                selectSQL &= "GROUP BY Trucks.UID ORDER BY TruckTares.DteRecorded, Trucks.LicensePlate COLLATE NOCASE"

                getTrucksCmd = scs.CreateCommand
                getTrucksCmd.CommandText = selectSQL
                getTrucksCmd.Parameters.AddWithValue("@LicensePlate", TruckID)
                reader = getTrucksCmd.ExecuteReader
                ' Clear resets every field except CustomerListID, which on this new instance is
                ' still 0.
                TareInfo.Clear()


                If reader.HasRows Then
                    While reader.Read
                        TareInfo.UID = CLng(reader.Item("UID"))
                        TareInfo.UniqueLookUp = reader.Item("LicensePlate")
                        TareInfo.TareValue = CDbl(reader.Item("TareValue"))
                        TareInfo.TareRecordedDate = CDate(reader.Item("DteRecorded"))
                        TareInfo.TareDescription = reader.Item("Name")
                        TareInfo.CustomerListID = CLng(reader.Item("CustomerListID"))
                        ' Only a stored value equal to 1 turns AllowAutoUpdate on; 0, 2 or any
                        ' other number leaves it off.
                        If reader.Item("AllowAutoUpdate") = 1 Then
                            TareInfo.AllowAutoUpdate = True
                        Else
                            TareInfo.AllowAutoUpdate = False
                        End If

                    End While
                End If

                reader.Close()
                getTrucksCmd.Dispose()
                scs.Close()


            Catch ex As Exception
                WriteErrorLog(Now.ToString & " --- frmPromptTare.Load() --- " & ex.Message)

            Finally
                ' Released on the error path too, for example a truck with no tare (NULL).
                If reader IsNot Nothing Then reader.Close()
                If getTrucksCmd IsNot Nothing Then getTrucksCmd.Dispose()
                scs.Dispose()
            End Try

            ' Returned even after the inner handler has logged a failure, so callers must check
            ' UID rather than wait for an exception.
            Return TareInfo
        Catch ex As Exception
            ' Outer guard: any failure outside the inner handler gives back a cleared object with
            ' UID 0.
            TareInfo.Clear()
            Return TareInfo
        End Try
    End Function

    ''' <summary>
    ''' Returns the per-base-unit price for qty, choosing among the item's base price and up to
    ''' three larger unit levels. Each level's pack price is divided by its base-unit count, so a
    ''' 12-unit level priced at 18.00 costs 1.50 per unit. The highest level whose count qty reaches
    ''' is used. When qty equals a level's count to two decimals, the QtyDiscAction setting decides:
    ''' 'Upper' takes that level, 'Lower' the level below, and anything else asks the user. Example:
    ''' base 2.00, 12 at 1.50, 48 at 1.25: qty 20 gives 1.50, qty 5 gives 2.00.
    ''' </summary>
    Public Function priceFromQuantity(ByVal rProc As IPOSService, ByVal qty As Decimal, ByVal itemListID As String) As String

        Try
            Dim baseUnit As New UnitOfMeasure
            Dim unitLvl1 As New UnitOfMeasure
            Dim unitLvl2 As New UnitOfMeasure
            Dim unitLvl3 As New UnitOfMeasure

            myXML = New Xml.XmlDocument
            myRequest = New Text.StringBuilder
            myRequest.Append("<?xml version=""1.0"" encoding=""UTF-8""?><?qbposxml version=""3.0""?>")
            myRequest.Append("<QBPOSXML><QBPOSXMLMsgsRq onError=""stopOnError"">")

            myRequest.Append("<ItemInventoryQueryRq requestID=""1234"">")
            myRequest.AppendFormat("<ListID>{0}</ListID>", itemListID)

            myRequest.Append("<IncludeRetElement>UnitOfMeasure</IncludeRetElement>")
            myRequest.Append("<IncludeRetElement>NumberOfBaseUnits</IncludeRetElement>")
            myRequest.Append("<IncludeRetElement>Price1</IncludeRetElement>")


            myRequest.Append("</ItemInventoryQueryRq>")

            myRequest.Append("</QBPOSXMLMsgsRq></QBPOSXML>")
            myXML.LoadXml(rProc.ProcessQBPOSXMLRequest(myRequest.ToString))
            ' GetElementsByTagName matches nested elements too, so Price1 and UnitOfMeasure here
            ' are the first such elements anywhere in the reply, in document order.
            If myXML.GetElementsByTagName("Price1").Item(0) IsNot Nothing Then

                baseUnit.Price = CDec(myXML.GetElementsByTagName("Price1").Item(0).InnerText)
            End If

            If myXML.GetElementsByTagName("UnitOfMeasure").Item(0) IsNot Nothing Then

                baseUnit.Name = myXML.GetElementsByTagName("UnitOfMeasure").Item(0).InnerText
                ' NumberOfBaseUnits stays 0 when the reply has no UnitOfMeasure at all; the check
                ' below then skips every level, and the base price is returned.
                baseUnit.NumberOfBaseUnits = 1
            End If

            If baseUnit.NumberOfBaseUnits > 0 Then

                If myXML.GetElementsByTagName("UnitOfMeasure1").Item(0) IsNot Nothing Then
                    If myXML.GetElementsByTagName("UnitOfMeasure1").Item(0).Item("UnitOfMeasure") IsNot Nothing Then
                        unitLvl1.Name = myXML.GetElementsByTagName("UnitOfMeasure1").Item(0).Item("UnitOfMeasure").InnerText
                        unitLvl1.NumberOfBaseUnits = CDec(myXML.GetElementsByTagName("UnitOfMeasure1").Item(0).Item("NumberOfBaseUnits").InnerText)
                        ' Price is stored per base unit: the level's Price1 divided by its count.
                        ' A missing NumberOfBaseUnits or Price1 child throws and ends the function
                        ' through the handler, and so does a count of 0, on the Decimal division.
                        unitLvl1.Price = CDec(myXML.GetElementsByTagName("UnitOfMeasure1").Item(0).Item("Price1").InnerText) / unitLvl1.NumberOfBaseUnits

                    End If
                End If

                If myXML.GetElementsByTagName("UnitOfMeasure2").Item(0) IsNot Nothing Then
                    If myXML.GetElementsByTagName("UnitOfMeasure2").Item(0).Item("UnitOfMeasure") IsNot Nothing Then
                        unitLvl2.Name = myXML.GetElementsByTagName("UnitOfMeasure2").Item(0).Item("UnitOfMeasure").InnerText
                        unitLvl2.NumberOfBaseUnits = CDec(myXML.GetElementsByTagName("UnitOfMeasure2").Item(0).Item("NumberOfBaseUnits").InnerText)
                        unitLvl2.Price = CDec(myXML.GetElementsByTagName("UnitOfMeasure2").Item(0).Item("Price1").InnerText) / unitLvl2.NumberOfBaseUnits

                    End If
                End If

                If myXML.GetElementsByTagName("UnitOfMeasure3").Item(0) IsNot Nothing Then
                    If myXML.GetElementsByTagName("UnitOfMeasure3").Item(0).Item("UnitOfMeasure") IsNot Nothing Then
                        unitLvl3.Name = myXML.GetElementsByTagName("UnitOfMeasure3").Item(0).Item("UnitOfMeasure").InnerText
                        unitLvl3.NumberOfBaseUnits = CDec(myXML.GetElementsByTagName("UnitOfMeasure3").Item(0).Item("NumberOfBaseUnits").InnerText)
                        unitLvl3.Price = CDec(myXML.GetElementsByTagName("UnitOfMeasure3").Item(0).Item("Price1").InnerText) / unitLvl3.NumberOfBaseUnits

                    End If
                End If

                ' Releases the shared reply document; every value needed below has already been
                ' copied into the four structures.
                myXML = Nothing

                If unitLvl1.NumberOfBaseUnits > 0 Then
                    If qty >= unitLvl1.NumberOfBaseUnits Then
                        ' Equality is tested on the two-decimal text, so 12.004 counts as exactly
                        ' 12 and triggers the tie rule, while 12.01 is simply priced at this
                        ' level.
                        If FormatNumber(qty, 2).Equals(FormatNumber(unitLvl1.NumberOfBaseUnits, 2)) Then
                            Select Case getAppSetting("QtyDiscAction")
                                Case "Upper"
                                    Return unitLvl1.Price
                                Case "Lower"
                                    Return baseUnit.Price
                                Case Else
                                    ' The prompt names the lower and upper units and shows both
                                    ' prices. Yes takes the upper level's price and any other
                                    ' answer takes the lower one. The message box blocks the
                                    ' calling thread until it is answered.
                                    If MsgBox(String.Format(APP_Constants.QtyDiscPrompt_Msg, qty, baseUnit.Name, unitLvl1.Name, FormatCurrency(baseUnit.Price), FormatCurrency(unitLvl1.Price), baseUnit.Name), MsgBoxStyle.YesNo, APP_Constants.QtyDiscPrompt_Title) = MsgBoxResult.Yes Then
                                        Return unitLvl1.Price
                                    Else
                                        Return baseUnit.Price
                                    End If

                            End Select
                        ElseIf unitLvl2.NumberOfBaseUnits > 0 Then
                            If qty >= unitLvl2.NumberOfBaseUnits Then
                                If FormatNumber(qty, 2).Equals(FormatNumber(unitLvl2.NumberOfBaseUnits, 2)) Then
                                    Select Case getAppSetting("QtyDiscAction")

                                        Case "Upper"
                                            Return unitLvl2.Price

                                        Case "Lower"
                                            Return unitLvl1.Price

                                        Case Else
                                            If MsgBox(String.Format(APP_Constants.QtyDiscPrompt_Msg, qty, unitLvl1.Name, unitLvl2.Name, FormatCurrency(unitLvl1.Price), FormatCurrency(unitLvl2.Price), baseUnit.Name), vbYesNo, APP_Constants.QtyDiscPrompt_Title) = MsgBoxResult.Yes Then
                                                Return unitLvl2.Price
                                            Else
                                                Return unitLvl1.Price
                                            End If
                                    End Select

                                ElseIf unitLvl3.NumberOfBaseUnits > 0 Then
                                    If qty >= unitLvl3.NumberOfBaseUnits Then
                                        If FormatNumber(qty, 2).Equals(FormatNumber(unitLvl3.NumberOfBaseUnits, 2)) Then
                                            Select Case getAppSetting("QtyDiscAction")

                                                Case "Upper"
                                                    Return unitLvl3.Price

                                                Case "Lower"
                                                    Return unitLvl2.Price

                                                Case Else
                                                    ' Only this third-level prompt adds vbSystemModal,
                                                    ' so this message box is system modal while the
                                                    ' first two are not.
                                                    If MsgBox(String.Format(APP_Constants.QtyDiscPrompt_Msg, qty, unitLvl2.Name, unitLvl3.Name, FormatCurrency(unitLvl2.Price), FormatCurrency(unitLvl3.Price), baseUnit.Name), vbYesNo + vbSystemModal, APP_Constants.QtyDiscPrompt_Title) = MsgBoxResult.Yes Then
                                                        Return unitLvl3.Price

                                                    Else
                                                        Return unitLvl2.Price

                                                    End If
                                            End Select
                                        Else
                                            Return unitLvl3.Price

                                        End If
                                    Else
                                        ' qty reached level 2 but not level 3, so level 2's price
                                        ' applies.
                                        Return unitLvl2.Price
                                    End If
                                Else
                                    ' qty reached level 2 and no level 3 exists, so level 2's
                                    ' price applies.
                                    Return unitLvl2.Price
                                End If
                            Else
                                ' qty reached level 1 but is below level 2's count, so level 1's
                                ' price applies.
                                Return unitLvl1.Price
                            End If
                        Else
                            ' qty reached level 1 and there is no level 2, so level 1's price
                            ' applies.
                            Return unitLvl1.Price
                        End If
                    Else
                        ' qty is below the smallest pack count, so the base price applies.
                        Return baseUnit.Price
                    End If
                End If
                ' No level 1 is configured, so only the base price can apply.
                Return baseUnit.Price
            End If
            myXML = Nothing
            ' The reply had no base unit of measure, so the base Price1 is returned, or 0 when
            ' that is missing too.
            Return baseUnit.Price

        Catch ex As Exception
            WriteErrorLog(Now.ToString & " --- APP_Common.priceFromQuantity() --- " & ex.Message)
            ' On any error the result is zero, after logging. Like every price returned here, it
            ' passes through the function's String return type.
            Return Decimal.Zero
        End Try
    End Function

    ''' <summary>
    ''' Formats a DateTime as 'year-MM-dd HH:mm:ss' on a 24-hour clock, padding each part after the
    ''' year to two digits; month 4, day 3 at 7:05:09 comes out as '…-04-03 07:05:09'. Because every
    ''' padded part has a fixed width, these strings sort as text in time order, which
    ''' FindTruckTare's MAX relies on.
    ''' </summary>
    Public Function FormatTextDate(ByVal incoming As DateTime, ByVal IncludeTime As Boolean) As String
        Dim textDate As String

        textDate = incoming.Year & "-" _
               & DoubleDigit(incoming.Month) & "-" _
               & DoubleDigit(incoming.Day) & " " _
               & DoubleDigit(incoming.Hour) & ":" _
               & DoubleDigit(incoming.Minute) & ":" _
               & DoubleDigit(incoming.Second)
        Return textDate
    End Function

    ''' <summary>
    ''' Pads a one-character value with a leading zero, so '7' becomes '07' while '12' stays as it
    ''' is. Integer arguments reach this String parameter through Visual Basic's implicit
    ''' conversion.
    ''' </summary>
    Private Function DoubleDigit(ByVal incoming As String) As String
        If incoming.Length > 1 Then
            Return incoming
        Else
            Return incoming.PadLeft(2, "0"c)
        End If
    End Function

    ''' <summary>
    ''' Returns ValueWhenNull for both Nothing and DBNull.Value, so data-reader values and ordinary
    ''' objects can be defaulted the same way. Any other value, including an empty string or 0,
    ''' passes through unchanged.
    ''' </summary>
    Public Function IsNull(ByVal Value As Object, ByVal ValueWhenNull As Object) As Object
        If Value Is Nothing Then
            Return ValueWhenNull
        ElseIf Value Is DBNull.Value Then
            Return ValueWhenNull
        Else
            Return Value
        End If
    End Function

    ''' <summary>
    ''' Returns the customer's CustomerID text for a given ListID, or an empty string when the reply
    ''' has none or anything throws; failures here are not logged. ParseTruckBarcode adds this id to
    ''' the receipt and then waits for the receipt's customer field to change.
    ''' </summary>
    Public Function LookupCustomerIDFromSID(ByRef _service As IPOSService, ByVal CustomerListID As Int64) As String
        Try
            myXML = New Xml.XmlDocument
            myRequest = New Text.StringBuilder
            myRequest.Append("<?xml version=""1.0"" encoding=""UTF-8""?><?qbposxml version=""3.0""?>")
            myRequest.Append("<QBPOSXML><QBPOSXMLMsgsRq onError=""stopOnError"">")
            myRequest.Append("<CustomerQueryRq requestID=""1234"">")
            myRequest.AppendFormat("<ListID>{0}</ListID>", CustomerListID)
            myRequest.Append("</CustomerQueryRq>")
            myRequest.Append("</QBPOSXMLMsgsRq></QBPOSXML>")
            myXML.LoadXml(_service.ProcessQBPOSXMLRequest(myRequest.ToString))
            If myXML.GetElementsByTagName("CustomerID").Item(0) IsNot Nothing Then
                Return myXML.GetElementsByTagName("CustomerID").Item(0).InnerText

            Else
                Return String.Empty
            End If
        Catch ex As Exception
            Return String.Empty
        End Try

    End Function

    ''' <summary>
    ''' Asks the host for the company settings and returns True only when IsUsingUnitsOfMeasure is
    ''' present with text exactly '1'. A reply that begins with the access-violation text is not
    ''' XML, so it is caught before parsing: the user is shown a message and the result is False. On
    ''' any exception the error is logged and the function returns its default, False.
    ''' </summary>
    Private Function determineUoMuse(ByVal rProc As IPOSService) As Boolean
        Try

            myXML = New Xml.XmlDocument
            myRequest = New Text.StringBuilder
            myRequest.Append("<?xml version=""1.0"" encoding=""UTF-8""?><?qbposxml version=""3.0""?>")
            myRequest.Append("<QBPOSXML><QBPOSXMLMsgsRq onError=""stopOnError"">")
            myRequest.Append("<CompanyQueryRq requestID=""1234"">")
            myRequest.Append("</CompanyQueryRq>")
            myRequest.Append("</QBPOSXMLMsgsRq></QBPOSXML>")
            Dim retXML As String = rProc.ProcessQBPOSXMLRequest(myRequest.ToString)
            ' The length guard keeps Substring(0, 27) from throwing on replies shorter than the
            ' 27-character marker.
            If retXML.Length > 26 _
                    AndAlso retXML.Substring(0, 27) = "Access violation at address" Then

                determineUoMuse = False
                rProc.ShowMessage("There is some compatibility issues with your current version of QBPOS and Ability Scale, Some features may not work correctly. Make sure you have the latest updates from AlroLor and your QBPOS Software.")

            Else
                myXML.LoadXml(retXML)

                If myXML.GetElementsByTagName("IsUsingUnitsOfMeasure").Item(0) IsNot Nothing _
                        AndAlso myXML.GetElementsByTagName("IsUsingUnitsOfMeasure").Item(0).InnerText = "1" Then
                    determineUoMuse = True
                Else
                    determineUoMuse = False
                End If
            End If
        Catch ex As Exception
            WriteErrorLog(Now.ToString & " --- APP_Common.determineUOMuse() --- " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Reads back the labelled values that FormatTruckScaleLineItemDesc writes into a line
    ''' description. Each value starts right after its label and runs to the next line feed, or to
    ''' the end of the text when no line feed follows. Only the first occurrence of each label
    ''' counts, labels are case-sensitive, and a missing label leaves that property Nothing.
    ''' Example: 'Truck ID: T7', a line feed, then 'Weight In: 500' gives StartPoint 11 and Endpoint
    ''' 13, so Mid takes 2 characters and TruckID is 'T7'.
    ''' </summary>
    Public Function ParseScaleFieldsFromItemDescription(ByVal ItemDesc As String) As ScaleFields
        Dim instFields As New ScaleFields
        Dim StartPoint As Integer
        Dim Endpoint As Integer

        If ItemDesc IsNot Nothing Then


            If ItemDesc.Contains("Truck ID: ") Then
                StartPoint = InStr(ItemDesc, "Truck ID: ") + Len("Truck ID: ")
                Endpoint = InStr(StartPoint, ItemDesc, vbLf)
                If Endpoint = 0 Then
                    instFields.TruckID = Mid(ItemDesc, StartPoint)
                Else
                    instFields.TruckID = Mid(ItemDesc, StartPoint, Endpoint - StartPoint)
                End If

            End If

            ' In Visual Basic a Nothing string equals String.Empty, so this fallback runs both
            ' when no 'Truck ID: ' label was found and when its value was empty; the 'Truck Desc:
            ' ' value then fills TruckID.
            If instFields.TruckID = String.Empty Then
                If ItemDesc.Contains("Truck Desc: ") Then
                    StartPoint = InStr(ItemDesc, "Truck Desc: ") + Len("Truck Desc: ")
                    Endpoint = InStr(StartPoint, ItemDesc, vbLf)
                    If Endpoint = 0 Then
                        instFields.TruckID = Mid(ItemDesc, StartPoint)
                    Else
                        instFields.TruckID = Mid(ItemDesc, StartPoint, Endpoint - StartPoint)
                    End If
                End If
            End If

            If ItemDesc.Contains("Time In: ") Then
                StartPoint = InStr(ItemDesc, "Time In: ") + Len("Time In: ")
                Endpoint = InStr(StartPoint, ItemDesc, vbLf)
                If Endpoint = 0 Then
                    instFields.TimeIn = Mid(ItemDesc, StartPoint)
                Else
                    instFields.TimeIn = Mid(ItemDesc, StartPoint, Endpoint - StartPoint)
                End If
            End If


            If ItemDesc.Contains("Time Out: ") Then
                StartPoint = InStr(ItemDesc, "Time Out: ") + Len("Time Out: ")
                Endpoint = InStr(StartPoint, ItemDesc, vbLf)
                If Endpoint = 0 Then
                    instFields.TimeOut = Mid(ItemDesc, StartPoint)
                Else
                    instFields.TimeOut = Mid(ItemDesc, StartPoint, Endpoint - StartPoint)
                End If
            End If


            If ItemDesc.Contains("Weight In: ") Then
                StartPoint = InStr(ItemDesc, "Weight In: ") + Len("Weight In: ")
                Endpoint = InStr(StartPoint, ItemDesc, vbLf)
                If Endpoint = 0 Then
                    instFields.WeightIn = Mid(ItemDesc, StartPoint)
                Else
                    instFields.WeightIn = Mid(ItemDesc, StartPoint, Endpoint - StartPoint)
                End If
            End If


            If ItemDesc.Contains("Weight Out: ") Then
                StartPoint = InStr(ItemDesc, "Weight Out: ") + Len("Weight Out: ")
                Endpoint = InStr(StartPoint, ItemDesc, vbLf)
                If Endpoint = 0 Then
                    instFields.WeightOut = Mid(ItemDesc, StartPoint)
                Else
                    instFields.WeightOut = Mid(ItemDesc, StartPoint, Endpoint - StartPoint)
                End If
            End If

            If ItemDesc.Contains("Origin: ") Then
                StartPoint = InStr(ItemDesc, "Origin: ") + Len("Origin: ")
                Endpoint = InStr(StartPoint, ItemDesc, vbLf)
                If Endpoint = 0 Then
                    instFields.Origin = Mid(ItemDesc, StartPoint)
                Else
                    instFields.Origin = Mid(ItemDesc, StartPoint, Endpoint - StartPoint)
                End If
            End If


            If ItemDesc.Contains("Destination: ") Then
                StartPoint = InStr(ItemDesc, "Destination: ") + Len("Destination: ")
                Endpoint = InStr(StartPoint, ItemDesc, vbLf)
                If Endpoint = 0 Then
                    instFields.Destination = Mid(ItemDesc, StartPoint)
                Else
                    instFields.Destination = Mid(ItemDesc, StartPoint, Endpoint - StartPoint)
                End If
            End If

        End If
        ' Set even for a Nothing description, so FormatTruckScaleLineItemDesc can fall back to the
        ' original text; every other property stays Nothing in that case.
        instFields.OriginalString = ItemDesc

        Return instFields
    End Function

    ''' <summary>
    ''' Weighs a truck line in or out. It reads a stable weight from the shared scale, passing the
    ''' StableWeightTimeout setting, and acts only on a positive reading. The AllowScrapFunctions
    ''' setting must be on, otherwise the user is shown a message. The selected line's description
    ''' is parsed, given the new weight and time, and rewritten, and the line's quantity is set to
    ''' the net weight in the item's unit. Example: in 52000 and out 18000 give a net of 34000,
    ''' which for a unit matching TonUOM becomes quantity 17.
    ''' </summary>
    Public Sub WeighTruckItem(ByRef _service As IPOSService, ByVal WeighInOut As String)
        Try
            Dim _StoredTareInfo As New StoredTareInfo
            Dim inTransitWeight As Decimal = ScaleManagment.ReadSharedScaleWeight(True, CInt(getAppSetting("StableWeightTimeout")))
            ' A reading of 0 or less ends the call silently, with no change to the line.
            If inTransitWeight > 0 Then
                If getAppSetting("AllowScrapFunctions") Then
                    Dim ItemView As Host.IPOSDocumentItems = CType(CachedReceiptEntity, Host.IPOSDocumentItems)

                    ' Without a selected line nothing happens; CachedReceiptEntity must already
                    ' hold the receipt being edited.
                    If IsNothing(ItemView.SelectedItem) = False Then
                        Dim ScaleFields As ScaleFields = ParseScaleFieldsFromItemDescription(CType(ItemView.SelectedItem, Host.IPOSDataReader).GetFieldValue(Of String)("Desc2"))
                        _StoredTareInfo.UniqueLookUp = ScaleFields.TruckID
                        Dim UOM As String

                        ' A line with no truck label gets one from a prompt, and whatever the user
                        ' types, even nothing, becomes the TruckID written back below.
                        If ScaleFields.TruckID = String.Empty Then
                            Dim NewTruckName As New frmWeightPrompt("Enter a Short Truck Description.", "No Truck Selected", False)
                            NewTruckName.ShowDialog()
                            ScaleFields.TruckID = NewTruckName.UserResponse
                            NewTruckName.Close()
                        End If


                        ' The comparison is exact: only 'In' records a weigh-in, and any other
                        ' value, including 'in', records a weigh-out.
                        If WeighInOut = "In" Then
                            ScaleFields.WeightIn = CStr(inTransitWeight)
                            ScaleFields.TimeIn = Now.ToShortDateString & " " & Now.ToShortTimeString
                        Else
                            ScaleFields.WeightOut = CStr(inTransitWeight)
                            ScaleFields.TimeOut = Now.ToShortDateString & " " & Now.ToShortTimeString
                        End If


                        'send to Item Description
                        UOM = GetItemUoM(_service, CType(ItemView.SelectedItem, Host.IPOSDataReader).GetFieldValue(Of Int64)("ItemSID"))
                        ' The rewritten description keeps the labelled lines, so the next weigh-in
                        ' or weigh-out on this line can parse them again; Qty is computed from the
                        ' same fields and unit.
                        ItemView.SelectedItem.SetFieldValue(Of String)("Desc2", FormatTruckScaleLineItemDesc(ScaleFields, UOM, True, True))
                        ItemView.SelectedItem.SetFieldValue(Of Double)("Qty", CDbl(ScaleFields.ConvertedQty(UOM)))

                    End If
                Else
                    _service.ShowMessage("Ability Scale doesnt seem to be configured to use truck functions at this time, Please contact AlroLor")
                End If
            End If
        Catch ex As Exception
            WriteErrorLog(Now.ToString & " --- APP_Common.WeighTruckItem() --- " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Builds the line description for a truck item. Detailed mode writes labelled lines (Truck ID,
    ''' Time In, Weight In, Time Out, Weight Out, Net Weight) that
    ''' ParseScaleFieldsFromItemDescription can read back; Net Weight is not parsed, since NetWeight
    ''' is computed from the two weights. Short mode appends ' GW: in T: out *W' to the original
    ''' text. Origin and Destination lines follow when set, and ' *W' ends the text, on its own line
    ''' when anything else was written. Errors are logged, and a new plain Exception without the
    ''' original message is thrown.
    ''' </summary>
    Public Function FormatTruckScaleLineItemDesc(ByVal instScaleFields As ScaleFields, ByVal ItemBaseUnitOfMeasure As String, Optional ByVal RecordTareInDesc As Boolean = True, Optional ByVal DetailedTareInDesc As Boolean = True) As String

        Try
            Dim AppendedString As New StringBuilder

            Dim qtyInBaseUoM As Double
            ' The unit is lower-cased before matching, so the TonUOM and MetricTonUOM settings
            ' must hold lower-case text to match at all. Case clauses are tried in order, so if
            ' both settings are equal the TonUOM branch wins. Example: a net of 34000 with the
            ' TonUOM unit gives 17.
            Select Case ItemBaseUnitOfMeasure.ToLower
                Case getAppSetting("TonUOM")
                    qtyInBaseUoM = instScaleFields.NetWeight / 2000

                Case getAppSetting("MetricTonUOM")
                    qtyInBaseUoM = instScaleFields.NetWeight / 2204.6226218

                Case Else
                    qtyInBaseUoM = instScaleFields.NetWeight

            End Select
            ' Rounded to five decimals: a net of 1000 with the MetricTonUOM unit gives 0.45359237
            ' before rounding and 0.45359 after.
            If qtyInBaseUoM <> 0 Then qtyInBaseUoM = Math.Round(qtyInBaseUoM, 5)
            If RecordTareInDesc Then
                If DetailedTareInDesc Then
                    ' For the two ton units the line shows both the pounds figure and the
                    ' converted amount, for example 'Net Weight: 34000 lbs. / 17 ton'; for other
                    ' units it shows the net weight once, followed by the unit name.
                    If ItemBaseUnitOfMeasure.ToLower = getAppSetting("TonUOM") _
                       Or ItemBaseUnitOfMeasure.ToLower = getAppSetting("MetricTonUOM") Then
                        AppendedString.AppendFormat("Truck ID: {1}{0}Time In: {2}{0}Weight In: {3}{0}Time Out: {4}{0}Weight Out: {5}{0}Net Weight: {8} lbs. / {6} {7}", vbNewLine, instScaleFields.TruckID, instScaleFields.TimeIn, instScaleFields.WeightIn, instScaleFields.TimeOut, instScaleFields.WeightOut, qtyInBaseUoM, ItemBaseUnitOfMeasure, instScaleFields.NetWeight)
                    Else
                        AppendedString.AppendFormat("Truck ID: {1}{0}Time In: {2}{0}Weight In: {3}{0}Time Out: {4}{0}Weight Out: {5}{0}Net Weight: {6} {7}", vbNewLine, instScaleFields.TruckID, instScaleFields.TimeIn, instScaleFields.WeightIn, instScaleFields.TimeOut, instScaleFields.WeightOut, instScaleFields.NetWeight, ItemBaseUnitOfMeasure)
                    End If
                Else
                    ' Short form: the original description followed by the two raw weights, with
                    ' none of the labels that the parser reads back.
                    AppendedString.AppendFormat("{0} GW: {1} T: {2} *W", instScaleFields.OriginalString, instScaleFields.WeightIn, instScaleFields.WeightOut)
                End If
            End If

            If instScaleFields.Origin <> String.Empty Then
                AppendedString.AppendFormat("{0}Origin: {1}", vbNewLine, instScaleFields.Origin)
            End If

            If instScaleFields.Destination <> String.Empty Then
                AppendedString.AppendFormat("{0}Destination: {1}", vbNewLine, instScaleFields.Destination)
            End If

            ' Length is 0 only when RecordTareInDesc is False and neither Origin nor Destination
            ' is set; the original text is then kept with the marker appended.
            If AppendedString.Length = 0 Then
                AppendedString.AppendFormat("{0} *W", instScaleFields.OriginalString)
            Else
                AppendedString.AppendFormat("{0} *W", vbNewLine)
            End If

            Return AppendedString.ToString
        Catch ex As Exception
            WriteErrorLog(Now.ToString & " --- APP_Common.FormatTruckScaleLineItemDesc() --- " & ex.Message)
            Throw New Exception
        End Try
    End Function

    Public Function ParseTruckBarcode(ByVal scan As String, ByRef _service As IPOSService, ByVal CustomerFieldName As String, ByVal CommentsFieldName As String)
        Dim CustListID As Long = 0
        ' Mid from position 2 drops the scan's first character, so 'XABC123' leaves 'ABC123' as
        ' the plate.
        Dim TruckID As String = Mid(scan, 2)
        Dim inTransitWeight As Decimal

        gPromptedTareValue = FindTruckTare(TruckID)
        CustListID = gPromptedTareValue.CustomerListID

        ' For a Long, Nothing is 0, so this tests UID = 0, the value FindTruckTare leaves when no
        ' truck matched.
        If gPromptedTareValue.UID = Nothing Then
            Return False
        Else
            ' Assigning to the function name sets the value returned when the function ends
            ' without a Return, so each path below that completes returns True.
            ParseTruckBarcode = True
            If CustListID = 0 Then
                _service.ShowMessage("The Truck you have scanned isn't tied to a Customer yet or doesnt exist, use the truck with a customer first before using the scan.")
            Else

                Dim CustomerID As String = LookupCustomerIDFromSID(_service, CustListID)
                Dim cacheAttachedCustomerListID As Long
                If CachedReceiptEntity IsNot Nothing Then
                    cacheAttachedCustomerListID = CType(CachedReceiptEntity, Host.IPOSDataReader).GetFieldValue(Of Long)(CustomerFieldName)
                    ' The customer is added through AddItem, and the loop then waits until the
                    ' receipt's customer field shows the expected ListID.
                    CType(CachedReceiptEntity, Host.IPOSDocumentItems).AddItem(CustomerID)
                    Dim StartTime As Date = Now()
                    Dim trackingTime As Date = Now()
                    Dim trackingTicks As Long = 0

                    ' Polls the customer field every 100 ms and pumps window messages in between,
                    ' so the host keeps processing while this waits. It gives up after 30 seconds,
                    ' and the code after the loop runs whether or not the customer was attached.
                    Do Until CustListID = cacheAttachedCustomerListID

                        Application.DoEvents()

                        If trackingTime.AddMilliseconds(100) < Now() Then
                            ' get latest value
                            cacheAttachedCustomerListID = CType(CachedReceiptEntity, Host.IPOSDataReader).GetFieldValue(Of Long)(CustomerFieldName)
                            trackingTime = Now()
                            trackingTicks += 1

                        End If

                        If StartTime.AddSeconds(30) < Now() Then
                            Exit Do
                        End If
                    Loop
                End If


                Dim resetTare As frmStoredTares

                ' The AllowManualTares setting chooses the form mode, passed as text: 'SelectAdd'
                ' or 'Select'.
                If getAppSetting("AllowManualTares") = True Then
                    resetTare = New frmStoredTares("SelectAdd", CustListID, TruckID)
                Else
                    resetTare = New frmStoredTares("Select", CustListID, TruckID)
                End If
                ' Centred over the POS window handle and then shown modally, so the steps below
                ' wait for the user.
                APP_Display.Display.CenterByHWND(POShandle, resetTare, False, 0)
                resetTare.ShowDialog()
                ' The weight is read only after the tare dialog closes, using the same stable-read
                ' call and timeout setting as WeighTruckItem.
                inTransitWeight = ScaleManagment.ReadSharedScaleWeight(True, CInt(getAppSetting("StableWeightTimeout")))

                ' Checked again after the dialog. A UID of 0 at this point means no tare is set,
                ' and nothing is written to the receipt.
                If gPromptedTareValue.UID = Nothing Then
                    _service.ShowMessage("No Tare Value Selected")
                Else
                    Dim dteTimeIn As String = Now.ToShortDateString & " " & Now.ToShortTimeString
                    Dim currentComments As String = CType(CachedReceiptEntity, Host.IPOSDataReader).GetFieldString(CommentsFieldName)
                    Dim commentsSectionBegin As Integer = InStr(currentComments, "/*")
                    Dim commentsSectionEnd As Integer = InStr(currentComments, "*/")

                    ' Only a whole block, its opening marker before its closing one, is cut out.
                    If commentsSectionBegin <> 0 And commentsSectionEnd > commentsSectionBegin Then
                        currentComments = Mid(currentComments, 1, commentsSectionBegin - 1) & Mid(currentComments, commentsSectionEnd + 2)
                    End If

                    ' Unless the setting is 'Mixed', the global mode is overwritten from the
                    ' setting on every scan; in Mixed mode the value already held in
                    ' _gTruckScaleMode is used.
                    If getAppSetting("TruckScaleMode") <> "Mixed" Then
                        _gTruckScaleMode = getAppSetting("TruckScaleMode")
                    End If


                    ' The three templates differ in what the reading means. 'Selling' writes the
                    ' stored tare as Truck Weight and the reading as Weight Out. 'ReceivingNoTare'
                    ' writes a Truck Weight of 0 and the reading as Weight In. Any other mode
                    ' writes the stored tare and the reading as Weight In. Each block is placed
                    ' before the remaining comments.
                    If _gTruckScaleMode = "Selling" Then


                        CType(CachedReceiptEntity, Host.IPOSData).SetFieldString(CommentsFieldName, String.Format("/*{0}Truck ID: {1}{0}Time In: {2}{0}Truck Weight: {3}{0}Weight Out: {4}{0}*/{5}", vbNewLine, gPromptedTareValue.UniqueLookUp, dteTimeIn, gPromptedTareValue.TareValue, inTransitWeight, currentComments))


                    ElseIf _gTruckScaleMode = "ReceivingNoTare" Then


                        CType(CachedReceiptEntity, Host.IPOSData).SetFieldString(CommentsFieldName, String.Format("/*{0}Truck ID: {1}{0}Time In: {2}{0}Truck Weight: 0{0}Weight In: {3}{0}*/{4}", vbNewLine, gPromptedTareValue.UniqueLookUp, dteTimeIn, inTransitWeight, currentComments))


                    Else

                        CType(CachedReceiptEntity, Host.IPOSData).SetFieldString(CommentsFieldName, String.Format("/*{0}Truck ID: {1}{0}Time In: {2}{0}Truck Weight: {3}{0}Weight In: {4}{0}*/{5}", vbNewLine, gPromptedTareValue.UniqueLookUp, dteTimeIn, gPromptedTareValue.TareValue, inTransitWeight, currentComments))


                    End If

                    Dim BulkItems As String = GetCustomerBulkItemItemList(CustListID, _service)
                    Dim ItemView As Host.IPOSDocumentItems = CType(CachedReceiptEntity, Host.IPOSDocumentItems)
                    ' The value is split on commas, and entries that are not numeric, including
                    ' the single empty entry of an empty list, are skipped. Example: '101,205,abc'
                    ' adds items 101 and 205.
                    Dim BulkItemsAry() As String = BulkItems.Split(","c)

                    For i As Integer = 0 To BulkItemsAry.Count - 1
                        If IsNumeric(BulkItemsAry(i)) Then
                            ItemView.AddItem(BulkItemsAry(i))
                            ' After each AddItem the thread sleeps 200 ms and then waits in 500 ms
                            ' steps while _gReceiptWorkerIsRunning is True, so items are added one
                            ' at a time. The wait has no time limit, and window messages are
                            ' pumped only after it ends.
                            Thread.Sleep(200)
                            Do While _gReceiptWorkerIsRunning = True
                                Thread.Sleep(500)
                            Loop

                            Application.DoEvents()

                        End If
                    Next
                End If
            End If
        End If

    End Function

    ''' <summary>
    ''' Turns a raw scan into a ScannedItemInfo, or returns Nothing when the layout is not
    ''' recognized. First, every character except digits, q, p (in any case) and Chr(29), the ASCII
    ''' group separator, is dropped; the length of the kept text then picks the layout. Setting
    ''' names differ by document type, so receipts and vouchers are configured separately. Layouts
    ''' that fail their prefix test are recorded through WriteUnrecognizedLog.
    ''' </summary>
    Public Function ParseRandomWeightBarcode(ByVal DocumentType As QBPOSDocumentType, ByVal Scan As String) As ScannedItemInfo
        Dim ScannedItem As ScannedItemInfo = Nothing

        Try


            Dim RandomWeightWeightField As String
            Dim ThreeDecimalPlaceRandomWeightField As String

            If DocumentType = QBPOSDocumentType.SalesReceipt Then
                ThreeDecimalPlaceRandomWeightField = "ThreeDecimalPlaceRandomWeight"
                RandomWeightWeightField = "TagsContainWeight"
            Else
                ThreeDecimalPlaceRandomWeightField = "VoucherThreeDecimalPlaceRandomWeight"
                RandomWeightWeightField = "VoucherTagsContainWeight"
            End If

            Dim trimRandomWeightScan As String = String.Empty

            ' Example: the scan '2 12345-01234 5' keeps '212345012345', twelve characters, which
            ' goes to the 12-character case.
            For char_index As Integer = 0 To Scan.Length - 1
                If IsNumeric(Scan.Substring(char_index, 1)) Then
                    trimRandomWeightScan &= Scan.Substring(char_index, 1)
                ElseIf (Scan.Substring(char_index, 1).ToLower = "q" Or Scan.Substring(char_index, 1).ToLower = "p" Or Scan.Substring(char_index, 1) = Chr(29)) Then

                    trimRandomWeightScan &= Scan.Substring(char_index, 1)
                End If
            Next

            Dim ScanLen = Len(trimRandomWeightScan)

            ' Select Case tries its cases in order, so lengths 22 and 24 are handled by their own
            ' cases before 'Is > 18', which therefore covers 19, 20, 21, 23 and 25 and up. Lengths
            ' 14, 15, 17 and 18, as well as anything under 12, match no case and return Nothing
            ' without any log line.
            Select Case ScanLen

                Case 22 '22 digit??

                    ' 22-character layout: '42', a 9-digit item code, 4 digits of weight and 6 of
                    ' unit price, both in hundredths, and a final unit-of-measure digit. Example:
                    ' '42' + '123456789' + '0250' + '001999' + '2' gives weight 2.50, price 19.99,
                    ' total 49.975 and unit digit 2.
                    If trimRandomWeightScan.StartsWith("42") Then

                        ScannedItem = New ScannedItemInfo
                        ScannedItem.scanType = ScannedItemInfo.scanInputTypes.Extended_Custom_Weight_And_UnitPrice

                        ScannedItem.itemUPC = Mid(trimRandomWeightScan, 3, 9)
                        ScannedItem.unitWeight = CDbl(Mid(trimRandomWeightScan, 12, 4)) / 100
                        ScannedItem.unitPrice = CDbl(Mid(trimRandomWeightScan, 16, 6)) / 100

                        Dim uom As Integer = CInt(Mid(trimRandomWeightScan, 22, 1))

                        'price assigned above is per individual pack. Not per uom, thats why below we just do a total price
                        ScannedItem.unitUOM = uom
                        ScannedItem.totalPrice = ScannedItem.unitWeight * ScannedItem.unitPrice


                    Else
                        WriteUnrecognizedLog(trimRandomWeightScan, "22 digit receipt")
                    End If

                Case 16 '16 digit checkdigit

                    ' 16-character layout: a 6-digit code, 'q', 4 weight digits, 'p', then the
                    ' price digits. Mid stops at the end of the string, so the 5-character price
                    ' read takes positions 13 to 16. Example: '123456q0150p0399' gives weight
                    ' 1.50, price 3.99 and total 5.985.
                    If Mid(trimRandomWeightScan, 7, 1).ToLower = "q" AndAlso Mid(trimRandomWeightScan, 12, 1).ToLower = "p" Then

                        ScannedItem = New ScannedItemInfo
                        ScannedItem.scanType = ScannedItemInfo.scanInputTypes.Custom_Weight_And_UnitPrice

                        ScannedItem.itemUPC = Mid(trimRandomWeightScan, 1, 6)
                        ScannedItem.unitWeight = CDbl(Mid(trimRandomWeightScan, 8, 4)) / 100
                        ScannedItem.unitPrice = CDbl(Mid(trimRandomWeightScan, 13, 5)) / 100
                        ScannedItem.totalPrice = ScannedItem.unitWeight * ScannedItem.unitPrice


                    Else
                        WriteUnrecognizedLog(trimRandomWeightScan, "16 digit receipt")
                    End If


                Case 12 '12 digit?
                    ' 12-character layout starting with 2: the item code is digits 2-6, or 2-5
                    ' when both expanded settings are on. The RandomWeightWeightField setting,
                    ' compared as the text 'True', 'False' or 'None', decides whether the next
                    ' digits are a weight, a total price or ignored. Example: '212345012345' gives
                    ' code 12345 and, in weight mode with two decimals, 1234 / 100 = 12.34; in
                    ' expanded mode, digits 7-11, '01234', give the same 12.34.
                    If trimRandomWeightScan.StartsWith("2") Then

                        ScannedItem = New ScannedItemInfo

                        Dim UseExpandedTotalPrice As Boolean = getAppSetting("UseExpandedTotalPrice")
                        ' UseExpandedTotalPrice <> False is the same test as UseExpandedTotalPrice
                        ' itself, so the 4-digit code is used only when both settings are on.
                        If getAppSetting("UseExpandedTotalPriceItemSKU") = True AndAlso UseExpandedTotalPrice <> False Then
                            ScannedItem.itemUPC = Mid(trimRandomWeightScan, 2, 4)
                        Else
                            ScannedItem.itemUPC = Mid(trimRandomWeightScan, 2, 5)
                        End If

                        If getAppSetting(RandomWeightWeightField) = "True" Then
                            ScannedItem.scanType = ScannedItemInfo.scanInputTypes.RandomWeightWithWeight
                            Dim Adjustdivisor As Decimal
                            ' The three-decimal setting changes only weights, so 1234 reads as
                            ' 1.234 instead of 12.34; total prices are always read in hundredths.
                            If getAppSetting(ThreeDecimalPlaceRandomWeightField) = True Then
                                Adjustdivisor = 1000
                            Else
                                Adjustdivisor = 100
                            End If
                            If UseExpandedTotalPrice Then
                                ScannedItem.unitWeight = CDec(Mid(trimRandomWeightScan, 7, 5)) / Adjustdivisor
                            Else
                                ScannedItem.unitWeight = CDec(Mid(trimRandomWeightScan, 8, 4)) / Adjustdivisor
                            End If

                        ElseIf getAppSetting(RandomWeightWeightField) = "False" Then
                            ScannedItem.scanType = ScannedItemInfo.scanInputTypes.RandomWeightWithTotalPrice

                            If UseExpandedTotalPrice Then
                                ScannedItem.totalPrice = CDec(Mid(trimRandomWeightScan, 7, 5)) / 100
                            Else
                                ScannedItem.totalPrice = CDec(Mid(trimRandomWeightScan, 8, 4)) / 100
                            End If

                        ElseIf getAppSetting(RandomWeightWeightField) = "None" Then
                            ' 'None' keeps only the item code. UpdateDocumentQuantities has no
                            ' branch for RandomWeightItemOnly, so the line's quantity and price
                            ' are left as they are. A setting value other than the three leaves
                            ' scanType at its default.
                            ScannedItem.scanType = ScannedItemInfo.scanInputTypes.RandomWeightItemOnly
                        End If
                    Else
                        WriteUnrecognizedLog(trimRandomWeightScan, "12 digit receipt")
                    End If

                Case 13 '13 digit checkdigit
                    ' 13-character layout: the 12-character one shifted by one, with the code
                    ' starting at position 3, so the first two characters are skipped whether they
                    ' are '2x' or '02'. Example: '0212345012345' gives code 12345 and weight
                    ' 12.34.
                    If (trimRandomWeightScan.StartsWith("2") OrElse trimRandomWeightScan.StartsWith("02")) Then

                        ScannedItem = New ScannedItemInfo

                        Dim UseExpandedTotalPrice As Boolean = getAppSetting("UseExpandedTotalPrice")
                        If getAppSetting("UseExpandedTotalPriceItemSKU") = True AndAlso UseExpandedTotalPrice <> False Then
                            ScannedItem.itemUPC = Mid(trimRandomWeightScan, 3, 4)
                        Else
                            ScannedItem.itemUPC = Mid(trimRandomWeightScan, 3, 5)
                        End If

                        If getAppSetting(RandomWeightWeightField) = "True" Then
                            ScannedItem.scanType = ScannedItemInfo.scanInputTypes.RandomWeightWithWeight
                            Dim Adjustdivisor As Decimal
                            If getAppSetting(ThreeDecimalPlaceRandomWeightField) = True Then
                                Adjustdivisor = 1000
                            Else
                                Adjustdivisor = 100
                            End If


                            If UseExpandedTotalPrice Then
                                ScannedItem.unitWeight = CDec(Mid(trimRandomWeightScan, 8, 5)) / Adjustdivisor
                            Else
                                ScannedItem.unitWeight = CDec(Mid(trimRandomWeightScan, 9, 4)) / Adjustdivisor
                            End If

                        ElseIf getAppSetting(RandomWeightWeightField) = "False" Then
                            ScannedItem.scanType = ScannedItemInfo.scanInputTypes.RandomWeightWithTotalPrice

                            If UseExpandedTotalPrice Then
                                ScannedItem.totalPrice = CDec(Mid(trimRandomWeightScan, 8, 5)) / 100
                            Else
                                ScannedItem.totalPrice = CDec(Mid(trimRandomWeightScan, 9, 4)) / 100
                            End If

                        ElseIf getAppSetting(RandomWeightWeightField) = "None" Then
                            ScannedItem.scanType = ScannedItemInfo.scanInputTypes.RandomWeightItemOnly
                        End If
                    Else
                        WriteUnrecognizedLog(trimRandomWeightScan, "13 digit receipt")
                    End If

                Case 24
                    ' 24-character layout with a fixed six-digit prefix: a 3-digit code at
                    ' positions 7-9 and a 4-digit weight at 10-13. It is read as a weight whatever
                    ' RandomWeightWeightField holds.
                    If trimRandomWeightScan.StartsWith("605375") Then
                        ScannedItem = New ScannedItemInfo
                        ScannedItem.scanType = ScannedItemInfo.scanInputTypes.RandomWeightWithWeight


                        ScannedItem.itemUPC = Mid(trimRandomWeightScan, 7, 3)
                        Dim Adjustdivisor As Decimal
                        If getAppSetting(ThreeDecimalPlaceRandomWeightField) = True Then
                            Adjustdivisor = 1000
                        Else
                            Adjustdivisor = 100
                        End If

                        ScannedItem.unitWeight = CDec(Mid(trimRandomWeightScan, 10, 4)) / Adjustdivisor

                    Else
                        WriteUnrecognizedLog(trimRandomWeightScan, "13 digit receipt")
                    End If
                Case Is > 18

                    ' Other long scans. A '2' or '02' start means a code at positions 3-7, five
                    ' weight or price digits at 8-12, a date built from digits 13-18 joined with
                    ' slashes, and the rest as the lot number. A '01' start with '320' anywhere in
                    ' it is parsed as GS1-128 fields.
                    If (trimRandomWeightScan.StartsWith("2") OrElse trimRandomWeightScan.StartsWith("02")) Then

                        ScannedItem = New ScannedItemInfo
                        ScannedItem.scanType = ScannedItemInfo.scanInputTypes.Custom_Weight_Date_LotNumber
                        ScannedItem.itemUPC = Mid(trimRandomWeightScan, 3, 5)


                        ' scanType stays Custom_Weight_Date_LotNumber for 'True' and 'False'; only
                        ' 'None' changes it, so UpdateDocumentQuantities reads the same setting
                        ' again to tell weight from price.
                        If getAppSetting(RandomWeightWeightField) = "True" Then
                            Dim Adjustdivisor As Decimal
                            If getAppSetting(ThreeDecimalPlaceRandomWeightField) = True Then
                                Adjustdivisor = 1000
                            Else
                                Adjustdivisor = 100
                            End If

                            ScannedItem.unitWeight = CDec(Mid(trimRandomWeightScan, 8, 5)) / Adjustdivisor


                        ElseIf getAppSetting(RandomWeightWeightField) = "False" Then
                            ScannedItem.totalPrice = CDec(Mid(trimRandomWeightScan, 8, 5)) / 100


                        ElseIf getAppSetting(RandomWeightWeightField) = "None" Then
                            ScannedItem.scanType = ScannedItemInfo.scanInputTypes.RandomWeightItemOnly
                        End If

                        ScannedItem.DatePrinted = Mid(trimRandomWeightScan, 13, 2) & "/" & Mid(trimRandomWeightScan, 15, 2) & "/" & Mid(trimRandomWeightScan, 17, 2)
                        ScannedItem.LotNumber = Mid(trimRandomWeightScan, 19)

                    ElseIf trimRandomWeightScan.StartsWith("01") AndAlso trimRandomWeightScan.Contains("320") Then

                        ScannedItem = New ScannedItemInfo
                        ScannedItem.scanType = ScannedItemInfo.scanInputTypes.GS1_128

                        ' ParseGS1_128 fills in the fields it recognizes in place. A scan it stops
                        ' on partway is still returned, with whatever fields were read before the
                        ' stop.
                        ParseGS1_128(trimRandomWeightScan, ScannedItem)

                    Else
                        WriteUnrecognizedLog(trimRandomWeightScan, ">18 digit receipt")
                    End If
            End Select


            ' CLng drops leading zeros, so 01234 is stored as 1234. Lookups that compare against
            ' the item number depend on this. An all-zero code stays as it is: "00000" is the
            ' misc item's code that the scan handlers test for.
            If ScannedItem IsNot Nothing AndAlso IsNumeric(ScannedItem.itemUPC) AndAlso CLng(ScannedItem.itemUPC) <> 0 Then

                ScannedItem.itemUPC = CLng(ScannedItem.itemUPC)

            End If

        Catch ex As Exception
            WriteErrorLog(Now.ToString & " --- APP_Common.ParseRandomWeightBarcode() --- " & ex.Message)
        End Try

        ' Nothing here means no layout matched; after an exception, the object built so far, if
        ' any, is returned.
        Return ScannedItem
    End Function

    ''' <summary>
    ''' Walks the GS1 element string from position 0. IdentifyFieldType reads one field and moves
    ''' pointer past it, and known field types are copied into ScannedItem. Returns False at the
    ''' first field it cannot identify, keeping what was already copied, and True once the whole
    ''' string is consumed. Example: '01' + 14 digits + '3202' + '001250' sets the 14-digit code,
    ''' then the weight 1250 / 10^2 = 12.5, ending with pointer at 26, the string length.
    ''' </summary>
    Private Function ParseGS1_128(ByVal Datafields As String, ByRef ScannedItem As ScannedItemInfo) As Boolean

        Dim pointer As Integer = 0
        While pointer < Datafields.Length

            Dim nextField As GS1Field = IdentifyFieldType(pointer, Datafields)

            If nextField Is Nothing Then
                Return False
            Else
                ' Undefined fields are consumed but not copied anywhere.
                Select Case nextField.FieldType
                    Case GS1FieldType.GTIN14
                        ScannedItem.itemUPC = CType(nextField.Value, String)

                    Case GS1FieldType.NetWeightLbs
                        ScannedItem.unitWeight = CType(nextField.Value, Double)

                    Case GS1FieldType.Serial
                        ScannedItem.LotNumber = CType(nextField.Value, String)

                    Case GS1FieldType.PackagingDate
                        ScannedItem.DatePrinted = CType(nextField.Value, DateTime)

                    Case GS1FieldType.ProductionDate
                        ScannedItem.ProductionDate = CType(nextField.Value, DateTime)
                End Select

            End If

        End While


        Return True
    End Function

    ''' <summary>
    ''' Reads the two-digit code at pointer and the field after it, advancing pointer (passed ByRef)
    ''' past the code, the value and any trailing Chr(29). Returns Nothing for a non-numeric code or
    ''' an unsupported 32x code, which stops ParseGS1_128. If fewer than two characters remain, or a
    ''' value is shorter than its fixed length, Substring throws, and the exception passes up to
    ''' ParseRandomWeightBarcode's handler.
    ''' </summary>
    Private Function IdentifyFieldType(ByRef pointer As Integer, ByVal Datafields As String) As GS1Field

        Dim ReturnedField As GS1Field

        If IsNumeric(Datafields.Substring(pointer, 2)) Then
            ReturnedField = New GS1Field
            Dim FieldCode As Integer = CInt(Datafields.Substring(pointer, 2))

            Select Case FieldCode
                Case 1
                    ' Code 01 holds a fixed 14-digit item number, so pointer moves 2 + 14 = 16.
                    ReturnedField.Value = Datafields.Substring(pointer + 2, 14)
                    ReturnedField.FieldType = GS1FieldType.GTIN14

                    pointer += 16

                Case 11
                    Dim Year As Integer = CInt(Datafields.Substring(pointer + 2, 2))
                    Dim PackagedDate As Date
                    ' The six digits are YYMMDD. A two-digit year above the last two digits of the
                    ' current year plus 2 gets the prefix 19, otherwise 20; with a limit of 26,
                    ' '27' is read into the 1900s and '26' into the 2000s. An invalid month or day
                    ' makes New Date throw.
                    If Year > CInt((Date.Now.Year + 2).ToString.Substring(2)) Then
                        PackagedDate = New Date(CInt("19" & Datafields.Substring(pointer + 2, 2)), CInt(Datafields.Substring((pointer + 4), 2)), CInt(Datafields.Substring((pointer + 6), 2)))
                    Else
                        PackagedDate = New Date(CInt("20" & Datafields.Substring(pointer + 2, 2)), CInt(Datafields.Substring((pointer + 4), 2)), CInt(Datafields.Substring((pointer + 6), 2)))
                    End If


                    ReturnedField.Value = PackagedDate
                    ' Code 11 is stored as ProductionDate and code 13 as PackagingDate; each uses
                    ' 2 + 6 = 8 characters.
                    ReturnedField.FieldType = GS1FieldType.ProductionDate

                    pointer += 8

                Case 13
                    Dim Year As Integer = CInt(Datafields.Substring(pointer + 2, 2))
                    Dim PackagedDate As Date
                    If Year > CInt((Date.Now.Year + 2).ToString.Substring(2)) Then
                        PackagedDate = New Date(CInt("19" & Datafields.Substring(pointer + 2, 2)), CInt(Datafields.Substring((pointer + 4), 2)), CInt(Datafields.Substring((pointer + 6), 2)))
                    Else
                        PackagedDate = New Date(CInt("20" & Datafields.Substring(pointer + 2, 2)), CInt(Datafields.Substring((pointer + 4), 2)), CInt(Datafields.Substring((pointer + 6), 2)))
                    End If


                    ReturnedField.Value = PackagedDate
                    ReturnedField.FieldType = GS1FieldType.PackagingDate

                    pointer += 8

                Case 21
                    ReturnedField.FieldType = GS1FieldType.Serial

                    ' Example: '21ABC' + Chr(29) + more gives the value 'ABC' and moves pointer by
                    ' 3 + 3 = 6, past the code, the value and the separator.
                    If Datafields.Substring(pointer + 2).Contains(Chr(29)) Then
                        'variable lengths means having to find ending of field
                        Dim EndOfVariableField As Integer = Datafields.Substring(pointer + 2).IndexOf(Chr(29))
                        ReturnedField.Value = Datafields.Substring(pointer + 2, EndOfVariableField)
                        pointer += EndOfVariableField + 3
                    Else
                        'no cantankerous delimiter at end means datafields ends with this
                        ReturnedField.Value = Datafields.Substring(pointer + 2)

                        ' Without a separator the value runs to the end, and pointer lands exactly
                        ' on the string length, which ends ParseGS1_128's loop.
                        pointer += Datafields.Substring(pointer).Length
                    End If

                Case 32
                    ' A third digit after 32 gives codes 320 to 329, and a fourth digit says how
                    ' many of the six value digits are decimals. Only 320 is read, so '3202001250'
                    ' gives 1250 / 100 = 12.5, and pointer moves 10.
                    If IsNumeric(Datafields.Substring(pointer + 2, 1)) Then
                        FieldCode = CInt(CStr(FieldCode) & Datafields.Substring(pointer + 2, 1))
                        Dim digitAfterDecimal As Integer = CInt(Datafields.Substring(pointer + 3, 1))

                        Select Case FieldCode
                            Case 320 'NetWeightLbs

                                Dim stringWeight As String = Datafields.Substring(pointer + 4, 6)
                                ReturnedField.Value = CDbl(stringWeight) / (10 ^ digitAfterDecimal)
                                ReturnedField.FieldType = GS1FieldType.NetWeightLbs
                                pointer += 10
                            Case Else
                                Return Nothing
                        End Select
                    Else
                        ' No unit digit after 32 (a separator or a marker): parsing stops here too.
                        Return Nothing
                    End If
                Case Else
                    ' Every other code is treated as variable length, ending at the next Chr(29)
                    ' or at the end of the string, and is returned as Undefined.
                    ReturnedField.FieldType = GS1FieldType.Undefined
                    'all other fields are variable in length

                    If Datafields.Substring(pointer + 2).Contains(Chr(29)) Then
                        'variable lengths means having to find ending of field
                        Dim EndOfVariableField As Integer = Datafields.Substring(pointer + 2).IndexOf(Chr(29))
                        ReturnedField.Value = Datafields.Substring(pointer + 2, EndOfVariableField)
                        pointer += EndOfVariableField + 3
                    Else
                        'no cantankerous delimiter at end means datafields ends with this
                        ReturnedField.Value = Datafields.Substring(pointer + 2)


                        pointer += Datafields.Substring(pointer).Length
                    End If

            End Select

            Return ReturnedField

        Else
            Return Nothing
        End If


    End Function

    ''' <summary>
    ''' Field kinds that IdentifyFieldType can return; ParseGS1_128 copies all of them except
    ''' Undefined into ScannedItemInfo.
    ''' </summary>
    Public Enum GS1FieldType
        GTIN14 = 0
        NetWeightLbs = 1
        PackagingDate = 2
        Serial = 3
        Undefined = 4
        ProductionDate = 5
    End Enum

    ''' <summary>
    ''' One parsed GS1 field. Value holds a String for GTIN14, Serial and Undefined, a Date for the
    ''' two dates, and a Double for NetWeightLbs, matching the conversions ParseGS1_128 applies.
    ''' </summary>
    Friend Class GS1Field
        Property FieldType As GS1FieldType
        Property Value As Object
    End Class

    ''' <summary>
    ''' Applies a parsed scan to the selected line of the document in data.Item2. Setting names are
    ''' chosen by document type, and the line changes only if it matches the scan by item number, by
    ''' ALU, or by UPC zero-padded to 12 characters. What changes depends on scanType: weights go to
    ''' the quantity field, prices go to the amount fields after the document discount, and the
    ''' description gets a ' *W' marker. Field names come from the caller. Any exception is logged,
    ''' and the line may be left partly updated.
    ''' </summary>
    Public Sub UpdateDocumentQuantities(ByVal DocumentType As QBPOSDocumentType, _
                                        ByRef data As Tuple(Of ScannedItemInfo, IPOSEntity), _
                                        ByVal _service As IPOSService, _
                                        ByVal QtyFieldName As String, _
                                        ByVal ExtAmountFieldName As String, _
                                        ByVal AmountFieldName As String, _
                                        ByVal FieldUsedToCalcQty As String)
        Try

            Dim CalcIsReverse As String
            Dim EnforcePriceField As String
            Dim WeightTagsIncludeTax As String
            Dim TagsContainWeightField As String

            If DocumentType = QBPOSDocumentType.SalesReceipt Then
                CalcIsReverse = "UseReverseQtyCalc"
                EnforcePriceField = "UsePriceEnforcement"
                WeightTagsIncludeTax = "TagsIncludeTax"
                TagsContainWeightField = "TagsContainWeight"
            Else
                CalcIsReverse = "VoucherUseReverseQtyCalc"
                EnforcePriceField = "VoucherUsePriceEnforcement"
                WeightTagsIncludeTax = "VoucherTagsIncludeTax"
                TagsContainWeightField = "VoucherTagsContainWeight"
            End If

            'The bulk item of the list has been scanned for us to weigh, so adjust data to represent the given weight
            Dim ItemView As Host.IPOSDocumentItems = CType(data.Item2, Host.IPOSDocumentItems)

            If IsNothing(ItemView.SelectedItem) = False Then
                ' The marker is appended to the current Desc2 text here, but it is written only by
                ' the branches below that set Desc2.
                Dim ScaleFields As String = CType(ItemView.SelectedItem, Host.IPOSDataReader).GetFieldValue(Of String)("Desc2") & " *W"
                Dim TaxPercentage As Decimal = 0

                Try
                    ' The tax rate is the line tax divided by the line price. A zero price gives
                    ' Infinity or NaN, which fails the Decimal conversion and falls back to the
                    ' document tax percent, as a fraction like the line's rate.
                    TaxPercentage = CType(ItemView.SelectedItem, Host.IPOSDataReader).GetFieldValue(Of Double)("Tax") / CType(ItemView.SelectedItem, Host.IPOSDataReader).GetFieldValue(Of Double)("InvcItemPrc")
                Catch ex As Exception
                    TaxPercentage = CType(data.Item2, Host.IPOSDataReader).GetFieldValue(Of Double)("DocTaxPrc") / 100
                End Try

                ' Document discount as a factor: a DiscPrc of 10 gives 0.9, so a 20.00 label
                ' becomes 18.00 on the line.
                Dim multiplier As Double = 1 - (CType(data.Item2, IPOSDataReader).GetFieldValue(Of Double)("DiscPrc") / 100)

                Dim UPClu As String = CType(ItemView.SelectedItem, Host.IPOSDataReader).GetFieldValue(Of String)("UPC")
                ' Nothing becomes an empty string, so PadLeft and the comparisons below do not
                ' throw.
                If UPClu Is Nothing Then UPClu = String.Empty
                Dim ALUlu As String = CType(ItemView.SelectedItem, Host.IPOSDataReader).GetFieldValue(Of String)("ALU")
                If ALUlu Is Nothing Then ALUlu = String.Empty
                ' CLng(itemUPC) is evaluated first, so a non-numeric code throws and, through the
                ' outer handler, leaves the line untouched. The UPC comparison pads both sides, so
                ' '12345' matches '000000012345'.
                If CType(ItemView.SelectedItem, Host.IPOSDataReader).GetFieldValue(Of Int32)("ItemNum") = CLng(data.Item1.itemUPC) OrElse ALUlu = data.Item1.itemUPC OrElse UPClu.PadLeft(12, "0"c) = data.Item1.itemUPC.PadLeft(12, "0"c) Then

                    If data.Item1.scanType = ScannedItemInfo.scanInputTypes.RandomWeightWithWeight Then
                        ItemView.SelectedItem.SetFieldValue(Of Double)(QtyFieldName, data.Item1.unitWeight)
                        ItemView.SelectedItem.SetFieldValue(Of String)("Desc2", ScaleFields)
                    ElseIf data.Item1.scanType = ScannedItemInfo.scanInputTypes.RandomWeightWithTotalPrice Then
                        ' Reverse mode turns a label's total price into a quantity by dividing it
                        ' by the line's price field; otherwise the total is written straight into
                        ' the amount field.
                        If getAppSetting(CalcIsReverse) = True Then
                            'get item from cache and backtrack to find QBPrc1 by dividing total price + calculation weight, calculate actual quantity and set it
                            'sometimes a custom weight has a write-in price set to the box.. 
                            'if that's negative or false, then use the box price to calc qty like other custom weights
                            'but if it is positive, and is supplying us with a write-in price, use the amount enforced
                            'they set inside the item list to bypass this calculation and actually use to the scale pricing
                            Dim QuantityInThings As Decimal = CalculateOrginalQty(DocumentType, CDec(data.Item1.totalPrice), CDec(CType(ItemView.SelectedItem, Host.IPOSDataReader).GetFieldValue(Of Double)(FieldUsedToCalcQty)), TaxPercentage)

                            ' CalculateOrginalQty returns 1 when a price is 0 or below, so a line
                            ' with QBPrc1 at 0 and a result of 1 gets the discounted total as its
                            ' amount instead of a quantity of 1.
                            If CType(ItemView.SelectedItem, Host.IPOSDataReader).GetFieldValue(Of Double)("QBPrc1") = 0.0 And QuantityInThings = 1 Then
                                ItemView.SelectedItem.SetFieldValue(Of Double)(AmountFieldName, data.Item1.totalPrice * multiplier)
                            Else
                                ItemView.SelectedItem.SetFieldValue(Of Decimal)(QtyFieldName, QuantityInThings)
                            End If

                            If getAppSetting(EnforcePriceField) = True Then
                                If getAppSetting(WeightTagsIncludeTax) = True Then
                                    ' The expected amount is rounded through FormatCurrency to the
                                    ' regional currency digits and then compared with the line's
                                    ' current amount; only a difference causes a write. Example,
                                    ' with tags that include tax: 11.00 at a 0.10 rate and no
                                    ' discount expects 11.00 / 1.1 = 10.00.
                                    If CDbl(FormatCurrency(data.Item1.totalPrice / CDbl(1 + TaxPercentage) * multiplier, -1)) <> CType(ItemView.SelectedItem, Host.IPOSDataReader).GetFieldValue(Of Double)(ExtAmountFieldName) Then
                                        'element has price enforcement, so Price is supPl
                                        ItemView.SelectedItem.SetFieldValue(Of Double)(ExtAmountFieldName, data.Item1.totalPrice / CDbl(1 + TaxPercentage) * multiplier)
                                    End If
                                Else
                                    If CDbl(FormatCurrency(data.Item1.totalPrice * multiplier, -1)) <> CType(ItemView.SelectedItem, Host.IPOSDataReader).GetFieldValue(Of Double)(ExtAmountFieldName) Then
                                        'element has price enforcement, so Price is supplied as Amount to be used
                                        ItemView.SelectedItem.SetFieldValue(Of Double)(ExtAmountFieldName, data.Item1.totalPrice * multiplier)
                                    End If
                                End If

                                ' In reverse mode, the ' *W' marker is written only when price
                                ' enforcement is on.
                                ItemView.SelectedItem.SetFieldValue(Of String)("Desc2", ScaleFields)
                            End If
                        Else
                            ' Non-reverse mode sets the line amount to the discounted label total.
                            ItemView.SelectedItem.SetFieldValue(Of Double)(AmountFieldName, data.Item1.totalPrice * multiplier)
                            ItemView.SelectedItem.SetFieldValue(Of String)("Desc2", ScaleFields)
                        End If


                    ElseIf data.Item1.scanType = ScannedItemInfo.scanInputTypes.GS1_128 Then

                        ' GS1 scans set the quantity to the parsed weight and put the lot number
                        ' and dates in front of the old description, such as 'LotNum:ABC '
                        ' followed by the description and the marker.
                        ItemView.SelectedItem.SetFieldValue(Of Double)(QtyFieldName, data.Item1.unitWeight)

                        Dim AddToSize As New Text.StringBuilder
                        If data.Item1.LotNumber <> String.Empty Then
                            AddToSize.AppendFormat("LotNum:{0} ", data.Item1.LotNumber)
                        End If

                        ' Comparing with Nothing tests for the type's default value, so dates that
                        ' were never set are left out.
                        If data.Item1.DatePrinted <> Nothing Then
                            AddToSize.AppendFormat("PackDate:{0} ", data.Item1.DatePrinted.ToShortDateString)
                        End If

                        If data.Item1.ProductionDate <> Nothing Then
                            AddToSize.AppendFormat("ProductionDate:{0} ", data.Item1.ProductionDate.ToShortDateString)
                        End If


                        ScaleFields = String.Format("{1}{0} {2}", CType(ItemView.SelectedItem, Host.IPOSDataReader).GetFieldValue(Of String)("Desc2"), AddToSize.ToString, " *W")
                        ItemView.SelectedItem.SetFieldValue(Of String)("Desc2", ScaleFields)

                    ElseIf data.Item1.scanType = ScannedItemInfo.scanInputTypes.Custom_Weight_And_UnitPrice _
                            Or data.Item1.scanType = ScannedItemInfo.scanInputTypes.Extended_Custom_Weight_And_UnitPrice Then
                        ' Fixed-weight labels set the quantity to the weight and the amount to the
                        ' unit price after the discount. Only the 22-character layout also carries
                        ' a unit digit, which FindUOMName maps to a unit name.
                        ItemView.SelectedItem.SetFieldValue(Of Double)(QtyFieldName, data.Item1.unitWeight)
                        ItemView.SelectedItem.SetFieldValue(Of Double)(AmountFieldName, data.Item1.unitPrice * multiplier)

                        ItemView.SelectedItem.SetFieldValue(Of String)("Desc2", ScaleFields)

                        ' unitUOM <> Nothing is a test for nonzero, so a unit digit of 0 keeps the
                        ' line's current unit.
                        If data.Item1.unitUOM <> Nothing Then
                            ItemView.SelectedItem.SetFieldString("UnitOfMeasure", FindUOMName(_service, data.Item1.itemUPC, data.Item1.unitUOM))

                        End If
                    ElseIf data.Item1.scanType = ScannedItemInfo.scanInputTypes.Custom_Weight_Date_LotNumber Then

                        ' 'True' labels carry a weight, which is written to both the quantity and
                        ' Size. 'False' labels carry a price, which is turned into a quantity that
                        ' is always written to Size but written to the quantity field only in
                        ' reverse mode. 'None' changes neither.
                        If getAppSetting(TagsContainWeightField) = "True" Then
                            ItemView.SelectedItem.SetFieldValue(Of Double)(QtyFieldName, data.Item1.unitWeight)
                            ItemView.SelectedItem.SetFieldValue(Of Double)("Size", data.Item1.unitWeight)
                            ItemView.SelectedItem.SetFieldValue(Of String)("Desc2", ScaleFields)
                        ElseIf getAppSetting(TagsContainWeightField) = "False" Then

                            Dim QuantityInThings As Decimal = CalculateOrginalQty(DocumentType, CDec(data.Item1.totalPrice), CDec(CType(ItemView.SelectedItem, Host.IPOSDataReader).GetFieldValue(Of Double)(FieldUsedToCalcQty)), TaxPercentage)
                            If getAppSetting(CalcIsReverse) = True Then
                                ItemView.SelectedItem.SetFieldValue(Of Decimal)(QtyFieldName, QuantityInThings)
                            End If
                            ItemView.SelectedItem.SetFieldValue(Of Decimal)("Size", QuantityInThings)
                            ItemView.SelectedItem.SetFieldValue(Of String)("Desc2", ScaleFields)

                        ElseIf getAppSetting(TagsContainWeightField) = "None" Then

                        End If


                        ' Only a label that carries a price enforces it.
                        If getAppSetting(EnforcePriceField) = True AndAlso getAppSetting(TagsContainWeightField) = "False" Then
                            If getAppSetting(WeightTagsIncludeTax) = True Then
                                If CDbl(FormatCurrency(data.Item1.totalPrice / CDbl(1 + TaxPercentage) * multiplier, -1)) <> CType(ItemView.SelectedItem, Host.IPOSDataReader).GetFieldValue(Of Double)(ExtAmountFieldName) Then
                                    'element has price enforcement, so Price is supPl
                                    ItemView.SelectedItem.SetFieldValue(Of Double)(ExtAmountFieldName, data.Item1.totalPrice / CDbl(1 + TaxPercentage) * multiplier)
                                End If
                            Else
                                If CDbl(FormatCurrency(data.Item1.totalPrice * multiplier, -1)) <> CType(ItemView.SelectedItem, Host.IPOSDataReader).GetFieldValue(Of Double)(ExtAmountFieldName) Then
                                    'element has price enforcement, so Price is supplied as Amount to be used
                                    ItemView.SelectedItem.SetFieldValue(Of Double)(ExtAmountFieldName, data.Item1.totalPrice * multiplier)
                                End If
                            End If

                        End If

                        ' The lot number is copied to SerialNum for every such scan, even when it
                        ' is empty.
                        ItemView.SelectedItem.SetFieldValue(Of String)("SerialNum", data.Item1.LotNumber)
                    End If
                End If

            End If

        Catch ex As Exception
            WriteErrorLog(Now.ToString & " --- APP_Common.UpdateDocumentQuantities() --- " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Derives a quantity from a label total and a unit price: the total, with tax removed first
    ''' when that document type's tags include tax, divided by the price. Results keep two decimals
    ''' in the tax case and three otherwise. The RoundCalculatedQty setting then rounds to two
    ''' decimals with Math.Round's default to-even rule, so 2.345 becomes 2.34. Example: 11.00 with
    ''' tax 0.10 at a price of 2.50 gives 10.00 / 2.50 = 4, and 10.00 at 3.00 gives 3.333. Returns 1
    ''' when either price is 0 or below, and on error.
    ''' </summary>
    Private Function CalculateOrginalQty(ByVal DocumentType As QBPOSDocumentType, ByVal TotalPrice As Decimal, ByVal origPrice As Decimal, ByVal TaxPercentage As Decimal) As Decimal
        Try
            Dim ReturnValue As Decimal = 0

            If origPrice > 0 AndAlso TotalPrice > 0 Then

                Dim CalculatedValue As Decimal
                If DocumentType = QBPOSDocumentType.SalesReceipt AndAlso getAppSetting("TagsIncludeTax") = True Then
                    'Randomweight Calc
                    CalculatedValue = CDbl(FormatNumber((TotalPrice / CDec(1 + TaxPercentage)) / origPrice, 2))

                ElseIf DocumentType = QBPOSDocumentType.Voucher AndAlso getAppSetting("VoucherTagsIncludeTax") = True Then
                    'Randomweight Calc
                    CalculatedValue = CDbl(FormatNumber((TotalPrice / CDec(1 + TaxPercentage)) / origPrice, 2))
                Else
                    CalculatedValue = CDbl(FormatNumber(TotalPrice / origPrice, 3))
                End If


                If getAppSetting("RoundCalculatedQty") = True Then

                    CalculatedValue = Math.Round(CalculatedValue, 2)

                End If

                ' In debug mode every calculation is logged, at Error level, with its tax rate,
                ' both prices and the result.
                If getAppSetting("DebugMode") = True Then
                    WriteErrorLog(String.Format("{0} --- APP_Common.CalculateOrginalQty() --- tax-{1} OrigPrice-{2} TotPrice-{3} CalcQty-{4}", Now.ToString, TaxPercentage, origPrice, TotalPrice, CalculatedValue))

                End If

                Return CalculatedValue
            Else
                Return 1
            End If

        Catch ex As Exception
            WriteErrorLog(Now.ToString & " --- APP_Common.CalculateOrginalQty() --- " & ex.Message)
            Return 1
        End Try
    End Function

    ''' <summary>
    ''' Returns the name in one unit slot for the item with the given item number: slot 1 is the
    ''' base unit, and slots 2 to 4 read UnitOfMeasure1 to UnitOfMeasure3. Any other slot, no
    ''' matching item, or an error gives an empty string. If several items match, the last one's
    ''' name is kept.
    ''' </summary>
    Private Function FindUOMName(ByVal _service As IPOSService, ByVal itemnumber As Long, ByVal UOMSpot As Integer) As String
        Dim RetUOMName As String = String.Empty
        Try
            Dim request As New Text.StringBuilder
            Dim ResultsDoc As New Xml.XmlDocument

            request.Append("<?xml version=""1.0"" encoding=""UTF-8""?><?qbposxml version=""2.0""?>")
            request.Append("<QBPOSXML><QBPOSXMLMsgsRq onError = ""stopOnError"">")
            request.Append("<ItemInventoryQueryRq requestID=""73932"">")
            request.AppendFormat("<ItemNumberFilter><MatchNumericCriterion>Equal</MatchNumericCriterion><ItemNumber>{0}</ItemNumber></ItemNumberFilter>", itemnumber.ToString)

            request.Append("<IncludeRetElement>UnitOfMeasure</IncludeRetElement>")
            request.Append("</ItemInventoryQueryRq></QBPOSXMLMsgsRq></QBPOSXML>")
            Dim itemInven As String = _service.ProcessQBPOSXMLRequest(request.ToString)
            ResultsDoc.LoadXml(itemInven)

            Dim itemInvens As XmlNodeList = ResultsDoc.SelectNodes("//QBPOSXML/QBPOSXMLMsgsRs/ItemInventoryQueryRs/ItemInventoryRet")

            If itemInvens.Count > 0 Then

                For Each itemInvn As Xml.XmlNode In itemInvens
                    Select Case UOMSpot
                        Case 1

                            ' IsNullXML turns a missing element into the empty string instead of
                            ' throwing.
                            RetUOMName = IsNullXML(itemInvn.SelectSingleNode("UnitOfMeasure"), String.Empty)
                        Case 2

                            RetUOMName = IsNullXML(itemInvn.SelectSingleNode("UnitOfMeasure1/UnitOfMeasure"), String.Empty)
                        Case 3

                            RetUOMName = IsNullXML(itemInvn.SelectSingleNode("UnitOfMeasure2/UnitOfMeasure"), String.Empty)
                        Case 4

                            RetUOMName = IsNullXML(itemInvn.SelectSingleNode("UnitOfMeasure3/UnitOfMeasure"), String.Empty)

                    End Select
                Next
            End If

        Catch ex As Exception
            WriteErrorLog(Now.ToString & " --- APP_Common.FindUOMName() --- " & ex.Message)
        End Try

        Return RetUOMName
    End Function

    ''' <summary>
    ''' Counts the inventory items whose UPC equals the scan exactly, so callers can tell none, one
    ''' and several apart. Returns 0 both when nothing matches and after a logged error.
    ''' </summary>
    Public Function FindItemByUPC(ByVal _service As IPOSService, ByVal Scan As String) As Integer
        Dim itemCount As Integer = 0
        Try
            Dim request As New Text.StringBuilder
            Dim ResultsDoc As New Xml.XmlDocument

            request.Append("<?xml version=""1.0"" encoding=""UTF-8""?><?qbposxml version=""2.0""?>")
            request.Append("<QBPOSXML><QBPOSXMLMsgsRq onError = ""stopOnError"">")
            request.Append("<ItemInventoryQueryRq requestID=""73931"">")
            request.AppendFormat("<UPCFilter><MatchStringCriterion>Equal</MatchStringCriterion><UPC>{0}</UPC></UPCFilter>", Scan)

            request.Append("<IncludeRetElement>ListID</IncludeRetElement>")
            request.Append("</ItemInventoryQueryRq></QBPOSXMLMsgsRq></QBPOSXML>")
            Dim itemInven As String = _service.ProcessQBPOSXMLRequest(request.ToString)
            ResultsDoc.LoadXml(itemInven)

            Dim itemInvens As XmlNodeList = ResultsDoc.SelectNodes("//QBPOSXML/QBPOSXMLMsgsRs/ItemInventoryQueryRs/ItemInventoryRet")

            If itemInvens.Count > 0 Then

                For Each itemInvn As Xml.XmlNode In itemInvens
                    itemCount += 1
                Next

            End If

        Catch ex As Exception
            WriteErrorLog(Now.ToString & " --- APP_Common.FindItemByUPC() --- " & ex.Message)
        End Try
        Return itemCount
    End Function



    ''' <summary>
    ''' Truck and tare details returned by FindTruckTare and held in gPromptedTareValue by
    ''' ParseTruckBarcode; a UID of 0 means no truck.
    ''' </summary>
    Public Class StoredTareInfo
        Property CustomerListID As Int64
        Property UID As Int64
        Property TareValue As Double
        Property TareDescription As String
        Property UniqueLookUp As String
        Property TareRecordedDate As Date
        Property AllowAutoUpdate As Boolean
        Property DontAttachToCustomer As Boolean
        ''' <summary>
        ''' Resets every field except CustomerListID through the auto-property backing fields, so a
        ''' reused instance keeps its last customer id.
        ''' </summary>
        Sub Clear()
            _UID = Nothing
            _TareDescription = String.Empty
            _UniqueLookUp = String.Empty
            _TareRecordedDate = Nothing
            _TareValue = Nothing

            _AllowAutoUpdate = False
            _DontAttachToCustomer = False

        End Sub
    End Class
    ''' <summary>
    ''' One unit level in priceFromQuantity. For levels above the base, Price has already been
    ''' divided by NumberOfBaseUnits, so all four Price values are per base unit and can be compared
    ''' directly.
    ''' </summary>
    Public Structure UnitOfMeasure
        Dim Name As String
        Dim NumberOfBaseUnits As Decimal
        Dim Price As Decimal
    End Structure

    ''' <summary>
    ''' Chooses which group of settings applies; the methods in this module treat any value other
    ''' than SalesReceipt as a voucher.
    ''' </summary>
    Public Enum QBPOSDocumentType
        SalesReceipt = 0
        Voucher = 1
    End Enum

    ''' <summary>
    ''' Values parsed from a truck line's description and written back into it; all weights and
    ''' times are kept as text.
    ''' </summary>
    Public Class ScaleFields
        Property TruckID As String
        Property TimeIn As String
        Property TimeOut As String
        Property WeightIn As String
        Property WeightOut As String
        Property Origin As String
        Property Destination As String
        Property OriginalString As String

        ''' <summary>
        ''' Absolute difference of the two weights, so in and out may be recorded in either order:
        ''' in 18000 and out 52000 give 34000. Returns 0 when either weight is missing or not
        ''' numeric. The property type is String, so the number is turned into text here and
        ''' converted back by the arithmetic that uses it.
        ''' </summary>
        Public ReadOnly Property NetWeight As String
            Get
                If IsNumeric(WeightIn) AndAlso IsNumeric(WeightOut) Then
                    Return Math.Abs(CDbl(WeightIn) - CDbl(WeightOut))
                Else
                    Return 0

                End If
            End Get
        End Property

        ''' <summary>
        ''' Net weight in the given unit, using the same matching and factors as
        ''' FormatTruckScaleLineItemDesc: the lower-cased unit is compared against the TonUOM and
        ''' MetricTonUOM settings. A nonzero result is rounded to five decimals; 34000 with the
        ''' TonUOM unit gives 17.
        ''' </summary>
        Public ReadOnly Property ConvertedQty(ByVal BaseUoM As String) As Decimal
            Get
                Dim qtyInBaseUoM As Decimal
                Select Case BaseUoM.ToLower
                    Case getAppSetting("TonUOM")
                        qtyInBaseUoM = CDec(NetWeight / 2000)

                    Case getAppSetting("MetricTonUOM")
                        qtyInBaseUoM = CDec(NetWeight / 2204.6226218)

                    Case Else
                        qtyInBaseUoM = NetWeight

                End Select
                If qtyInBaseUoM <> Nothing Then qtyInBaseUoM = Math.Round(qtyInBaseUoM, 5)

                Return qtyInBaseUoM
            End Get
        End Property

    End Class

#End Region
End Module
