' Shared helpers for a scale and truck add-on hosted by a POS program. They log to the host logger
' and to a daily local file, send XML queries through the host's IPOSService, keep truck tares and
' weighings in a SQLite file, parse weight barcodes, and write weights, quantities and prices onto
' the selected receipt line. Scans go from ParseRandomWeightBarcode into a ScannedItemInfo that
' UpdateDocumentQuantities applies. ParseTruckBarcode and WeighTruckItem carry truck data through
' the line's Desc2 text. State is shared through APP_Globals and the module buffers myXML and
' myRequest, and SetPOSLogger must run before WriteLog can reach the host log.
Imports Intuit.RSG.AddonContracts.Host
Imports System.Xml
Imports System.Text
Imports System.IO
Imports System.Runtime.InteropServices

Module APP_Common

#Region " Public Interface "
    ''' <summary>
    ''' Host logger reference, Nothing until SetPOSLogger stores one; while it is Nothing, WriteLog
    ''' skips the host log but still writes the local file.
    ''' </summary>
    Public posLogger As Intuit.RSG.AddonContracts.Host.IPOSLogger
    ''' <summary>
    ''' Lazily filled by GetAssemblyVersion; an empty or Nothing value means the version has not
    ''' been read yet, so the next call reads it from the executing assembly.
    ''' </summary>
    Public myAsmVersion As String
    ''' <summary>
    ''' Lazily filled by GetAssemblyName in the same way as the version cache above.
    ''' </summary>
    Public myAsmName As String
    Public configDirPath As String
    Public configFilepath As String
    ''' <summary>
    ''' Scratch request buffer that GetItemUoM, BuildUoMList, priceFromQuantity,
    ''' LookupCustomerIDFromSID and determineUoMuse each replace with a new StringBuilder before
    ''' building their query, so it only ever holds the most recent request.
    ''' </summary>
    Private myRequest As StringBuilder
    ''' <summary>
    ''' Scratch response document, reassigned by the same query methods before each LoadXml;
    ''' priceFromQuantity sets it to Nothing when done, so no caller may rely on its content after a
    ''' query returns.
    ''' </summary>
    Private myXML As XmlDocument

    ''' <summary>
    ''' Tags that IdentifyFieldType gives a parsed GS1-128 element: identifier 01 becomes GTIN14,
    ''' 320x NetWeightLbs, 13 PackagingDate, 11 ProductionDate, 21 Serial and every other two-digit
    ''' identifier Undefined, which ParseGS1_128 skips.
    ''' </summary>
    Public Enum GS1FieldType
        GTIN14
        NetWeightLbs
        PackagingDate
        Serial
        Undefined
        ProductionDate
    End Enum

    ''' <summary>
    ''' Severity passed to WriteLog; each value selects one host logger method, Unknown writes only
    ''' the local file, and the name from ToString is upper-cased into each local log line, for
    ''' example ERROR.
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
    ''' Chooses which group of settings the barcode and quantity code reads: SalesReceipt uses the
    ''' plain keys, Voucher the keys prefixed with Voucher; CalculateOrginalQty compares against the
    ''' literal 0, which is SalesReceipt.
    ''' </summary>
    Public Enum QBPOSDocumentType
        SalesReceipt = 0
        Voucher = 1
    End Enum

    ''' <summary>
    ''' One selling unit in priceFromQuantity: the base unit has NumberOfBaseUnits 1, levels one to
    ''' three carry their own count, and Price there is per base unit; a count of 0 marks a level
    ''' the item does not define.
    ''' </summary>
    Public Structure UnitOfMeasure
        Public Name As String
        Public NumberOfBaseUnits As Decimal
        Public Price As Decimal
    End Structure

#End Region

#Region " Public Functions "
    ''' <summary>
    ''' Reads the executing assembly version once and caches it in myAsmVersion; it names the local
    ''' log file, so each version writes its own file.
    ''' </summary>
    Public Function GetAssemblyVersion() As String
        Try
            ' Only the first successful call reaches reflection; later calls return the cached
            ' text.
            If String.IsNullOrEmpty(myAsmVersion) Then
                Dim tAsm = System.Reflection.Assembly.GetExecutingAssembly
                myAsmVersion = tAsm.GetName.Version.ToString
            End If
            Return myAsmVersion
        Catch ex As Exception
            ' On failure this placeholder is returned without being cached, so the next call tries
            ' the reflection again.
            Return "9.9.9.9"
        End Try
    End Function
    ''' <summary>
    ''' Same lazy caching as GetAssemblyVersion, but without a handler, so a reflection failure
    ''' propagates to the caller.
    ''' </summary>
    Public Function GetAssemblyName() As String
        If String.IsNullOrEmpty(myAsmName) Then
            Dim tAsm = System.Reflection.Assembly.GetExecutingAssembly
            myAsmName = tAsm.GetName.Name
        End If
        Return myAsmName
    End Function
    ''' <summary>
    ''' Returns NullReturnValue when the node is Nothing, otherwise the node's inner text; the
    ''' return type is Object, so callers get whatever type they passed as the default on the null
    ''' path, for example String.Empty in FindUOMName or "0" in GetCustomerBulkItemItemList.
    ''' </summary>
    Public Function IsNullXML(ByVal incoming As XmlNode, ByVal NullReturnValue As Object)
        ' With On Error Resume Next, a failure while reading the text leaves the result at its
        ' default of Nothing instead of raising.
        On Error Resume Next
        If incoming Is Nothing Then
            IsNullXML = NullReturnValue
        Else
            IsNullXML = incoming.InnerText.ToString
        End If

    End Function
    ''' <summary>
    ''' Returns a new width by height bitmap with src scaled to two pixels less in each direction,
    ''' drawn from the top-left corner; for 32 by 32 the picture covers 30 by 30 and the last two
    ''' rows and columns stay transparent.
    ''' </summary>
    Public Function AddResizedImageToButton(ByVal src As System.Drawing.Image, ByVal height As Integer, ByVal width As Integer) As System.Drawing.Image
        Try
            ' Bitmap takes width first even though this method's parameters list height first;
            ' callers pass height, then width.
            Dim brandnew As New System.Drawing.Bitmap(width, height)
            Using g As Drawing.Graphics = Drawing.Graphics.FromImage(brandnew)
                ' The Graphics object is disposed by Using, but the new bitmap is returned and
                ' becomes the caller's to dispose.
                g.DrawImage(src, 0, 0, brandnew.Width - 2, brandnew.Height - 2)
            End Using
            Return brandnew
        Catch ex As Exception
            ' Any failure, such as src being Nothing or a zero size, yields Nothing instead of an
            ' exception.
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Managed thread id as text; WriteLog prefixes it to every message so interleaved entries from
    ''' the scale and UI threads can be told apart.
    ''' </summary>
    Public Function GetThreadID() As String
        Return System.Threading.Thread.CurrentThread.ManagedThreadId.ToString
    End Function
    ''' <summary>
    ''' Stores the host logger for later WriteLog calls; until this runs, messages only reach the
    ''' local file.
    ''' </summary>
    Public Sub SetPOSLogger(ByRef _logger As IPOSLogger)
        posLogger = _logger
    End Sub
    ''' <summary>
    ''' Creates the folder when it is missing and grants the Everyone account full control,
    ''' inherited by subfolders and files; an existing folder is left with its current permissions.
    ''' </summary>
    Public Sub CheckIfSettingsDirectoryExists(ByVal FolderPath As String)
        ' Check to see if our settings directory exists
        Try
            ' The permission step runs only on the call that creates the folder, so later calls
            ' cost one existence check.
            If My.Computer.FileSystem.DirectoryExists(FolderPath) = False Then
                'if it doesnt exist, then create it
                My.Computer.FileSystem.CreateDirectory(FolderPath)

                ' Change the security on it so all users can read, write, and modify it
                Dim strAccountName As String = "Everyone"
                ' DirectoryInfo is only the handle used to apply the new security settings below.
                Dim dirInfo As New System.IO.DirectoryInfo(FolderPath)
                ' A fresh DirectorySecurity object holding the single access rule added next is
                ' what SetAccessControl applies.
                Dim dirsec As New System.Security.AccessControl.DirectorySecurity

                ' Add the FileSystemAccessRule to the security settings. 
                dirsec.AddAccessRule(New System.Security.AccessControl.FileSystemAccessRule(strAccountName, System.Security.AccessControl.FileSystemRights.FullControl, System.Security.AccessControl.InheritanceFlags.ContainerInherit Or System.Security.AccessControl.InheritanceFlags.ObjectInherit, System.Security.AccessControl.PropagationFlags.None, System.Security.AccessControl.AccessControlType.Allow))

                ' Set the new access settings.
                dirInfo.SetAccessControl(dirsec)
            End If
        Catch ex As Exception
            ' we cant save the report on a file location that isnt there
        End Try
    End Sub

    ''' <summary>
    ''' Asks the POS service for one inventory item by ListID, returning only its UnitOfMeasure, and
    ''' gives back the text of the first UnitOfMeasure element in document order; an empty string
    ''' means none was returned or the query failed.
    ''' </summary>
    Public Function GetItemUoM(rProc As IPOSService, ItemListID As Long) As String

        ' Stays empty unless a UnitOfMeasure element is found, which is also what callers receive
        ' on error.
        Dim returnValue As String = String.Empty

        Try
            myXML = New XmlDocument
            myRequest = New StringBuilder
            ' This request declares XML version 3.0 in its processing instruction, while the
            ' customer and item-number queries further down declare 2.0.
            myRequest.Append("<?xml version=""1.0"" encoding=""UTF-8""?><?qbposxml version=""3.0""?>")
            myRequest.Append("<QBPOSXML><QBPOSXMLMsgsRq onError=""stopOnError"">")
            ' The requestID value is fixed and is not checked against the response.
            myRequest.Append("<ItemInventoryQueryRq requestID=""1234"">")
            ' ListID is written as the decimal text of the Long.
            myRequest.AppendFormat("<ListID>{0}</ListID>", ItemListID.ToString)
            myRequest.Append("<IncludeRetElement>UnitOfMeasure</IncludeRetElement>")
            myRequest.Append("</ItemInventoryQueryRq>")
            myRequest.Append("</QBPOSXMLMsgsRq></QBPOSXML>")

            ' The service returns the response as XML text; a malformed response makes LoadXml
            ' throw, which lands in the handler below.
            myXML.LoadXml(rProc.ProcessQBPOSXMLRequest(myRequest.ToString))

            ' Item(0) is Nothing when the response has no UnitOfMeasure element, so the loop only
            ' runs when at least one exists.
            If Not myXML.GetElementsByTagName("UnitOfMeasure").Item(0) Is Nothing Then
                ' The loop exists only to take the first match; Exit For stops it after one
                ' assignment.
                For Each tmpElement As Xml.XmlElement In myXML.GetElementsByTagName("UnitOfMeasure")
                    returnValue = tmpElement.InnerText
                    Exit For
                Next
            End If
        Catch ex As Exception
            ' The failure is logged with a timestamp and the method name and the empty string is
            ' returned.
            WriteErrorLog(Now.ToString & " --- APP_Common.GetItemUoM() --- " & ex.Message)
            returnValue = String.Empty
        End Try

        Return returnValue
    End Function
    ''' <summary>
    ''' Sets APP_Globals.IsUsingUOM from the company settings and, only when units of measure are in
    ''' use and AvailableUnits has not been built, collects every distinct UnitOfMeasure name across
    ''' all inventory items; stopThread is set on every exit path so a waiting thread can continue.
    ''' </summary>
    Public Sub BuildUoMList(rProc As IPOSService)

        Dim tmp As String = String.Empty
        Try
            ' Runs on every call, even when the list already exists, so the flag follows the
            ' current company setting.
            APP_Globals.IsUsingUOM = determineUoMuse(rProc)
            ' AvailableUnits is built once; while it is not Nothing, later calls skip the
            ' inventory query.
            If APP_Globals.IsUsingUOM AndAlso APP_Globals.AvailableUnits Is Nothing Then
                APP_Globals.AvailableUnits = New Generic.List(Of String)
                APP_Globals.AvailableUnits.Clear()

                myXML = New XmlDocument
                myRequest = New StringBuilder
                myRequest.Append("<?xml version=""1.0"" encoding=""UTF-8""?><?qbposxml version=""3.0""?>")
                myRequest.Append("<QBPOSXML><QBPOSXMLMsgsRq onError=""stopOnError"">")
                myRequest.Append("<ItemInventoryQueryRq requestID=""1234"">")
                ' With no ListID filter this request returns every inventory item, which can be a
                ' large response.
                myRequest.Append("<IncludeRetElement>UnitOfMeasure</IncludeRetElement>")
                myRequest.Append("</ItemInventoryQueryRq>")
                myRequest.Append("</QBPOSXMLMsgsRq></QBPOSXML>")

                ' The whole response is loaded into one XmlDocument before the names are scanned.
                myXML.LoadXml(rProc.ProcessQBPOSXMLRequest(myRequest.ToString))

                If Not myXML.GetElementsByTagName("UnitOfMeasure").Item(0) Is Nothing Then
                    For Each tmpElement As Xml.XmlElement In myXML.GetElementsByTagName("UnitOfMeasure")
                        ' Messages are pumped for each element so the UI stays responsive while a
                        ' large list is walked.
                        Application.DoEvents()
                        ' Contains is case-sensitive, so "Lb" and "lb" would both be kept.
                        If APP_Globals.AvailableUnits.Contains(tmpElement.InnerText) = False Then APP_Globals.AvailableUnits.Add(tmpElement.InnerText)
                    Next
                End If
            End If
            ' Signals completion to whatever is waiting on stopThread; the handler below sets it
            ' too, so a failure never leaves it False.
            APP_Globals.stopThread = True
        Catch ex As Exception
            WriteErrorLog(Now.ToString & " --- APP_Common.BuildUoMList() --- " & ex.Message)
            APP_Globals.stopThread = True
        End Try
    End Sub
    ''' <summary>
    ''' Prefixes the thread id, sends the message to the host logger at the chosen severity, then
    ''' always appends it to the local log; an empty or Nothing message is ignored entirely.
    ''' </summary>
    Public Sub WriteLog(ByVal LogMessage As String, Optional ByVal LogSeverity As APP_Common.POSLoggerSeverity = APP_Common.POSLoggerSeverity.Info)

        If Not String.IsNullOrEmpty(LogMessage) Then

            ' Add the thread ID to all log messages
            LogMessage = String.Format("THREAD({0}) {1}", GetThreadID, LogMessage)

            ' Add our log message to the main POS log
            Try
                ' Without a host logger only the local write further down happens.
                If Not IsNothing(posLogger) Then
                    Select Case LogSeverity
                        ' Unknown goes to the local file only, which is how WriteUnknownLog keeps
                        ' messages out of the host log.
                        Case POSLoggerSeverity.Unknown
                            ' doing nothing on purpose
                        Case POSLoggerSeverity.Info
                            posLogger.Inform(LogMessage)
                        Case POSLoggerSeverity.Verbose
                            posLogger.Verbose(LogMessage)
                        Case POSLoggerSeverity.Debug
                            posLogger.Debug(LogMessage)
                        Case POSLoggerSeverity.[Error]
                            posLogger.[Error](LogMessage)
                        Case POSLoggerSeverity.Fatal
                            posLogger.Fatal(LogMessage)
                        Case POSLoggerSeverity.Warning
                            posLogger.Warn(LogMessage)
                        ' Reached by numeric values outside the enum, such as a cast 0 or 8; the
                        ' message is still sent at Inform level with a marker.
                        Case Else
                            posLogger.Inform("NO LOGGING CLASS SPECIFIED: " & LogMessage)
                    End Select
                End If
            Catch ex As Exception
                ' an exception here can result in some pretty bad things - but for now, just write it to the local logs
                WriteLocalLog("POS Log Call Failed: " & ex.ToString, POSLoggerSeverity.Error)
            End Try

            ' Write it to our local log for this addon
            WriteLocalLog(LogMessage, LogSeverity)  'Write all events to the log
        End If

    End Sub
    ''' <summary>
    ''' Appends one line "&lt;Now&gt; --- &lt;SEVERITY&gt; --- &lt;message&gt;" to a per-day,
    ''' per-version file under the common application data folder; every error is swallowed so
    ''' logging can never break a caller.
    ''' </summary>
    Public Sub WriteLocalLog(ByVal LogMessage As String, Optional ByVal LogSeverity As APP_Common.POSLoggerSeverity = APP_Common.POSLoggerSeverity.Info)
        Try
            ' The severity name, for example Warning, is upper-cased when the line is written.
            Dim tmpLev = LogSeverity.ToString()
            ' Keep our own logfile for this plugin
            Dim LogFileName As String = String.Format("scale.{0}.{1:0000}-{2:00}-{3:00}.txt", GetAssemblyVersion(), Now.Year, Now.Month, Now.Day)
            ' The folder path ends in a backslash so the file name can be appended directly.
            Dim tmpLogDir As String = Environment.GetFolderPath(System.Environment.SpecialFolder.CommonApplicationData) & "\Fabrikam Retail\GarvoMex\"
            Dim LogFullPath As String = tmpLogDir & LogFileName

            ' Runs on every write, so the folder is created, with its permissions, on the first
            ' log call after it goes missing.
            CheckIfSettingsDirectoryExists(tmpLogDir)
            ' Appends (True) instead of overwriting, so one file collects all messages for that
            ' day and assembly version.
            My.Computer.FileSystem.WriteAllText(LogFullPath, String.Format("{0} --- {1} --- {2}{3}", Now.ToString, tmpLev.ToUpper, LogMessage, vbNewLine), True)
        Catch ex As Exception
            'lets not fail for logging 
        End Try
    End Sub
    ''' <summary>
    ''' Error severity: host Error method plus the local file.
    ''' </summary>
    Public Sub WriteErrorLog(ByVal logMsg As String)
        APP_Common.WriteLog(logMsg, POSLoggerSeverity.[Error])
    End Sub
    ''' <summary>
    ''' Unknown severity: local file only.
    ''' </summary>
    Public Sub WriteUnknownLog(ByVal logMsg As String)
        APP_Common.WriteLog(logMsg, POSLoggerSeverity.Unknown)
    End Sub
    ''' <summary>
    ''' Only when the DebugMode setting is true, appends an unrecognized scan to a separate file as
    ''' "&lt;PlainText&gt; &lt;character codes&gt;", keeping that file to at most 1000 lines;
    ''' failures go to the error log.
    ''' </summary>
    Public Sub WriteUnrecognizedLog(ByVal logMsg As String, ByVal PlainText As String)
        Try
            ' DebugMode is converted implicitly to Boolean; a value that cannot be converted
            ' throws and is logged by the handler below.
            If APP_Config.getAppSetting("DebugMode") AndAlso (Not String.IsNullOrEmpty(logMsg)) Then

                ' ------ write the scan out in ascii format
                Dim AsciiString As StringBuilder = New StringBuilder
                Dim sLen As Integer = Len(logMsg)
                ' Mid is 1-based, so the loop runs from 1 to the length; "2A" becomes
                ' "Chr(50)Chr(65)".
                For CharCount As Integer = 1 To sLen
                    AsciiString.Append("Chr(" & Asc(Mid(logMsg, CharCount, 1)) & ")")
                Next

                ' ---------- make sure we keep our file trimmed up to a max of 1000 items
                If My.Computer.FileSystem.FileExists(APP_Constants.UnrecognizedlogFile) Then
                    Dim AllEntries As New List(Of String)
                    Dim Counter As Integer = 0
                    Using sr As StreamReader = New StreamReader(APP_Constants.UnrecognizedlogFile)
                        Do While (sr.EndOfStream = False AndAlso Counter <> 1000)
                            ' Inserting at Counter, which equals the current count, appends the
                            ' line in file order.
                            AllEntries.Insert(Counter, sr.ReadLine)
                            Counter += 1
                        Loop
                        sr.Close()
                    End Using
                    ' With a full 1000 lines the oldest is dropped, leaving 999, so after the new
                    ' line is appended the file holds 1000.
                    If AllEntries.Count = 1000 Then AllEntries.RemoveAt(0)
                    ' The old file is deleted before the rewrite; until the writer below finishes,
                    ' the kept lines exist only in AllEntries.
                    My.Computer.FileSystem.DeleteFile(APP_Constants.UnrecognizedlogFile)
                    Using sw As StreamWriter = New StreamWriter(APP_Constants.UnrecognizedlogFile)
                        For Each ExistingEntry As String In AllEntries
                            sw.WriteLine(ExistingEntry.ToString)
                        Next
                        sw.Close()
                    End Using
                End If

                ' The new entry is appended after the trimmed history, so the newest line is
                ' always last.
                My.Computer.FileSystem.WriteAllText(APP_Constants.UnrecognizedlogFile, PlainText & " " & AsciiString.ToString & vbNewLine, True)
            End If
        Catch ex As Exception
            WriteErrorLog(Now.ToString & " --- APP_Common.WriteUnrecognizedLog() --- " & ex.Message)
        End Try

    End Sub
    ''' <summary>
    ''' Inserts one row into TransactionLog in the SQLite file named by the DBPath setting, opening
    ''' and closing a connection for this single statement; every value is passed as a parameter,
    ''' and failures are logged, not raised.
    ''' </summary>
    Public Sub LogTruckScaleLineItem(ByVal TxnListID As Long, ByVal DocumentNumber As String, ByVal dteRecorded As String, ByVal ItemName As String, ByVal TagNumber As String, ByVal WeightIn As Double, ByVal TimeIn As String, ByVal WeightOut As Double, ByVal TimeOut As String)
        Try

            ' DBPath is the file path used after "Data Source=".
            Dim DBPath = APP_Config.getAppSetting("DBPath")
            Dim dbConnection As New SQLite.SQLiteConnection With {
                .ConnectionString = "Data Source=" & DBPath
            }
            dbConnection.Open()

            ' --------------------- Record into table
            Dim cmd As SQLite.SQLiteCommand = dbConnection.CreateCommand
            ' Column and parameter names match one for one; times are stored as the text the
            ' caller passes and weights as Double.
            Dim SQLCommand As String = "INSERT INTO TransactionLog (TxnListID, DocumentNumber, DteRecorded, ItemName, TagNumber, WeightIn, TimeIn, WeightOut, TimeOut) VALUES (@TxnListID, @DocumentNumber, @DteRecorded, @ItemName, @TagNumber, @WeightIn, @TimeIn, @WeightOut, @TimeOut)"
            ' ---------------------------------------------------------------

            cmd.CommandType = CommandType.Text
            cmd.CommandText = SQLCommand
            cmd.Parameters.AddWithValue("@TxnListID", TxnListID)
            cmd.Parameters.AddWithValue("@DocumentNumber", DocumentNumber)
            cmd.Parameters.AddWithValue("@DteRecorded", dteRecorded)
            cmd.Parameters.AddWithValue("@ItemName", ItemName)
            cmd.Parameters.AddWithValue("@TagNumber", TagNumber)
            cmd.Parameters.AddWithValue("@WeightIn", WeightIn)
            cmd.Parameters.AddWithValue("@TimeIn", TimeIn)
            cmd.Parameters.AddWithValue("@WeightOut", WeightOut)
            cmd.Parameters.AddWithValue("@TimeOut", TimeOut)

            ' One row per call; nothing here prevents the same line being logged twice.
            cmd.ExecuteNonQuery()
            cmd.Dispose()
            dbConnection.Close()
            dbConnection.Dispose()
        Catch ex As Exception
            ' The log label names a different class and method than this one, so search for this
            ' text when tracing its messages.
            WriteErrorLog(" --- QBPOSAddon.EditReceiptState.LogTruckScaleLineItem() --- " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Records a new tare row for a truck and, when asked and a customer is known, links the truck
    ''' to that customer; returns True when both statements ran and False, after logging, on any
    ''' exception.
    ''' </summary>
    Public Function SaveTareToTruck(ByVal TareUID As Long, ByVal TareToSave As Double, ByVal CustomerListID As Long, ByVal UpdateCustomerListID As Boolean) As Boolean
        Try
            Dim sqlOUT As String
            Dim DBPath = APP_Config.getAppSetting("DBPath")

            Dim dbConnection As New SQLite.SQLiteConnection()
            dbConnection.ConnectionString = "Data Source=" & DBPath
            dbConnection.Open()
            Dim command As SQLite.SQLiteCommand = dbConnection.CreateCommand()

            ' Each save adds a row instead of updating one; FindTruckTare later reads the row with
            ' the greatest DteRecorded.
            sqlOUT = "INSERT INTO TruckTares (TrucksUID, TareValue, DteRecorded) VALUES (@TrucksUID, @TareValue, @DteRecorded)"
            command.CommandText = sqlOUT
            command.Parameters.AddWithValue("@TrucksUID", TareUID)
            command.Parameters.AddWithValue("@TareValue", TareToSave)
            ' FormatTextDate gives "yyyy-MM-dd HH:mm:ss" text, which sorts by time as plain text,
            ' so MAX(DteRecorded) finds the newest tare.
            command.Parameters.AddWithValue("@DteRecorded", APP_Common.FormatTextDate(Now, True))
            command.ExecuteNonQuery()

            ' --------- let check if we should update that customer ID
            If UpdateCustomerListID = True And CustomerListID <> 0 Then
                ' Trucks marked DontAttachToCustomer are not relinked; the UPDATE silently changes
                ' no rows for them.
                sqlOUT = "UPDATE Trucks SET CustomerListID = @CustomerListID WHERE UID = @UID AND DontAttachToCustomer = 0"
                command.CommandText = sqlOUT
                ' The command is reused, so the insert's parameters are cleared before the
                ' update's are added.
                command.Parameters.Clear()
                command.Parameters.AddWithValue("@UID", CStr(TareUID))
                command.Parameters.AddWithValue("@CustomerListID", CStr(CustomerListID))
                ' The insert above is already done and is not part of a transaction, so an update
                ' failure still leaves the new tare row while the method returns False.
                command.ExecuteNonQuery()
            End If

            command.Dispose()
            dbConnection.Close()
            dbConnection.Dispose()

            Return True
        Catch ex As Exception
            WriteErrorLog(Now.ToString & " --- QBPOSAddon.Common.SaveTareToTruck() --- " & ex.Message)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Reads the host window's placement and, when its position or show state differs from the
    ''' cached copy, refreshes the cached top, left, right, width, height and show command in
    ''' APP_Globals, which other code uses to place the add-on's windows.
    ''' </summary>
    Public Sub CapturePOS()

        Try
            ' This first read fills POSplacement so it can be compared with the cached values.
            WinAPI_Declares.GetWindowPlacement(APP_Globals.POShandle, APP_Globals.POSplacement)
            If APP_Globals.POSTop <> APP_Globals.POSplacement.rcNormalPosition.Top Or
                APP_Globals.POSLeft <> APP_Globals.POSplacement.rcNormalPosition.Left Or
                APP_Globals.POSRight <> APP_Globals.POSplacement.rcNormalPosition.Right Or
                APP_Globals.POSshwcmd <> APP_Globals.POSplacement.showCmd Then

                ' Length is set to the structure size before the second read; the Win32
                ' WINDOWPLACEMENT call expects this field to hold the structure size.
                APP_Globals.POSplacement.Length = Marshal.SizeOf(APP_Globals.POSplacement)
                WinAPI_Declares.GetWindowPlacement(APP_Globals.POShandle, APP_Globals.POSplacement)
                ' A show command of 1 means the window is shown in its normal, restored state, so
                ' its normal rectangle is the real position.
                If APP_Globals.POSplacement.showCmd = 1 Then
                    APP_Globals.POSTop = APP_Globals.POSplacement.rcNormalPosition.Top
                    APP_Globals.POSLeft = APP_Globals.POSplacement.rcNormalPosition.Left
                    APP_Globals.POSRight = APP_Globals.POSplacement.rcNormalPosition.Right
                    ' Example: left 100, right 900, top 50 and bottom 650 give a width of 800 and
                    ' a height of 600.
                    APP_Globals.POSwidth = APP_Globals.POSplacement.rcNormalPosition.Right - APP_Globals.POSplacement.rcNormalPosition.Left
                    APP_Globals.POSheight = APP_Globals.POSplacement.rcNormalPosition.Bottom - APP_Globals.POSplacement.rcNormalPosition.Top
                    APP_Globals.POSshwcmd = APP_Globals.POSplacement.showCmd
                Else
                    ' For any other show state, such as maximized or minimized, the primary
                    ' screen's working area from its top-left corner is cached instead.
                    APP_Globals.POSTop = 0
                    APP_Globals.POSLeft = 0
                    APP_Globals.POSRight = Windows.Forms.Screen.PrimaryScreen.WorkingArea.Width
                    APP_Globals.POSwidth = Windows.Forms.Screen.PrimaryScreen.WorkingArea.Width
                    APP_Globals.POSheight = Windows.Forms.Screen.PrimaryScreen.WorkingArea.Height
                    ' The show command is cached in both branches, so the next call only redoes
                    ' this work after the state or position changes again.
                    APP_Globals.POSshwcmd = APP_Globals.POSplacement.showCmd
                End If
            End If
        Catch ex As Exception
            WriteErrorLog(Now.ToString & " --- APP_Common.CapturePOS() --- " & ex.Message)
        End Try


    End Sub
    ''' <summary>
    ''' Reads one customer's extended data and returns the value of the field named by the
    ''' ScrapItemNumberField setting; ParseTruckBarcode splits it on commas into item numbers.
    ''' Without its own handler, errors reach the caller.
    ''' </summary>
    Public Function GetCustomerBulkItemItemList(ByVal inCustomerListID As Long, ByVal _service As IPOSService) As String
        Dim CustomerRequest As New StringBuilder
        Dim customerDoc As New XmlDocument
        Dim resultNodes As Xml.XmlNodeList
        Dim dataExtNodes As Xml.XmlNodeList
        Dim dataExtNode As XmlNode
        ' Returned unchanged, as an empty string, when the customer has no matching extended
        ' field.
        Dim ScrapList As String = String.Empty

        ' ------- query the customer
        CustomerRequest.Append("<?xml version=""1.0"" encoding=""UTF-8""?><?qbposxml version=""2.0""?>")
        CustomerRequest.Append("<QBPOSXML><QBPOSXMLMsgsRq onError = ""stopOnError"">")
        ' The requestID is a fixed number that is not checked against the response.
        CustomerRequest.AppendFormat("<CustomerQueryRq requestID=""{0}"">", 234523)
        ' OwnerID 0 selects which extended-data owner's fields the service returns.
        CustomerRequest.Append("<OwnerID>0</OwnerID>")
        CustomerRequest.AppendFormat("<ListID>{0}</ListID>", inCustomerListID)
        CustomerRequest.Append("<IncludeRetElement>CompanyName</IncludeRetElement>")
        CustomerRequest.Append("<IncludeRetElement>FullName</IncludeRetElement>")
        CustomerRequest.Append("<IncludeRetElement>ListID</IncludeRetElement>")
        CustomerRequest.Append("<IncludeRetElement>CustomerID</IncludeRetElement>")
        ' DataExtRet is requested so the scrap list field comes back with the customer.
        CustomerRequest.Append("<IncludeRetElement>DataExtRet</IncludeRetElement>")
        CustomerRequest.Append("</CustomerQueryRq>")
        CustomerRequest.Append("</QBPOSXMLMsgsRq>")
        CustomerRequest.Append("</QBPOSXML>")

        customerDoc.LoadXml(_service.ProcessQBPOSXMLRequest(CustomerRequest.ToString))
        ' Absolute XPath from the root; a response with a different structure gives an empty node
        ' list and an empty result.
        resultNodes = customerDoc.SelectNodes("//QBPOSXML/QBPOSXMLMsgsRs/CustomerQueryRs/CustomerRet")
        ' Every returned customer and every one of its extended fields is checked; when several
        ' match, the last one read wins.
        For Each tmpNode As XmlNode In resultNodes
            dataExtNodes = tmpNode.SelectNodes("DataExtRet")
            For Each dataExtNode In dataExtNodes
                ' The name match ignores case on both sides, but a DataExtRet without a
                ' DataExtName child throws a NullReferenceException that reaches the caller.
                If dataExtNode.SelectSingleNode("DataExtName").InnerText.ToLower = APP_Config.getAppSetting("ScrapItemNumberField").ToLower Then
                    ' A matching field with no DataExtValue node yields "0".
                    ScrapList = IsNullXML(dataExtNode.SelectSingleNode("DataExtValue"), "0")
                End If
            Next
        Next

        Return ScrapList
    End Function
    ''' <summary>
    ''' Looks up a truck by license plate together with its newest tare and returns a
    ''' StoredTareInfo; UID 0 means no truck was found.
    ''' </summary>
    Public Function FindTruckTare(ByVal TruckID As String) As StoredTareInfo
        Dim DBPath = APP_Config.getAppSetting("DBPath")
        Dim storedTareInfo As New StoredTareInfo
        Dim dbConnection As New SQLite.SQLiteConnection
        Dim getTrucksCmd As SQLite.SQLiteCommand = Nothing
        Dim reader As SQLite.SQLiteDataReader = Nothing
        Try
            ' Connection, command and reader are declared outside Try so the Finally block can
            ' release them on every path.
            dbConnection.ConnectionString = "Data Source=" & DBPath
            dbConnection.Open()

            '  Try to find the searched for text
            Dim sqlOUT As String
            ' MAX picks the newest tare row of each truck, and SQLite takes TareValue from that
            ' same row.
            sqlOUT = "SELECT Trucks.UID, Trucks.Name, Trucks.LicensePlate, Trucks.CustomerListID, Trucks.AllowAutoUpdate, TruckTares.TareValue, MAX(TruckTares.DteRecorded) AS DteRecorded FROM Trucks "
            ' LEFT JOIN keeps trucks that have no tare rows; for those, TareValue and DteRecorded
            ' come back NULL.
            sqlOUT &= "LEFT JOIN TruckTares "
            sqlOUT &= "ON Trucks.UID = TruckTares.TrucksUID "
            sqlOUT &= "WHERE Trucks.LicensePlate = @LicensePlate "
            ' Results are grouped per truck, so several trucks sharing one plate give several
            ' rows, ordered by tare date.
            sqlOUT &= "GROUP BY Trucks.UID ORDER BY TruckTares.DteRecorded, Trucks.LicensePlate COLLATE NOCASE"

            getTrucksCmd = dbConnection.CreateCommand()
            getTrucksCmd.CommandText = sqlOUT
            getTrucksCmd.Parameters.AddWithValue("@LicensePlate", TruckID)
            reader = getTrucksCmd.ExecuteReader()
            ' Cleared before reading, so a plate with no match returns UID 0 and empty strings.
            storedTareInfo.Clear()
            If reader.HasRows Then
                ' Every row is copied in turn, so with several rows the values of the last one are
                ' returned.
                Do While reader.Read
                    ' Item returns Object and is converted implicitly to each property's type.
                    storedTareInfo.UID = reader.Item("UID")
                    storedTareInfo.UniqueLookUp = reader.Item("LicensePlate")
                    ' For a truck without a tare the NULL value cannot be converted and throws
                    ' here, after UID and UniqueLookUp were set, so the caller still receives a
                    ' nonzero UID with the remaining fields at their cleared values.
                    storedTareInfo.TareValue = reader.Item("TareValue")
                    storedTareInfo.TareRecordedDate = reader.Item("DteRecorded")
                    storedTareInfo.TareDescription = reader.Item("Name")
                    storedTareInfo.CustomerListID = reader.Item("CustomerListID")
                    ' The database keeps AllowAutoUpdate as an integer, with 1 meaning True.
                    If reader.Item("AllowAutoUpdate") = 1 Then
                        storedTareInfo.AllowAutoUpdate = True
                    Else
                        storedTareInfo.AllowAutoUpdate = False
                    End If
                Loop
            End If
            reader.Close()
            getTrucksCmd.Dispose()
            dbConnection.Close()
        Catch ex As Exception
            ' The log label names a form's Load method, not this function.
            WriteErrorLog(Now.ToString & " --- frmPromptTare.Load() --- " & ex.Message)
        Finally
            ' Released on the error path too, for example a truck with no tare (NULL).
            If reader IsNot Nothing Then reader.Close()
            If getTrucksCmd IsNot Nothing Then getTrucksCmd.Dispose()
            dbConnection.Dispose()
        End Try

        Try

            ' Returns whatever was filled, including partial values after an error in the loop.
            Return storedTareInfo

        Catch ex As Exception
            storedTareInfo.Clear()
            Return storedTareInfo
        End Try

    End Function
    ''' <summary>
    ''' Chooses the per-base-unit price for a quantity from an item's base unit and up to three
    ''' larger units: the quantity climbs levels while it reaches their size, and an exact match
    ''' triggers the QtyDiscAction choice. The price comes back as text, and any failure returns 0.
    ''' </summary>
    Public Function priceFromQuantity(rProc As IPOSService, qty As Decimal, itemListID As String) As String

        Try
            Dim baseUnit As New UnitOfMeasure
            Dim unitOne As New UnitOfMeasure
            Dim unitTwo As New UnitOfMeasure
            Dim unitThree As New UnitOfMeasure

            ' initialize our XML document
            myXML = New XmlDocument
            myRequest = New StringBuilder
            myRequest.Append("<?xml version=""1.0"" encoding=""UTF-8""?><?qbposxml version=""3.0""?>")
            myRequest.Append("<QBPOSXML><QBPOSXMLMsgsRq onError=""stopOnError"">")
            myRequest.Append("<ItemInventoryQueryRq requestID=""1234"">")
            myRequest.AppendFormat("<ListID>{0}</ListID>", itemListID)
            myRequest.Append("<IncludeRetElement>UnitOfMeasure</IncludeRetElement>")
            myRequest.Append("<IncludeRetElement>NumberOfBaseUnits</IncludeRetElement>")
            myRequest.Append("<IncludeRetElement>Price1</IncludeRetElement>")
            myRequest.Append("</ItemInventoryQueryRq>")
            myRequest.Append("</QBPOSXMLMsgsRq></QBPOSXML>")

            ' The response is parsed into the shared myXML document, which this method later
            ' clears.
            myXML.LoadXml(rProc.ProcessQBPOSXMLRequest(myRequest.ToString))


            ' GetElementsByTagName searches the whole response, so Item(0) is the first Price1 in
            ' document order, taken as the base unit's price.
            If Not myXML.GetElementsByTagName("Price1").Item(0) Is Nothing Then
                baseUnit.Price = CDec(myXML.GetElementsByTagName("Price1").Item(0).InnerText)
            End If
            ' Finding a UnitOfMeasure element is what marks the base unit as present; without it
            ' the level logic below is skipped.
            If Not myXML.GetElementsByTagName("UnitOfMeasure").Item(0) Is Nothing Then
                baseUnit.Name = myXML.GetElementsByTagName("UnitOfMeasure").Item(0).InnerText
                ' The base unit is one base unit by definition.
                baseUnit.NumberOfBaseUnits = 1
            End If

            If baseUnit.NumberOfBaseUnits > 0 Then
                ' the base number of units should never be anything but one - but just in case, we're going to consider it as a factor going forward.

                ' look at unit level 1
                If Not (myXML.GetElementsByTagName("UnitOfMeasure1").Item(0) Is Nothing) AndAlso Not (myXML.GetElementsByTagName("UnitOfMeasure1").Item(0)("UnitOfMeasure") Is Nothing) Then
                    unitOne.Name = myXML.GetElementsByTagName("UnitOfMeasure1").Item(0)("UnitOfMeasure").InnerText
                    unitOne.NumberOfBaseUnits = CDec(myXML.GetElementsByTagName("UnitOfMeasure1").Item(0)("NumberOfBaseUnits").InnerText)
                    ' Example: Price1 400 for a 50-unit level gives a unit price of 8 per base
                    ' unit; a NumberOfBaseUnits of 0 divides by zero and the handler returns 0.
                    unitOne.Price = CDec(myXML.GetElementsByTagName("UnitOfMeasure1").Item(0)("Price1").InnerText) / unitOne.NumberOfBaseUnits
                End If

                ' look at unit level 2
                If Not (myXML.GetElementsByTagName("UnitOfMeasure2").Item(0) Is Nothing) AndAlso Not (myXML.GetElementsByTagName("UnitOfMeasure2").Item(0)("UnitOfMeasure") Is Nothing) Then
                    unitTwo.Name = myXML.GetElementsByTagName("UnitOfMeasure2").Item(0)("UnitOfMeasure").InnerText
                    unitTwo.NumberOfBaseUnits = CDec(myXML.GetElementsByTagName("UnitOfMeasure2").Item(0)("NumberOfBaseUnits").InnerText)
                    unitTwo.Price = CDec(myXML.GetElementsByTagName("UnitOfMeasure2").Item(0)("Price1").InnerText) / unitTwo.NumberOfBaseUnits
                End If

                ' look at unit level 3
                If Not (myXML.GetElementsByTagName("UnitOfMeasure3").Item(0) Is Nothing) AndAlso Not (myXML.GetElementsByTagName("UnitOfMeasure3").Item(0)("UnitOfMeasure") Is Nothing) Then
                    unitThree.Name = myXML.GetElementsByTagName("UnitOfMeasure3").Item(0)("UnitOfMeasure").InnerText
                    unitThree.NumberOfBaseUnits = CDec(myXML.GetElementsByTagName("UnitOfMeasure3").Item(0)("NumberOfBaseUnits").InnerText)
                    unitThree.Price = CDec(myXML.GetElementsByTagName("UnitOfMeasure3").Item(0)("Price1").InnerText) / unitThree.NumberOfBaseUnits
                End If

                ' let free our copy of the xml doc
                myXML = Nothing

                ' now, lets determine which price to sell it at
                If unitOne.NumberOfBaseUnits > 0 AndAlso qty >= unitOne.NumberOfBaseUnits Then
                    'See if quantity matches NumberOfBaseUnits
                    If FormatNumber(qty, 2).Equals(FormatNumber(unitOne.NumberOfBaseUnits, 2)) Then
                        'Prompt for which price to use.
                        Select Case APP_Config.getAppSetting("QtyDiscAction")
                            ' Upper takes the larger unit's per-unit price at the exact size;
                            ' Lower keeps the smaller unit's price; any other setting asks the
                            ' cashier.
                            Case "Upper"
                                Return unitOne.Price
                            Case "Lower"
                                Return baseUnit.Price
                            Case Else
                                ' Format arguments are the quantity, the smaller and larger unit
                                ' names, their two prices as currency and the base unit name; Yes
                                ' selects the larger unit's price.
                                If MsgBox(String.Format(APP_Constants.QtyDiscPrompt_Msg, qty, baseUnit.Name, unitOne.Name, FormatCurrency(baseUnit.Price), FormatCurrency(unitOne.Price), baseUnit.Name), vbYesNo, APP_Constants.QtyDiscPrompt_Title) = vbYes Then
                                    Return unitOne.Price
                                Else
                                    Return baseUnit.Price
                                End If

                        End Select
                    Else
                        'quantity is greater than NumberOfBaseUnits so go to next unit
                        If unitTwo.NumberOfBaseUnits > 0 AndAlso qty >= unitTwo.NumberOfBaseUnits Then
                            'See if quantity matches NumberOfBaseUnits
                            If FormatNumber(qty, 2).Equals(FormatNumber(unitTwo.NumberOfBaseUnits, 2)) Then
                                'Prompt for which price to use.
                                Select Case APP_Config.getAppSetting("QtyDiscAction")
                                    Case "Upper"
                                        Return unitTwo.Price
                                    Case "Lower"
                                        Return unitOne.Price
                                    Case Else
                                        If MsgBox(String.Format(APP_Constants.QtyDiscPrompt_Msg, qty, unitOne.Name, unitTwo.Name, FormatCurrency(unitOne.Price), FormatCurrency(unitTwo.Price), baseUnit.Name), vbYesNo, APP_Constants.QtyDiscPrompt_Title) = vbYes Then
                                            Return unitTwo.Price
                                        Else
                                            Return unitOne.Price
                                        End If

                                End Select
                            Else
                                'quantity is greater than NumberOfBaseUnits so go to next unit
                                If unitThree.NumberOfBaseUnits > 0 AndAlso qty >= unitThree.NumberOfBaseUnits Then
                                    'See if quantity matches NumberOfBaseUnits
                                    If FormatNumber(qty, 2).Equals(FormatNumber(unitThree.NumberOfBaseUnits, 2)) Then
                                        'Prompt for which price to use.
                                        Select Case APP_Config.getAppSetting("QtyDiscAction")
                                            Case "Upper"
                                                Return unitThree.Price
                                            Case "Lower"
                                                Return unitTwo.Price
                                            Case Else
                                                ' Only this third-level prompt adds vbSystemModal,
                                                ' so it stays above other applications' windows,
                                                ' unlike the first two.
                                                If MsgBox(String.Format(APP_Constants.QtyDiscPrompt_Msg, qty, unitTwo.Name, unitThree.Name, FormatCurrency(unitTwo.Price), FormatCurrency(unitThree.Price), baseUnit.Name), vbYesNo + vbSystemModal, APP_Constants.QtyDiscPrompt_Title) = vbYes Then
                                                    Return unitThree.Price
                                                Else
                                                    Return unitTwo.Price
                                                End If

                                        End Select
                                    Else
                                        ' quantity is greater than NumberOfBaseUnits so go to next unit
                                        ' third level wasnt greater than, so return third level itmes price
                                        Return unitThree.Price
                                    End If
                                Else
                                    ' second levels price was greater than the third level
                                    ' or third level might be zero
                                    Return unitTwo.Price
                                End If
                            End If

                        Else
                            ' first check to see if others is zero
                            Return unitOne.Price
                        End If
                    End If
                Else
                    ' base price is higher than others
                    Return baseUnit.Price
                End If
            Else
                'Should have a value in base unit

            End If

            ' let free our copy of the xml doc
            myXML = Nothing
            ' Reached only when no base UnitOfMeasure was found, in which case the base price read
            ' from Price1, or 0, is returned.
            Return baseUnit.Price
        Catch ex As Exception
            WriteErrorLog(Now.ToString & " --- APP_Common.priceFromQuantity() --- " & ex.Message)
            ' The Decimal zero is converted to text by the String return type.
            Return 0D
        End Try

    End Function
    ''' <summary>
    ''' Builds "yyyy-MM-dd HH:mm:ss" text with a 24-hour clock, used as DteRecorded so tare rows
    ''' sort by time as text; the time part is included in every result.
    ''' </summary>
    Public Function FormatTextDate(ByVal incoming As Date, ByVal IncludeTime As Boolean) As String
        Dim textDate As String
        Dim tmpYear As String
        Dim tmpMonth As String
        Dim tmpDay As String
        Dim tmpHour As String
        Dim tmpMin As String
        Dim tmpSec As String

        ' The integer parts are converted to strings here so DoubleDigit can check their length.
        tmpYear = incoming.Year
        tmpMonth = incoming.Month
        tmpDay = incoming.Day
        tmpHour = incoming.Hour
        tmpMin = incoming.Minute
        tmpSec = incoming.Second

        ' Example: month 3, day 7, hour 9, minute 5 and second 3 give "-03-07 09:05:03" after the
        ' year.
        textDate = tmpYear & "-" & DoubleDigit(tmpMonth) & "-" & DoubleDigit(tmpDay) & " " & DoubleDigit(tmpHour) & ":" & DoubleDigit(tmpMin) & ":" & DoubleDigit(tmpSec)

        Return textDate
    End Function
    ''' <summary>
    ''' Pads a one-character string to two with a leading zero: "5" becomes "05", "12" is returned
    ''' unchanged and an empty string becomes "00".
    ''' </summary>
    Private Function DoubleDigit(ByVal incoming As String) As String
        If incoming.Length > 1 Then
            Return incoming
        Else
            Return incoming.PadLeft(2, "0")
        End If
    End Function
    ''' <summary>
    ''' Treats both Nothing and DBNull.Value as missing and returns ValueWhenNull for them,
    ''' otherwise the value as it is.
    ''' </summary>
    Public Function IsNull(ByVal Value As Object, ByVal ValueWhenNull As Object)
        If Value Is Nothing Then
            Return ValueWhenNull
        ElseIf Value Is DBNull.Value Then
            Return ValueWhenNull
        Else
            Return Value
        End If
    End Function
    ''' <summary>
    ''' Fetches the full customer record for a ListID and returns its CustomerID text;
    ''' ParseTruckBarcode passes this to the receipt. Any failure, including a missing element,
    ''' yields an empty string without a log entry.
    ''' </summary>
    Public Function LookupCustomerIDFromSID(ByRef _service As IPOSService, CustomerListID As Long) As String
        Try
            ' initialize our XML document
            myXML = New XmlDocument
            myRequest = New StringBuilder
            myRequest.Append("<?xml version=""1.0"" encoding=""UTF-8""?><?qbposxml version=""3.0""?>")
            myRequest.Append("<QBPOSXML><QBPOSXMLMsgsRq onError=""stopOnError"">")
            myRequest.Append("<CustomerQueryRq requestID=""1234"">")
            myRequest.AppendFormat("<ListID>{0}</ListID>", CustomerListID)
            myRequest.Append("</CustomerQueryRq>")
            myRequest.Append("</QBPOSXMLMsgsRq></QBPOSXML>")

            ' No IncludeRetElement is sent, so the service returns the whole customer record.
            myXML.LoadXml(_service.ProcessQBPOSXMLRequest(myRequest.ToString))

            ' The first CustomerID element in document order is taken as the customer's own id.
            If Not myXML.GetElementsByTagName("CustomerID").Item(0) Is Nothing Then
                Return myXML.GetElementsByTagName("CustomerID").Item(0).InnerText
            Else
                Return String.Empty
            End If

        Catch ex As Exception
            Return String.Empty
        End Try
    End Function
#End Region

#Region " Private Functions "
    ''' <summary>
    ''' Asks the company settings whether units of measure are in use and returns True only when
    ''' IsUsingUnitsOfMeasure is exactly "1"; any other value, a missing element or an error gives
    ''' False.
    ''' </summary>
    Private Function determineUoMuse(rProc As IPOSService) As Boolean
        Try
            ' initialize our XML document
            myXML = New XmlDocument
            myRequest = New StringBuilder
            myRequest.Append("<?xml version=""1.0"" encoding=""UTF-8""?><?qbposxml version=""3.0""?>")
            myRequest.Append("<QBPOSXML><QBPOSXMLMsgsRq onError=""stopOnError"">")
            myRequest.Append("<CompanyQueryRq requestID=""1234"">")
            myRequest.Append("</CompanyQueryRq>")
            myRequest.Append("</QBPOSXMLMsgsRq></QBPOSXML>")

            ' The raw text is kept instead of being loaded at once, so a non-XML error reply can
            ' be recognized before parsing.
            Dim retXML = rProc.ProcessQBPOSXMLRequest(myRequest.ToString)

            'qbpos bug, some versions will throw an access violation error when grabbing the company details with uom data. protect ourselves from this
            If retXML.Length > 26 AndAlso retXML.Substring(0, 27) = "Access violation at address" Then
                determineUoMuse = False
                ' The user is told through the host's message box, and the rest of the add-on
                ' treats units of measure as unused.
                rProc.ShowMessage("There is some compatibility issues with your current version of QBPOS and Ability Scale, Some features may not work correctly. Make sure you have the latest updates from Fabrikam Retail and your QBPOS Software.")
            Else
                myXML.LoadXml(retXML)

                If Not myXML.GetElementsByTagName("IsUsingUnitsOfMeasure").Item(0) Is Nothing Then
                    ' The comparison is exact text, so "true" or " 1" would count as not in use.
                    If myXML.GetElementsByTagName("IsUsingUnitsOfMeasure").Item(0).InnerText = "1" Then
                        determineUoMuse = True
                    Else
                        determineUoMuse = False
                    End If
                Else
                    determineUoMuse = False
                End If
            End If
        Catch ex As Exception
            ' After logging, the function returns its default value of False, because no value was
            ' assigned.
            WriteErrorLog(Now.ToString & " --- APP_Common.determineUOMuse() --- " & ex.Message)
        End Try
    End Function
#End Region

#Region " Global Variables "

    ''' <summary>
    ''' Reads truck data back from a line description: for each label it takes the text after the
    ''' first occurrence up to the next line feed or the end of the string. Labels that are absent
    ''' leave their property as Nothing, and OriginalString keeps the whole input.
    ''' </summary>
    Public Function ParseScaleFieldsFromItemDescription(ByVal ItemDesc As String) As ScaleFields
        Dim returnValues As New ScaleFields
        Dim tmpStartPos As Integer
        Dim tmpEndPos As Integer

        ' Get TruckID (from the description) - THIS IS WHERE SCALE/TRUCK INFORMATION IS KEPT!!!
        If Not (ItemDesc Is Nothing) Then
            If ItemDesc.Contains("Truck ID: ") = True Then
                ' InStr is 1-based, so the start is the label's position plus its length: in
                ' "Truck ID: T7" followed by a line feed, the label is at 1, the value starts at
                ' 11 and the line feed is at 13, giving Mid(11, 2) = "T7".
                tmpStartPos = InStr(ItemDesc, "Truck ID: ") + Len("Truck ID: ")
                tmpEndPos = InStr(tmpStartPos, ItemDesc, vbLf)
                ' InStr returns 0 when no line feed follows, and then the value runs to the end of
                ' the description.
                If tmpEndPos = 0 Then
                    returnValues.TruckID = Mid(ItemDesc, tmpStartPos)
                Else
                    returnValues.TruckID = Mid(ItemDesc, tmpStartPos, tmpEndPos - tmpStartPos)
                End If
            End If
        End If
        ' A Nothing TruckID compares equal to String.Empty in Visual Basic, so the Truck Desc
        ' fallback is tried whenever no Truck ID label was found.
        If returnValues.TruckID = String.Empty Then
            'Try Truck Desc: 
            If Not (ItemDesc Is Nothing) Then
                If ItemDesc.Contains("Truck Desc: ") = True Then
                    ' "Truck Desc: " is 12 characters, so the value starts 12 positions after the
                    ' label.
                    tmpStartPos = InStr(ItemDesc, "Truck Desc: ") + Len("Truck Desc: ")
                    tmpEndPos = InStr(tmpStartPos, ItemDesc, vbLf)
                    If tmpEndPos = 0 Then
                        returnValues.TruckID = Mid(ItemDesc, tmpStartPos)
                    Else
                        returnValues.TruckID = Mid(ItemDesc, tmpStartPos, tmpEndPos - tmpStartPos)
                    End If
                End If
            End If
        End If

        ' Get Time IN (from the description) - THIS IS WHERE SCALE/TRUCK INFORMATION IS KEPT!!!
        If Not (ItemDesc Is Nothing) Then
            If ItemDesc.Contains("Time In: ") = True Then
                ' Only the first "Time In: " occurrence is used; a later duplicate line is
                ' ignored.
                tmpStartPos = InStr(ItemDesc, "Time In: ") + Len("Time In: ")
                tmpEndPos = InStr(tmpStartPos, ItemDesc, vbLf)
                If tmpEndPos = 0 Then
                    returnValues.TimeIn = Mid(ItemDesc, tmpStartPos)
                Else
                    returnValues.TimeIn = Mid(ItemDesc, tmpStartPos, tmpEndPos - tmpStartPos)
                End If
            End If
        End If

        ' Get Time OUT (from the description) - THIS IS WHERE SCALE/TRUCK INFORMATION IS KEPT!!!
        If Not (ItemDesc Is Nothing) Then
            If ItemDesc.Contains("Time Out: ") = True Then
                tmpStartPos = InStr(ItemDesc, "Time Out: ") + Len("Time Out: ")
                tmpEndPos = InStr(tmpStartPos, ItemDesc, vbLf)
                If tmpEndPos = 0 Then
                    returnValues.TimeOut = Mid(ItemDesc, tmpStartPos)
                Else
                    returnValues.TimeOut = Mid(ItemDesc, tmpStartPos, tmpEndPos - tmpStartPos)
                End If
            End If
        End If

        ' Get Weight IN (from the description) - THIS IS WHERE SCALE/TRUCK INFORMATION IS KEPT!!!
        If Not (ItemDesc Is Nothing) Then
            If ItemDesc.Contains("Weight In: ") = True Then
                ' Weights stay as text here; ScaleFields.NetWeight converts them when needed.
                tmpStartPos = InStr(ItemDesc, "Weight In: ") + Len("Weight In: ")
                tmpEndPos = InStr(tmpStartPos, ItemDesc, vbLf)
                If tmpEndPos = 0 Then
                    returnValues.WeightIn = Mid(ItemDesc, tmpStartPos)
                Else
                    returnValues.WeightIn = Mid(ItemDesc, tmpStartPos, tmpEndPos - tmpStartPos)
                End If
            End If
        End If

        ' Get Weight OUT (from the description) - THIS IS WHERE SCALE/TRUCK INFORMATION IS KEPT!!!
        If Not (ItemDesc Is Nothing) Then
            If ItemDesc.Contains("Weight Out: ") = True Then
                tmpStartPos = InStr(ItemDesc, "Weight Out: ") + Len("Weight Out: ")
                tmpEndPos = InStr(tmpStartPos, ItemDesc, vbLf)
                If tmpEndPos = 0 Then
                    returnValues.WeightOut = Mid(ItemDesc, tmpStartPos)
                Else
                    returnValues.WeightOut = Mid(ItemDesc, tmpStartPos, tmpEndPos - tmpStartPos)
                End If
            End If
        End If

        ' ------- let make it so that we can support the origin and the destination now
        If Not (ItemDesc Is Nothing) Then
            ' Origin and Destination are optional lines that FormatTruckScaleLineItemDesc writes
            ' back only when non-empty.
            If ItemDesc.Contains("Origin: ") = True Then
                tmpStartPos = InStr(ItemDesc, "Origin: ") + Len("Origin: ")
                tmpEndPos = InStr(tmpStartPos, ItemDesc, vbLf)
                If tmpEndPos = 0 Then
                    returnValues.Origin = Mid(ItemDesc, tmpStartPos)
                Else
                    returnValues.Origin = Mid(ItemDesc, tmpStartPos, tmpEndPos - tmpStartPos)
                End If
            End If
        End If
        If Not (ItemDesc Is Nothing) Then
            If ItemDesc.Contains("Destination: ") = True Then
                tmpStartPos = InStr(ItemDesc, "Destination: ") + Len("Destination: ")
                tmpEndPos = InStr(tmpStartPos, ItemDesc, vbLf)
                If tmpEndPos = 0 Then
                    returnValues.Destination = Mid(ItemDesc, tmpStartPos)
                Else
                    returnValues.Destination = Mid(ItemDesc, tmpStartPos, tmpEndPos - tmpStartPos)
                End If
            End If
        End If
        ' Kept whole so FormatTruckScaleLineItemDesc can reuse it for the short "GW/T" description
        ' form.
        returnValues.OriginalString = ItemDesc

        Return returnValues

    End Function

    ''' <summary>
    ''' Reads a stable weight from the scale and stores it as the in or out weight of the selected
    ''' receipt line, then rewrites that line's Desc2 and sets its Qty to the net weight in the
    ''' item's base unit; a weight of 0 or less does nothing.
    ''' </summary>
    Public Sub WeighTruckItem(ByRef _service As IPOSService, ByVal WeighInOut As String)

        Try

            Dim appliedTare As New StoredTareInfo
            ' The timeout setting is converted with CInt and passed with True, so the read waits
            ' up to that limit for the scale's stable weight.
            Dim ScaleWeight As Decimal = ScaleManagment.ReadSharedScaleWeight(True, CInt(APP_Config.getAppSetting("StableWeightTimeout")))

            ' A zero or negative reading ends the method silently, without a message.
            If ScaleWeight > 0 Then
                ' Truck weighing is available only when AllowScrapFunctions is true; otherwise the
                ' host shows a message.
                If CBool(APP_Config.getAppSetting("AllowScrapFunctions")) = True Then 'Make sure the AllowScrapFunctions is True in the config file

                    ' first, check to make sure there is an item selected
                    Dim tmpPOSDoc As IPOSDocumentItems = APP_Globals.CachedReceiptEntity
                    If IsNothing(tmpPOSDoc.SelectedItem) = False Then
                        ' The current Desc2 is parsed so weights and times recorded earlier for
                        ' this line are kept.
                        Dim ScaleFields As ScaleFields = ParseScaleFieldsFromItemDescription(tmpPOSDoc.SelectedItem.GetFieldValue(Of String)("Desc2"))
                        appliedTare.UniqueLookUp = ScaleFields.TruckID


                        ' ----- make sure we have a truck ID at this point
                        If ScaleFields.TruckID = String.Empty Then
                            ' Asks the user for a truck name when the description has none;
                            ' whatever is entered, even empty, becomes the TruckID.
                            Dim NewTruckName As New frmWeightPrompt("Enter a Short Truck Description.", "No Truck Selected", False)
                            NewTruckName.ShowDialog()
                            ScaleFields.TruckID = NewTruckName.UserResponse
                            NewTruckName.Close()
                        End If


                        ' Only the exact text "In" records an in-weight; any other value records
                        ' the out-weight.
                        If WeighInOut = "In" Then
                            ScaleFields.WeightIn = ScaleWeight
                            ' Date and time use the current culture's short formats, so the stored
                            ' text depends on regional settings.
                            ScaleFields.TimeIn = Now.ToShortDateString & " " & Now.ToShortTimeString
                        Else
                            ScaleFields.WeightOut = ScaleWeight
                            ScaleFields.TimeOut = Now.ToShortDateString & " " & Now.ToShortTimeString
                        End If

                        ' The item's SID is used as the ListID for the unit-of-measure query, and
                        ' that unit decides how the net weight is converted.
                        Dim ItemBaseUnitOfMeasure As String = GetItemUoM(_service, tmpPOSDoc.SelectedItem.GetFieldValue(Of Int64)("ItemSID"))
                        ' Example: an earlier out-weight of 18000 and an in-weight of 52000 give a
                        ' net of 34000, and with the ton unit the description shows 17 and Qty
                        ' becomes 17.
                        tmpPOSDoc.SelectedItem.SetFieldValue(Of String)("Desc2", APP_Common.FormatTruckScaleLineItemDesc(ScaleFields, ItemBaseUnitOfMeasure))
                        ' ConvertedQty is the class's default property, called here with the base
                        ' unit name.
                        tmpPOSDoc.SelectedItem.SetFieldValue(Of Double)("Qty", ScaleFields.ConvertedQty(ItemBaseUnitOfMeasure))

                    End If

                Else
                    _service.ShowMessage("Ability Scale doesnt seem to be configured to use truck functions at this time, Please contact Fabrikam Retail")
                End If
            End If
        Catch ex As Exception
            WriteErrorLog(Now.ToString & " --- APP_Common.WeighTruckItem() --- " & ex.Message)
        End Try

    End Sub
    ''' <summary>
    ''' Builds the Desc2 text that ParseScaleFieldsFromItemDescription reads back, converting the
    ''' net weight by dividing by 2000 for the TonUOM unit or 2204.6226218 for the MetricTonUOM
    ''' unit; the text always ends with the " *W" marker.
    ''' </summary>
    Public Function FormatTruckScaleLineItemDesc(ByVal instScaleFields As ScaleFields, ByVal ItemBaseUnitOfMeasure As String, Optional ByVal RecordTareInDesc As Boolean = True, Optional ByVal DetailedTareInDesc As Boolean = True) As String
        Try
            Dim tmpBuilder As New StringBuilder
            Dim qtyInBaseUoM As Double
            ' The unit name is lower-cased but the setting values are compared as stored, so they
            ' match only when written in lower case.
            Select Case ItemBaseUnitOfMeasure.ToLower
                Case APP_Config.getAppSetting("TonUOM")
                    ' Example: a net weight of 34000 gives 17 for the ton unit.
                    qtyInBaseUoM = instScaleFields.NetWeight / 2000
                Case APP_Config.getAppSetting("MetricTonUOM")
                    qtyInBaseUoM = instScaleFields.NetWeight / 2204.6226218
                Case Else
                    qtyInBaseUoM = instScaleFields.NetWeight
            End Select
            ' Rounded to five decimals; zero is left as it is.
            If qtyInBaseUoM <> 0 Then qtyInBaseUoM = Math.Round(qtyInBaseUoM, 5)

            If RecordTareInDesc = True Then
                If DetailedTareInDesc Then
                    ' For ton units the line shows both pounds and the converted amount, for
                    ' example "Net Weight: 34000 lbs. / 17 ton".
                    If ItemBaseUnitOfMeasure.ToLower = APP_Config.getAppSetting("TonUOM") Or ItemBaseUnitOfMeasure.ToLower = APP_Config.getAppSetting("MetricTonUOM") Then

                        ' Format slot 0 is the line break, and slots 1 to 8 fill the labels in the
                        ' order the parser expects, each field on its own line.
                        tmpBuilder.AppendFormat("Truck ID: {1}{0}Time In: {2}{0}Weight In: {3}{0}Time Out: {4}{0}Weight Out: {5}{0}Net Weight: {8} lbs. / {6} {7}", vbNewLine, instScaleFields.TruckID, instScaleFields.TimeIn, instScaleFields.WeightIn, instScaleFields.TimeOut, instScaleFields.WeightOut, qtyInBaseUoM, ItemBaseUnitOfMeasure, instScaleFields.NetWeight)
                    Else
                        tmpBuilder.AppendFormat("Truck ID: {1}{0}Time In: {2}{0}Weight In: {3}{0}Time Out: {4}{0}Weight Out: {5}{0}Net Weight: {6} {7}", vbNewLine, instScaleFields.TruckID, instScaleFields.TimeIn, instScaleFields.WeightIn, instScaleFields.TimeOut, instScaleFields.WeightOut, instScaleFields.NetWeight, ItemBaseUnitOfMeasure)
                    End If
                Else
                    ' The short form keeps the original description and appends the gross (in) and
                    ' out weights as GW and T.
                    tmpBuilder.AppendFormat("{0} GW: {1} T: {2} *W", instScaleFields.OriginalString, instScaleFields.WeightIn, instScaleFields.WeightOut)
                End If
            End If
            ' A Nothing Origin compares equal to String.Empty, so only a real value adds the line.
            If instScaleFields.Origin <> String.Empty Then tmpBuilder.AppendFormat("{0}Origin: {1}", vbNewLine, instScaleFields.Origin)
            If instScaleFields.Destination <> String.Empty Then tmpBuilder.AppendFormat("{0}Destination: {1}", vbNewLine, instScaleFields.Destination)

            ' An empty builder means no tare block and no origin or destination was written, so
            ' the original text is kept and only the marker is added.
            If tmpBuilder.Length = 0 Then
                tmpBuilder.AppendFormat("{0} *W", instScaleFields.OriginalString)
            Else
                ' Otherwise the marker goes on its own line after the fields.
                tmpBuilder.AppendFormat("{0} *W", vbNewLine)
            End If


            Return tmpBuilder.ToString

        Catch ex As Exception
            WriteErrorLog(Now.ToString & " --- APP_Common.FormatTruckScaleLineItemDesc() --- " & ex.Message)
            ' After logging, a new plain exception is raised, so callers receive no message from
            ' the original error.
            Throw New Exception
        End Try

    End Function
    ''' <summary>
    ''' Parse a Truck barcode scan and add the appropriate line items
    ''' </summary>
    ''' <param name="scan">Barcode scan</param>
    ''' <returns>True if the truck was found, False otherwise</returns>
    Public Function ParseTruckBarcode(ByVal scan As String, ByRef _service As IPOSService, ByVal CustomerFieldName As String, ByVal CommentsFieldName As String)
        ' Stays 0 when the truck has no customer, which selects the message branch below.
        Dim CustListID As Long = 0
        Dim ScaleWeight As Decimal
        ' The first character of the scan is dropped and the rest is the license plate looked up;
        ' scan "T1234" searches for "1234".
        Dim TruckID As String = Mid(scan, 2)
        ' lets find our tare value for this truck
        gPromptedTareValue = FindTruckTare(TruckID)
        CustListID = gPromptedTareValue.CustomerListID

        ' An unknown truck returns False, so the caller can treat the scan as something else; a
        ' found truck returns True whatever happens afterwards.
        If gPromptedTareValue.UID <> 0 Then 'Make sure the truck was found

            ParseTruckBarcode = True 'Truck ID found, so stop processing.

            If CustListID = 0 Then 'Make sure the truck is attached to a customer
                _service.ShowMessage("The Truck you have scanned isn't tied to a Customer yet or doesnt exist, use the truck with a customer first before using the scan.")
            Else
                ' The customer's own id, not its ListID, is what is passed to AddItem below.
                Dim CustomerID As String = LookupCustomerIDFromSID(_service, CustListID)
                ' ------------ wait here for up to 30 seconds for our last item in the list to appear
                ' ------------ This is just doing extra to prevent an error from seemingly random times when a truck item
                ' ------------- is added after the customer item is added

                '********************************************** Changes to prevent a bulk item from being failed to be added
                ' do we have a document? If not, theres nothing to do
                Dim cacheAttachedCustomerListID As Long = 0
                ' Without a cached receipt, the customer is not added and no wait happens.
                If APP_Globals.CachedReceiptEntity Is Nothing = False Then
                    ' Reads the customer currently attached to the receipt; if it already equals
                    ' the truck's customer, the wait loop below ends at once.
                    cacheAttachedCustomerListID = APP_Globals.CachedReceiptEntity.GetFieldValue(Of Int64)(CustomerFieldName)
                    Dim CustomerItem As IPOSDocumentItems = APP_Globals.CachedReceiptEntity
                    ' The customer id is handed to the receipt's AddItem, and the host attaches
                    ' the customer asynchronously, which is why the loop below waits.
                    CustomerItem.AddItem(CustomerID)
                    ' Hold Execution here

                    Dim StartTime As DateTime = Now
                    Dim trackingTime As DateTime = Now
                    Dim trackingTicks As Long = 0
                    ' Keeps messages pumping so the host can process the addition while the loop
                    ' waits for the receipt's customer field to equal the truck's customer.
                    Do Until CustListID = cacheAttachedCustomerListID
                        Application.DoEvents()
                        ' The receipt field is read again only every 100 milliseconds, though
                        ' DoEvents runs on each pass.
                        If trackingTime.AddMilliseconds(100) < Now Then
                            ' get a new read on the cached last customer item
                            ' if one is found and it matches the bulkitemID , we're done
                            cacheAttachedCustomerListID = APP_Globals.CachedReceiptEntity.GetFieldValue(Of Int64)(CustomerFieldName)
                            trackingTime = Now
                            trackingTicks += 1
                        End If
                        ' we're going to wait no longer then 30 seconds for this to trigger.
                        If StartTime.AddSeconds(30) < Now Then Exit Do
                    Loop
                Else
                    ' shouldnt be hit -- means we didnt add a customer sale making it so we can add a bulk item sale
                    ' we do nothing
                End If
                '********************************************** End of Changes to preventtruck bulk item sale from being failed

                ' --------------------- Show the appropriate window (Stored tares or Capture Tares)
                Dim inputForm As frmStoredTares
                ' AllowManualTares picks the "SelectAdd" mode, which also allows entering a new
                ' tare; otherwise the form runs in "Select" mode.
                If CBool(APP_Config.getAppSetting("AllowManualTares")) = True Then   'Allow manual entry of tares
                    inputForm = New frmStoredTares("SelectAdd", CustListID, TruckID)
                Else
                    inputForm = New frmStoredTares("Select", CustListID, TruckID)
                End If
                ' The form is centered on the host window before being shown modally.
                Display.CenterByHWND(POShandle, inputForm, False, 0)
                inputForm.ShowDialog()
                ' The weight is read after the tare dialog closes, so it reflects the truck
                ' standing on the scale at that moment.
                ScaleWeight = ScaleManagment.ReadSharedScaleWeight(True, CInt(APP_Config.getAppSetting("StableWeightTimeout")))

                ' ------------------ Check the UID of the global var to see if any thing was chosen
                If gPromptedTareValue.UID = 0 Then
                    ' show a message Saying No Selection was made
                    _service.ShowMessage("No Tare Value Selected")
                Else
                    ' Uses the current culture's short date and time, like WeighTruckItem.
                    Dim tmpTimeString As String = Now.ToShortDateString & " " & Now.ToShortTimeString


                    ' Write to the memo that we selected a tare and what the details were
                    Dim oldComments As String = APP_Globals.CachedReceiptEntity.GetFieldString(CommentsFieldName) 'This is the Memo field on the receipt "GetFieldString"
                    Dim tmpStartPos As Integer = InStr(oldComments, "/*", CompareMethod.Binary)
                    Dim tmpEndPos As Integer = InStr(oldComments, "*/", CompareMethod.Binary)
                    ' Only a whole block, its opening marker before its closing one, is cut out.
                    If tmpStartPos <> 0 And tmpEndPos > tmpStartPos Then
                        oldComments = Mid(oldComments, 1, tmpStartPos - 1) & Mid(oldComments, tmpEndPos + 2)
                    End If
                    ' In Mixed mode the current _gTruckScaleMode is left as set elsewhere; any
                    ' other setting value replaces it.
                    If APP_Config.getAppSetting("TruckScaleMode") = "Mixed" Then 'Default the global variable if set to mixed
                    Else
                        _gTruckScaleMode = APP_Config.getAppSetting("TruckScaleMode")
                    End If
                    ' Selling records the scale reading as Weight Out with the stored tare;
                    ' ReceivingNoTare records a truck weight of 0 and the reading as Weight In;
                    ' every other mode records the tare and the reading as Weight In.
                    If _gTruckScaleMode = "Selling" Then
                        APP_Globals.CachedReceiptEntity.SetFieldString(CommentsFieldName, $"/*{vbNewLine}Truck ID: {gPromptedTareValue.UniqueLookUp}{vbNewLine}Time In: {tmpTimeString}{vbNewLine}Truck Weight: {gPromptedTareValue.TareValue}{vbNewLine}Weight Out: {ScaleWeight}{vbNewLine}*/{oldComments}")
                    ElseIf _gTruckScaleMode = "ReceivingNoTare" Then
                        APP_Globals.CachedReceiptEntity.SetFieldString(CommentsFieldName, $"/*{vbNewLine}Truck ID: {gPromptedTareValue.UniqueLookUp}{vbNewLine}Time In: {tmpTimeString}{vbNewLine}Truck Weight: 0{vbNewLine}Weight In: {ScaleWeight}{vbNewLine}*/{oldComments}")
                    Else
                        APP_Globals.CachedReceiptEntity.SetFieldString(CommentsFieldName, $"/*{vbNewLine}Truck ID: {gPromptedTareValue.UniqueLookUp}{vbNewLine}Time In: {tmpTimeString}{vbNewLine}Truck Weight: {gPromptedTareValue.TareValue}{vbNewLine}Weight In: {ScaleWeight}{vbNewLine}*/{oldComments}")
                    End If

                    ' ------- for every listID found in out bulk item list, add 1 of it to our sale
                    Dim ScrapList As String = GetCustomerBulkItemItemList(CustListID, _service)
                    ' The customer's bulk item list is comma-separated; an empty list splits into
                    ' one empty entry, which fails IsNumeric and adds nothing.
                    Dim tmpStringSplit As String() = ScrapList.Split(",")
                    Dim SalesDocument As IPOSDocumentItems = APP_Globals.CachedReceiptEntity
                    For counter As Integer = 0 To tmpStringSplit.Count - 1
                        ' Only numeric entries are added; for example "101,abc,205" adds items 101
                        ' and 205.
                        If IsNumeric((tmpStringSplit(counter))) = True Then
                            SalesDocument.AddItem(tmpStringSplit(counter))
                            ' The short pause gives the receipt worker time to start before the
                            ' loop polls its running flag.
                            System.Threading.Thread.Sleep(200)
                            ' Each item waits until the receipt worker is idle, so items are added
                            ' one at a time and in list order.
                            Do Until APP_Globals._gReceiptWorkerIsRunning = False
                                System.Threading.Thread.Sleep(500)
                            Loop
                            Application.DoEvents()
                        End If
                    Next
                End If
            End If
        Else
            ' An unknown truck returns False and nothing is shown, so the caller keeps processing
            ' the scan.
            ParseTruckBarcode = False
        End If
    End Function
    ''' <summary>
    ''' Reduces a scan to digits, q/p markers and group separators, then picks a layout by the
    ''' remaining length and prefix. It returns a filled ScannedItemInfo, or Nothing when no layout
    ''' matches; unmatched scans go to WriteUnrecognizedLog, which records them only in debug mode.
    ''' </summary>
    Public Function ParseRandomWeightBarcode(ByVal DocumentType As APP_Common.QBPOSDocumentType, ByVal Scan As String) As ScannedItemInfo

        Dim returnValue As ScannedItemInfo 'Return ScannedItemInfo object

        Dim tmpString As String
        Dim ThreeDecimalPlaceRandomWeightField As String 'ThreeDecimalPlaceRandomWeight or VoucherThreeDecimalPlaceRandomWeight
        Dim RandomWeightWeightField As String 'TagsContainWeight or VoucherTagsContainWeight
        Try

            'Set some things based on what type of initial document/transaction is active.
            If DocumentType = QBPOSDocumentType.SalesReceipt Then
                ThreeDecimalPlaceRandomWeightField = "ThreeDecimalPlaceRandomWeight"
                RandomWeightWeightField = "TagsContainWeight"
            Else
                ThreeDecimalPlaceRandomWeightField = "VoucherThreeDecimalPlaceRandomWeight"
                RandomWeightWeightField = "VoucherTagsContainWeight"
            End If


            'Remove all characters from scan except numbers, the q and p markers and the group separator.
            tmpString = String.Empty
            ' Example: "2 01234 (0599) 2" keeps only the digits "20123405992"; letters other than
            ' q and p, spaces and brackets are dropped.
            For i As Integer = 0 To Scan.Length - 1
                If IsNumeric(Scan.Substring(i, 1)) = True Then
                    tmpString &= Scan.Substring(i, 1)
                ElseIf Scan.Substring(i, 1).ToLower = "q" Or Scan.Substring(i, 1).ToLower = "p" Or Scan.Substring(i, 1) = ChrW(29) Then
                    tmpString &= Scan.Substring(i, 1)
                End If
            Next
            'This section parses special random weight ScannedItemInfo
            Select Case Len(tmpString)
                Case 22
                    ' Layout: "42", a 9-character item number at 3 to 11, weight at 12 to 15 in
                    ' hundredths, price at 16 to 21 in hundredths and a unit-of-measure digit at
                    ' 22.
                    If tmpString.StartsWith("42") Then
                        'This is a 20 digit random weight bar code (with quantity and price)
                        returnValue = New ScannedItemInfo
                        returnValue.scanType = ScannedItemInfo.scanInputTypes.Extended_Custom_Weight_And_UnitPrice
                        returnValue.itemUPC = Mid(tmpString, 3, 9)  '9 digit unique # followed by Q
                        returnValue.unitWeight = CDbl(Mid(tmpString, 12, 4)) / 100  '4 weight values
                        returnValue.unitPrice = CDbl(Mid(tmpString, 16, 6)) / 100  '6 price values
                        returnValue.unitUOM = CInt(Mid(tmpString, 22, 1))
                        ' Example: weight "0250" gives 2.5 and price "000399" gives 3.99, for a
                        ' total of 9.975.
                        returnValue.totalPrice = returnValue.unitWeight * returnValue.unitPrice
                    Else
                        'The scanned bar code was not recognized as an valid
                        WriteUnrecognizedLog(tmpString, "22 digit receipt")
                    End If
                Case 16
                    ' The q and p markers must sit at 7 and 12; for example "123456q0250p0399"
                    ' gives item "123456", weight 2.50 and, from position 13 to the end, price
                    ' 3.99.
                    If Mid(tmpString, 7, 1).ToLower = "q" AndAlso Mid(tmpString, 12, 1).ToLower = "p" Then
                        'This is a 16 digit random weight bar code (with weight and price)
                        returnValue = New ScannedItemInfo
                        returnValue.scanType = ScannedItemInfo.scanInputTypes.Custom_Weight_And_UnitPrice
                        returnValue.itemUPC = Mid(tmpString, 1, 6)  '6 digit UPC followed by Q
                        returnValue.unitWeight = CDbl(Mid(tmpString, 8, 4)) / 100  '4 weight values
                        returnValue.unitPrice = CDbl(Mid(tmpString, 13, 5)) / 100  '5 price values
                        returnValue.totalPrice = returnValue.unitWeight * returnValue.unitPrice
                    Else
                        'The scanned bar code was not recognized as an valid
                        WriteUnrecognizedLog(tmpString, "16 digit receipt")
                    End If
                Case 12 'Possibly a 12 digit bar code (with price)
                    ' A 12-digit code must start with 2; the item number follows at position 2,
                    ' four digits when both expanded settings are on, five otherwise.
                    If tmpString.StartsWith("2") Then
                        returnValue = New ScannedItemInfo
                        Dim UseExpandedTotalPrice As Boolean
                        UseExpandedTotalPrice = CBool(APP_Config.getAppSetting("UseExpandedTotalPrice"))
                        If CBool(APP_Config.getAppSetting("UseExpandedTotalPriceItemSKU")) = True AndAlso UseExpandedTotalPrice = True Then
                            returnValue.itemUPC = Mid(tmpString, 2, 4)  '4 digit UPC followed by N
                        Else
                            returnValue.itemUPC = Mid(tmpString, 2, 5)  '5 digit UPC followed by P
                        End If
                        ' The weight setting is text: "True" reads a weight, "False" a total price
                        ' and "None" only the item; any other value leaves scanType at its default
                        ' and no amount set.
                        If APP_Config.getAppSetting(RandomWeightWeightField) = "True" Then  'Tags contain weight
                            returnValue.scanType = ScannedItemInfo.scanInputTypes.RandomWeightWithWeight
                            'Check to see if store uses 3 or 2 decimals in pricing of random weight items.
                            Dim tmpDivisor As Decimal
                            ' The setting text is compared with a Boolean, so "True" or "False" is
                            ' converted before the comparison.
                            If APP_Config.getAppSetting(ThreeDecimalPlaceRandomWeightField) = True Then
                                tmpDivisor = 1000
                            Else
                                tmpDivisor = 100
                            End If
                            If UseExpandedTotalPrice Then
                                ' The expanded layout reads five digits from position 7, the
                                ' normal one four digits from position 8.
                                returnValue.unitWeight = CDbl(CDec(Mid(tmpString, 7, 5)) / tmpDivisor)  '5 digit total price
                            Else
                                returnValue.unitWeight = CDbl(CDec(Mid(tmpString, 8, 4)) / tmpDivisor)  '4 digit total price
                            End If
                        ElseIf APP_Config.getAppSetting(RandomWeightWeightField) = "False" Then
                            returnValue.scanType = ScannedItemInfo.scanInputTypes.RandomWeightWithTotalPrice
                            If UseExpandedTotalPrice Then
                                returnValue.totalPrice = CDbl(CDec(Mid(tmpString, 7, 5)) / 100)  '5 digit total price
                            Else
                                ' Example: "201234005992" gives item "01234", later turned into
                                ' "1234", and total price "0599" / 100 = 5.99.
                                returnValue.totalPrice = CDbl(CDec(Mid(tmpString, 8, 4)) / 100)  '4 digit total price
                            End If
                        ElseIf APP_Config.getAppSetting(RandomWeightWeightField) = "None" Then
                            returnValue.scanType = ScannedItemInfo.scanInputTypes.RandomWeightItemOnly
                        End If
                    Else
                        'The scanned bar code was not recognized as an valid
                        WriteUnrecognizedLog(tmpString, "12 digit receipt")
                    End If
                Case 13 'Random weight bar code (with price)
                    ' 13-digit codes may start with "2" or "02"; either way the item number is
                    ' read from position 3, so the first two digits are skipped.
                    If tmpString.StartsWith("2") OrElse tmpString.StartsWith("02") Then 'This should be a random weight bar code
                        returnValue = New ScannedItemInfo
                        Dim UseExpandedTotalPrice As Boolean
                        UseExpandedTotalPrice = CBool(APP_Config.getAppSetting("UseExpandedTotalPrice"))
                        If CBool(APP_Config.getAppSetting("UseExpandedTotalPriceItemSKU")) = True AndAlso UseExpandedTotalPrice = True Then
                            returnValue.itemUPC = Mid(tmpString, 3, 4)  '4 digit UPC followed by P
                        Else
                            returnValue.itemUPC = Mid(tmpString, 3, 5)  '5 digit UPC followed by P
                        End If
                        If APP_Config.getAppSetting(RandomWeightWeightField) = "True" Then  'Tags contain weight
                            returnValue.scanType = ScannedItemInfo.scanInputTypes.RandomWeightWithWeight
                            'Check to see if store uses 3 or 2 decimals in pricing of random weight items.
                            Dim tmpDivisor As Decimal
                            If APP_Config.getAppSetting(ThreeDecimalPlaceRandomWeightField) = True Then
                                tmpDivisor = 1000
                            Else
                                tmpDivisor = 100
                            End If
                            If UseExpandedTotalPrice Then
                                returnValue.unitWeight = CDbl(CDec(Mid(tmpString, 8, 5)) / tmpDivisor)  '5 digit total price
                            Else
                                returnValue.unitWeight = CDbl(CDec(Mid(tmpString, 9, 4)) / tmpDivisor)  '4 digit total price
                            End If
                        ElseIf APP_Config.getAppSetting(RandomWeightWeightField) = "False" Then
                            returnValue.scanType = ScannedItemInfo.scanInputTypes.RandomWeightWithTotalPrice
                            If UseExpandedTotalPrice Then
                                returnValue.totalPrice = CDbl(CDec(Mid(tmpString, 8, 5)) / 100)  '5 digit total price
                            Else
                                ' Example: "0201234005994" gives item "01234" and total price from
                                ' "0599" at 9 to 12, which is 5.99.
                                returnValue.totalPrice = CDbl(CDec(Mid(tmpString, 9, 4)) / 100)  '4 digit total price
                            End If
                        ElseIf APP_Config.getAppSetting(RandomWeightWeightField) = "None" Then
                            returnValue.scanType = ScannedItemInfo.scanInputTypes.RandomWeightItemOnly
                        End If
                    Else
                        'The scanned bar code was not recognized as an valid
                        WriteUnrecognizedLog(tmpString, "13 digit receipt")
                    End If
                Case 24 'Possibly a 24 digit sextuple scan
                    ' This layout always reads a weight, with no check of the weight setting: a
                    ' 3-character item number at 7 to 9 and a 4-digit weight at 10 to 13.
                    If tmpString.StartsWith("605375") Then
                        'It's a sextuple scan received with MT.
                        returnValue = New ScannedItemInfo
                        returnValue.scanType = ScannedItemInfo.scanInputTypes.RandomWeightWithWeight
                        returnValue.itemUPC = Mid(tmpString, 7, 3)
                        'Check to see if store uses 3 or 2 decimals in pricing of random weight items.
                        Dim tmpDivisor As Decimal
                        If APP_Config.getAppSetting(ThreeDecimalPlaceRandomWeightField) = True Then
                            tmpDivisor = 1000
                        Else
                            tmpDivisor = 100
                        End If
                        returnValue.unitWeight = CDbl(CDec(Mid(tmpString, 10, 4)) / tmpDivisor)  '4 digit total price
                    Else
                        'The scanned bar code was not recognized as an valid
                        WriteUnrecognizedLog(tmpString, "13 digit receipt")
                    End If
                Case Is > 18
                    ' Layout: item number at 3 to 7, a five-digit amount at 8 to 12, a printed
                    ' date at 13 to 18 and a lot number from 19 to the end.
                    If tmpString.StartsWith("2") OrElse tmpString.StartsWith("02") Then 'Random weight bar code (with price and expiration date and lot number)
                        returnValue = New ScannedItemInfo
                        ' This scan type stays unless the weight setting is "None", which changes
                        ' it to RandomWeightItemOnly.
                        returnValue.scanType = ScannedItemInfo.scanInputTypes.Custom_Weight_Date_LotNumber
                        returnValue.itemUPC = Mid(tmpString, 3, 5)  '5 digit UPC followed by P
                        If APP_Config.getAppSetting(RandomWeightWeightField) = "True" Then  'Tags contain weight
                            'Check to see if store uses 3 or 2 decimals in pricing of random weight items.
                            Dim tmpDivisor As Decimal
                            If APP_Config.getAppSetting(ThreeDecimalPlaceRandomWeightField) = True Then
                                tmpDivisor = 1000
                            Else
                                tmpDivisor = 100
                            End If
                            returnValue.unitWeight = CDbl(CDec(Mid(tmpString, 8, 5)) / tmpDivisor)  '5 digit total weight
                        ElseIf APP_Config.getAppSetting(RandomWeightWeightField) = "False" Then
                            returnValue.totalPrice = CDbl(CDec(Mid(tmpString, 8, 5)) / 100)  '5 digit total price
                        ElseIf APP_Config.getAppSetting(RandomWeightWeightField) = "None" Then
                            returnValue.scanType = ScannedItemInfo.scanInputTypes.RandomWeightItemOnly
                        End If
                        ' The three two-digit pairs are joined with slashes and parsed by CDate
                        ' under the current culture, so their order is read the way the regional
                        ' settings read dates; an invalid date throws and is logged.
                        returnValue.DatePrinted = CDate(Mid(tmpString, 13, 2) & "/" & Mid(tmpString, 15, 2) & "/" & Mid(tmpString, 17, 2))
                        returnValue.LotNumber = Mid(tmpString, 19)
                    ElseIf tmpString.StartsWith("01") AndAlso tmpString.Contains("320") Then 'This should be a new version GS1-128 random weight item bar code.
                        returnValue = New ScannedItemInfo
                        returnValue.scanType = ScannedItemInfo.scanInputTypes.GS1_128

                        'Parse the UPC, Net Weight, Package Date, and Lot Number
                        ParseGS1_128(tmpString, returnValue)
                    Else
                        'The scanned bar code was not recognized as an valid 
                        WriteUnrecognizedLog(tmpString, ">18 digit receipt")
                    End If

            End Select

            ' A numeric item number is put through CLng to drop leading zeros: "01234" becomes
            ' "1234", matching how UpdateDocumentQuantities compares item numbers.
            If returnValue IsNot Nothing AndAlso IsNumeric(returnValue.itemUPC) Then returnValue.itemUPC = CLng(returnValue.itemUPC)
        Catch ex As Exception
            ' After an error, returnValue is still returned, possibly partly filled, or Nothing if
            ' it was never created.
            WriteErrorLog(Now.ToString & " --- APP_Common.ParseRandomWeightBarcode() --- " & ex.Message)
        End Try
        Return returnValue
    End Function
    ''' <summary>
    ''' Walks a GS1-128 string from the start, letting IdentifyFieldType read one element at a time
    ''' and advance the pointer, and copies known fields into ScannedItem; it returns False at the
    ''' first element it cannot read, leaving earlier fields set.
    ''' </summary>
    Private Function ParseGS1_128(ByVal Datafields As String, ByRef ScannedItem As ScannedItemInfo) As Boolean

        Dim pointer As Integer = 0
        ' Ends when the pointer reaches or passes the end of the string; each field moves it
        ' forward, so the loop always advances.
        Do Until pointer >= Datafields.Length

            'Parse field into datafield value.
            Dim field As GS1Field = IdentifyFieldType(pointer, Datafields)
            If field Is Nothing Then
                Return False
            End If

            'Transfer field values to data in ParseScaleBarcode instance
            Select Case field.FieldType
                ' Undefined fields match no case here and are skipped.
                Case GS1FieldType.GTIN14 'GTIN 
                    ScannedItem.itemUPC = field.Value
                Case GS1FieldType.NetWeightLbs 'Net weight in Lbs.
                    ScannedItem.unitWeight = field.Value
                Case GS1FieldType.Serial
                    ScannedItem.LotNumber = field.Value
                Case GS1FieldType.PackagingDate ' Packaging date
                    ScannedItem.DatePrinted = field.Value
                Case GS1FieldType.ProductionDate ' Production date
                    ScannedItem.ProductionDate = field.Value
            End Select
        Loop

        Return True

    End Function
    ''' <summary>
    ''' Reads the two-digit identifier at the pointer, extracts its value by the rules for that
    ''' identifier and moves the pointer past it; it returns Nothing for a non-numeric identifier or
    ''' an unsupported weight form. Fewer than two characters left makes Substring throw, and that
    ''' reaches the caller's handler.
    ''' </summary>
    Private Function IdentifyFieldType(ByRef pointer As Integer, ByVal Datafields As String) As GS1Field
        If IsNumeric(Datafields.Substring(pointer, 2)) Then
            Dim field As New GS1Field()

            'Determine if field meets any of the GS1_128 datafield_type in expanded code 128.
            Dim DatafieldKey As Integer = CInt(Datafields.Substring(pointer, 2))

            'Get datafield value depending on datafield type from expanded code 128.
            Select Case DatafieldKey
                Case 1 'GTIN
                    ' A GTIN is always 14 digits, so 16 characters are consumed in all.
                    field.Value = Datafields.Substring(pointer + 2, 14)
                    field.FieldType = GS1FieldType.GTIN14
                    pointer += 16 'Identifier(2) + GTIN(14)
                Case 11 'Production Date
                    ' The two-digit year is compared with the last two digits of the current year
                    ' plus two: a larger number goes to the 1900s, any other to the 2000s.
                    Dim IsThisNewCentury As Integer = Datafields.Substring(pointer + 2, 2)
                    Dim testAgainstNextCentury As Integer = (Date.Now.Year + 2)
                    Dim CenturyMultiplier As String
                    If IsThisNewCentury > CInt(testAgainstNextCentury.ToString.Substring(2)) Then
                        CenturyMultiplier = "19"
                    Else
                        CenturyMultiplier = "20"
                    End If
                    ' The year, month and day strings are converted implicitly to integers; an
                    ' impossible month or day makes the DateTime constructor throw.
                    Dim dt As New DateTime(String.Concat(CenturyMultiplier, Datafields.Substring(pointer + 2, 2)), Datafields.Substring(pointer + 4, 2), Datafields.Substring(pointer + 6, 2))
                    field.Value = dt
                    field.FieldType = GS1FieldType.ProductionDate
                    pointer += 8 'Identifier(2) + Production Date(6)
                Case 13 'Packaging Date
                    Dim IsThisNewCentury As Integer = Datafields.Substring(pointer + 2, 2)
                    Dim testAgainstNextCentury As Integer = (Date.Now.Year + 2)
                    Dim CenturyMultiplier As String
                    If IsThisNewCentury > CInt(testAgainstNextCentury.ToString.Substring(2)) Then
                        CenturyMultiplier = "19"
                    Else
                        CenturyMultiplier = "20"
                    End If
                    Dim dt As New DateTime(String.Concat(CenturyMultiplier, Datafields.Substring(pointer + 2, 2)), Datafields.Substring(pointer + 4, 2), Datafields.Substring(pointer + 6, 2))
                    field.Value = dt
                    field.FieldType = GS1FieldType.PackagingDate
                    pointer += 8 'Identifier(2) + Packaging Date(6)
                Case 21 'Lot number
                    field.FieldType = GS1FieldType.Serial
                    'Determine if lot number is followed by another data field or if it goes to the end of the scan
                    If Datafields.Substring(pointer + 2).Contains(ChrW(29)) Then
                        Dim CountToLotnumberEnd As Integer = Datafields.Substring(pointer + 2).IndexOf(ChrW(29))
                        field.Value = Datafields.Substring(pointer + 2, CountToLotnumberEnd)
                        ' Example: "214455", then a separator, then "32..." gives a separator
                        ' index of 4, and adding 7 moves the pointer to the "32".
                        pointer += (CountToLotnumberEnd + 3) 'Identifier(2) + Lot number + group separator(1)

                    Else
                        field.Value = Datafields.Substring(pointer + 2)
                        ' Moves the pointer to the end of the string, which ends the parse loop.
                        pointer += Datafields.Substring(pointer).Length
                    End If
                Case 32 'Net weight in use pounds.
                    'Could have a 32xxxx Or a 320xxxx datafield type.
                    If IsNumeric(Datafields.Substring(pointer + 2, 1)) Then
                        ' The third digit joins the key, so only 320 is accepted; 321 to 329
                        ' return Nothing.
                        DatafieldKey = CInt(DatafieldKey & Datafields.Substring(pointer + 2, 1))
                        ' The fourth digit gives the number of decimal places in the six-digit
                        ' weight.
                        Dim DecimalPointLocate As Integer = CInt(Datafields.Substring(pointer + 3, 1))
                        If DatafieldKey = 320 Then

                            Dim tmpvalue As String = Datafields.Substring(pointer + 4, 6)

                            ' Example: "3202001250" has 2 decimal places and value "001250",
                            ' giving 1250 / 100 = 12.5.
                            field.Value = CDbl(tmpvalue) / Math.Pow(10, DecimalPointLocate)
                            field.FieldType = GS1FieldType.NetWeightLbs
                            pointer += 10 'Identifier(4) + weight(6)
                        Else
                            Return Nothing

                        End If
                    Else
                        ' No unit digit after 32 (a separator or a marker): parsing ends here too.
                        Return Nothing
                    End If
                Case Else
                    ' Identifiers this parser does not know are assumed to be variable-length and
                    ' are skipped up to the next separator or the end.
                    field.FieldType = GS1FieldType.Undefined
                    If Datafields.Substring(pointer + 2).Contains(ChrW(29)) Then
                        Dim CountToProceedingSeparator = Datafields.Substring(pointer + 2).IndexOf(ChrW(29))
                        field.Value = Datafields.Substring(pointer + 2, CountToProceedingSeparator)
                        pointer += (CountToProceedingSeparator + 3) 'Identifier(2) + data + group separator(1)
                    Else
                        field.Value = Datafields.Substring(pointer + 2)
                        pointer += Datafields.Substring(pointer).Length
                    End If
            End Select

            Return field

        End If

        'The scanned barcode was not expected!
        Return Nothing
    End Function
    ''' <summary>
    ''' Update a line item with a scanned items quanities, prices, and amounts
    ''' </summary>
    ''' <param name="data">Tuple of ParseScaleBarcode and IPOSEntity, where the IPOSEntity is the selected item.</param>
    Public Sub UpdateDocumentQuantities(ByVal DocumentType As APP_Common.QBPOSDocumentType, ByRef data As Tuple(Of ScannedItemInfo, IPOSEntity), ByVal _service As IPOSService, ByVal QtyFieldName As String, ByVal ExtAmountFieldName As String, ByVal AmountFieldName As String, ByVal FieldUsedToCalcQty As String)
        Try
            'Set some things based on what type of initial document/transaction is active.
            Dim ReverseQtyData As String, PriceEnforcementData As String, TagsIncludeTaxData As String, TagsContainWeightData As String
            ' The four setting keys come from the receipt or the voucher group.
            If DocumentType = QBPOSDocumentType.SalesReceipt Then
                ReverseQtyData = "UseReverseQtyCalc"
                PriceEnforcementData = "UsePriceEnforcement"
                TagsIncludeTaxData = "TagsIncludeTax"
                TagsContainWeightData = "TagsContainWeight"
            Else
                ReverseQtyData = "VoucherUseReverseQtyCalc"
                PriceEnforcementData = "VoucherUsePriceEnforcement"
                TagsIncludeTaxData = "VoucherTagsIncludeTax"
                TagsContainWeightData = "VoucherTagsContainWeight"
            End If

            ' The entity is converted implicitly to the document-items interface; an entity that
            ' does not support it throws here and the handler logs it.
            Dim ReceiptItem As IPOSDocumentItems = data.Item2

            If ReceiptItem.SelectedItem IsNot Nothing Then
                ' The marker is appended to the current description and written only by the
                ' branches below that set it.
                Dim tmpNewDescription As String = ReceiptItem.SelectedItem.GetFieldValue(Of String)("Desc2") & " *W"

                'Store tax percentage on the selected item.
                Dim TaxPercent As Decimal = Nothing
                Try
                    ' Tax percentage is the line's tax divided by its price: 0.80 on 10.00 gives
                    ' 0.08. A price of 0 makes the Double division give a non-finite value, CDec
                    ' throws, and the document tax value is used instead.
                    TaxPercent = CDec(ReceiptItem.SelectedItem.GetFieldValue(Of Double)("Tax") / ReceiptItem.SelectedItem.GetFieldValue(Of Double)("InvcItemPrc"))
                Catch ex As Exception
                    TaxPercent = CDec(data.Item2.GetFieldValue(Of Double)("DocTaxPrc"))
                End Try


                ' Turns the document discount percent into a factor: 15 gives 0.85, and 0 leaves
                ' amounts unchanged.
                Dim multiplier As Double = 1 - (data.Item2.GetFieldValue(Of Double)("DiscPrc") / 100)

                'Try to match with UPC or ALU.
                Dim upc = ReceiptItem.SelectedItem.GetFieldValue(Of String)("UPC")
                If upc Is Nothing Then upc = String.Empty
                Dim alu = ReceiptItem.SelectedItem.GetFieldValue(Of String)("ALU")
                If alu Is Nothing Then alu = String.Empty
                ' The line matches when its item number equals the scanned number, its ALU equals
                ' it, or both UPCs are equal after left-padding with zeros to 12; a non-numeric
                ' scanned number makes CLng throw and the line is not updated.
                If ReceiptItem.SelectedItem.GetFieldValue(Of Int32)("ItemNum") = CLng(data.Item1.itemUPC) _
                    OrElse (alu) = data.Item1.itemUPC _
                    OrElse upc.PadLeft(12, "0"c) = data.Item1.itemUPC.PadLeft(12, "0"c) Then

                    ' A scanned weight becomes the line quantity.
                    If data.Item1.scanType = ScannedItemInfo.scanInputTypes.RandomWeightWithWeight Then

                        'Update the item on the receipt
                        ReceiptItem.SelectedItem.SetFieldValue(Of Double)(QtyFieldName, data.Item1.unitWeight)
                        ReceiptItem.SelectedItem.SetFieldValue(Of String)("Desc2", tmpNewDescription)

                    ElseIf data.Item1.scanType = ScannedItemInfo.scanInputTypes.RandomWeightWithTotalPrice Then
                        ' With reverse quantity on, the quantity is worked out from the barcode
                        ' total and the price in FieldUsedToCalcQty.
                        If CBool(APP_Config.getAppSetting(ReverseQtyData)) = True Then
                            Dim newQty As Decimal = Nothing
                            'First calculate Orginal Qty to compare with priceFromQuantity() to see if we need to recalc.

                            newQty = CalculateOrginalQty(DocumentType, CDec(data.Item1.totalPrice), ReceiptItem.SelectedItem.GetFieldValue(Of Double)(FieldUsedToCalcQty), TaxPercent)

                            ' CalculateOrginalQty returns 1 when a price is 0 or less, so an item
                            ' with no price level 1 gets the barcode total as its amount instead
                            ' of a quantity.
                            If ReceiptItem.SelectedItem.GetFieldValue(Of Double)("QBPrc1") = 0 And newQty = 1 Then
                                ReceiptItem.SelectedItem.SetFieldValue(Of Double)(AmountFieldName, data.Item1.totalPrice * multiplier)
                            Else
                                'Calc Qty Here
                                ReceiptItem.SelectedItem.SetFieldValue(Of Decimal)(QtyFieldName, newQty)
                            End If

                            ' Price enforcement makes the extended amount equal the barcode total,
                            ' with tax removed when tags include tax; example total 10.80 with
                            ' 0.08 tax and no discount gives 10.00.
                            If CBool(APP_Config.getAppSetting(PriceEnforcementData)) = True Then
                                If CBool(APP_Config.getAppSetting(TagsIncludeTaxData)) = True Then
                                    ' Both sides go through FormatCurrency and back, so the value
                                    ' is rewritten only when it differs at currency precision.
                                    If CDbl(FormatCurrency(data.Item1.totalPrice / CDbl(1 + TaxPercent) * multiplier)) <> ReceiptItem.SelectedItem.GetFieldValue(Of Double)(ExtAmountFieldName) Then
                                        ReceiptItem.SelectedItem.SetFieldValue(Of Double)(ExtAmountFieldName, data.Item1.totalPrice / CDbl(1 + TaxPercent) * multiplier)
                                    End If
                                Else
                                    If CDbl(FormatCurrency(data.Item1.totalPrice * multiplier)) <> ReceiptItem.SelectedItem.GetFieldValue(Of Double)(ExtAmountFieldName) Then
                                        ReceiptItem.SelectedItem.SetFieldValue(Of Double)(ExtAmountFieldName, data.Item1.totalPrice * multiplier)
                                    End If
                                End If

                                ReceiptItem.SelectedItem.SetFieldValue(Of String)("Desc2", tmpNewDescription)
                            End If
                        Else
                            ' Without reverse quantity, the barcode total times the discount
                            ' factor becomes the amount.
                            ReceiptItem.SelectedItem.SetFieldValue(Of Double)(AmountFieldName, data.Item1.totalPrice * multiplier)

                            ReceiptItem.SelectedItem.SetFieldValue(Of String)("Desc2", tmpNewDescription)
                        End If
                    ElseIf data.Item1.scanType = ScannedItemInfo.scanInputTypes.GS1_128 Then

                        'Update the item on the receipt
                        ReceiptItem.SelectedItem.SetFieldValue(Of Double)(QtyFieldName, data.Item1.unitWeight)

                        'Append lot number (and date printed or production date, depending on which is avail or if both are avail)
                        'to item description
                        Dim Lot_Dates As New System.Text.StringBuilder
                        ' Lot and dates are listed only when present; a default Date compares
                        ' equal to Nothing and counts as absent.
                        If Not data.Item1.LotNumber = String.Empty Then
                            Lot_Dates.AppendFormat("LotNum:{0} ", data.Item1.LotNumber)
                        End If

                        If Not data.Item1.DatePrinted = Nothing Then
                            Lot_Dates.AppendFormat("PackDate:{0} ", data.Item1.DatePrinted.ToShortDateString)
                        End If
                        If Not data.Item1.ProductionDate = Nothing Then
                            Lot_Dates.AppendFormat("ProductionDate:{0} ", data.Item1.ProductionDate.ToShortDateString)
                        End If

                        ' Gives the lot and date text first, then the old description, then a
                        ' space and " *W"; for example "LotNum:4455 Apple  *W".
                        tmpNewDescription = String.Format("{1}{0} {2}", ReceiptItem.SelectedItem.GetFieldValue(Of String)("Desc2"), Lot_Dates.ToString, " *W")
                        ReceiptItem.SelectedItem.SetFieldValue(Of String)("Desc2", tmpNewDescription)

                    ElseIf data.Item1.scanType = ScannedItemInfo.scanInputTypes.Custom_Weight_And_UnitPrice Or data.Item1.scanType = ScannedItemInfo.scanInputTypes.Extended_Custom_Weight_And_UnitPrice Then

                        'Update the item on the receipt
                        'Set the qty to the net weight and the amount to the unit price
                        ReceiptItem.SelectedItem.SetFieldValue(Of Double)(QtyFieldName, data.Item1.unitWeight)
                        ' Weight becomes the quantity and the barcode unit price, after discount,
                        ' becomes the amount.
                        ReceiptItem.SelectedItem.SetFieldValue(Of Double)(AmountFieldName, data.Item1.unitPrice * multiplier)
                        ReceiptItem.SelectedItem.SetFieldValue(Of String)("Desc2", tmpNewDescription)

                        'Change the UOM if the Unit Of Measure Code is greater than 0
                        'Query item search and change UOM based on the index position of the UOM in the arraylist
                        If Not data.Item1.unitUOM = Nothing Then
                            ReceiptItem.SelectedItem.SetFieldString("UnitOfMeasure", FindUOMName(_service, CLng(data.Item1.itemUPC), data.Item1.unitUOM))
                        End If
                    ElseIf data.Item1.scanType = ScannedItemInfo.scanInputTypes.Custom_Weight_Date_LotNumber Then

                        'Update the item on the receipt
                        If APP_Config.getAppSetting(TagsContainWeightData) = "True" Then  'Tags contain weight
                            ' When the tags carry a weight, it becomes both the quantity and the
                            ' line's Size.
                            ReceiptItem.SelectedItem.SetFieldValue(Of Double)(QtyFieldName, data.Item1.unitWeight)
                            'Update the Case Size.
                            ReceiptItem.SelectedItem.SetFieldValue(Of Double)("Size", data.Item1.unitWeight)
                        ElseIf APP_Config.getAppSetting(TagsContainWeightData) = "False" Then
                            'Calculate the qty based on the total price divided by the unit price.

                            Dim newQty As Decimal = Nothing
                            'Calculate Orginal Qty from price level 1.
                            newQty = CalculateOrginalQty(DocumentType, CDec(data.Item1.totalPrice), ReceiptItem.SelectedItem.GetFieldValue(Of Double)("QBPrc1"), TaxPercent)

                            If CBool(APP_Config.getAppSetting(ReverseQtyData)) = True Then
                                ReceiptItem.SelectedItem.SetFieldValue(Of Decimal)(QtyFieldName, newQty)
                            End If

                            'Update the SizeNum on the receipt
                            ReceiptItem.SelectedItem.SetFieldValue(Of Decimal)("Size", newQty)

                        ElseIf APP_Config.getAppSetting(TagsContainWeightData) = "None" Then
                        End If
                        ' Same price enforcement as in the total-price branch above.
                        If CBool(APP_Config.getAppSetting(PriceEnforcementData)) = True Then
                            If CBool(APP_Config.getAppSetting(TagsIncludeTaxData)) = True Then
                                If (CDbl(FormatCurrency(data.Item1.totalPrice / CDbl(1 + TaxPercent) * multiplier)) <> ReceiptItem.SelectedItem.GetFieldValue(Of Double)(ExtAmountFieldName)) Then
                                    ReceiptItem.SelectedItem.SetFieldValue(Of Double)(ExtAmountFieldName, data.Item1.totalPrice / CDbl(1 + TaxPercent) * multiplier)
                                End If
                            Else
                                If CDbl(FormatCurrency(data.Item1.totalPrice * multiplier)) <> ReceiptItem.SelectedItem.GetFieldValue(Of Double)(ExtAmountFieldName) Then
                                    ReceiptItem.SelectedItem.SetFieldValue(Of Double)(ExtAmountFieldName, data.Item1.totalPrice * multiplier)
                                End If
                            End If
                        End If


                        'Update the Serial Number on the POS Screen
                        ReceiptItem.SelectedItem.SetFieldValue(Of String)("SerialNum", data.Item1.LotNumber)

                    End If
                End If
            End If

        Catch ex As Exception
            WriteErrorLog(Now.ToString & " --- APP_Common.UpdateDocumentQuantities() --- " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Calculate the Qty based on the total price from the Random weight item barcode
    ''' </summary>
    ''' <param name="TotalPrice">Total Price from the barcode</param>
    ''' <param name="origPrice">Original price from the inventory item on the receipt</param>
    ''' <param name="TaxPercentage">Tax Percentage on the item.</param>
    ''' <returns>Decimal</returns>
    Private Function CalculateOrginalQty(ByVal DocumentType As APP_Common.QBPOSDocumentType, ByVal TotalPrice As Decimal, ByVal origPrice As Decimal, ByVal TaxPercentage As Decimal) As Decimal
        Try
            Dim newQty As Decimal = 0
            If origPrice > 0 AndAlso TotalPrice > 0 Then
                ' Compares the document type with 0, which is SalesReceipt.
                If DocumentType = 0 AndAlso CBool(APP_Config.getAppSetting("TagsIncludeTax")) = True Then
                    ' Example: total 10.80, tax 0.08 and price 2.50 give 10.80 / 1.08 = 10, then
                    ' 10 / 2.50 = 4.00, formatted to two decimals.
                    newQty = CDbl(FormatNumber((TotalPrice / (1 + TaxPercentage)) / origPrice, 2))
                ElseIf DocumentType = QBPOSDocumentType.Voucher AndAlso CBool(APP_Config.getAppSetting("VoucherTagsIncludeTax")) = True Then
                    newQty = CDbl(FormatNumber((TotalPrice / (1 + TaxPercentage)) / origPrice, 2))
                Else
                    ' Without tax removal three decimals are kept: 10.80 / 2.50 gives 4.320.
                    newQty = CDbl(FormatNumber(TotalPrice / origPrice, 3))
                End If
                ' RoundCalculatedQty trims a three-decimal result to two, such as 4.325 to 4.32
                ' under banker's rounding.
                If CBool(APP_Config.getAppSetting("RoundCalculatedQty")) = True Then newQty = Math.Round(newQty, 2)
                If CBool(APP_Config.getAppSetting("DebugMode")) = True Then
                    ' In debug mode the inputs and result are written through the error log so
                    ' they also reach the host log.
                    WriteErrorLog(String.Format("{0} --- APP_Common.CalculateOrginalQty() --- {1}{2} {3}{4} {5}{6} {7}{8}", Now.ToString, "tax-", TaxPercentage, "OrigPrice-", origPrice, "TotPrice-", TotalPrice, "CalcQty-", newQty))
                End If
            Else
                'Return 1.
                newQty = 1
            End If
            Return newQty
        Catch ex As Exception
            WriteErrorLog(Now.ToString & " --- APP_Common.CalculateOrginalQty() --- " & ex.Message)
            Return 1
        End Try
    End Function
    ''' <summary>
    ''' Look up the unit of measure name based on the item number and the index position of the UOM
    ''' </summary>
    ''' <param name="itemnumber">Item Num</param>
    ''' <param name="UOMSpot">Index position of the UOM</param>
    ''' <returns>String.Empty for not found and the UOM for a match</returns>
    ''' <remarks></remarks>
    Private Function FindUOMName(ByVal _service As IPOSService, ByVal itemnumber As Long, ByVal UOMSpot As Integer) As String
        Dim UOMname As String = String.Empty
        Try
            Dim sbQuery As New StringBuilder
            Dim xmlItemDoc As New Xml.XmlDocument
            sbQuery.Append("<?xml version=""1.0"" encoding=""UTF-8""?><?qbposxml version=""2.0""?>")
            sbQuery.Append("<QBPOSXML><QBPOSXMLMsgsRq onError = ""stopOnError"">")
            sbQuery.Append("<ItemInventoryQueryRq requestID=""73932"">")
            ' Matches the numeric item number exactly, not the ListID or UPC.
            sbQuery.AppendFormat("<ItemNumberFilter><MatchNumericCriterion>Equal</MatchNumericCriterion><ItemNumber>{0}</ItemNumber></ItemNumberFilter>", itemnumber.ToString)
            sbQuery.Append("<IncludeRetElement>UnitOfMeasure</IncludeRetElement>")
            sbQuery.Append("</ItemInventoryQueryRq></QBPOSXMLMsgsRq></QBPOSXML>")

            ' Query inventory database for the inventory item
            Dim itemInven As String = _service.ProcessQBPOSXMLRequest(sbQuery.ToString)

            xmlItemDoc.LoadXml(itemInven)
            Dim itemInvens As Xml.XmlNodeList = xmlItemDoc.SelectNodes("//QBPOSXML/QBPOSXMLMsgsRs/ItemInventoryQueryRs/ItemInventoryRet") 'Evaluate the list of items found in the Item datafile
            If itemInvens.Count > 0 Then
                ' When several items are returned, the last one's unit name is kept.
                For Each nodeLUM As Xml.XmlNode In itemInvens 'For each item found


                    Select Case UOMSpot
                        Case 1
                            ' IsNullXML returns String.Empty when the unit level is not defined
                            ' for the item.
                            UOMname = IsNullXML(nodeLUM.SelectSingleNode("UnitOfMeasure"), String.Empty)
                        Case 2
                            UOMname = IsNullXML(nodeLUM.SelectSingleNode("UnitOfMeasure1/UnitOfMeasure"), String.Empty)
                        Case 3
                            UOMname = IsNullXML(nodeLUM.SelectSingleNode("UnitOfMeasure2/UnitOfMeasure"), String.Empty)
                        Case 4
                            UOMname = IsNullXML(nodeLUM.SelectSingleNode("UnitOfMeasure3/UnitOfMeasure"), String.Empty)
                    End Select

                Next
            End If

            Return UOMname
        Catch ex As Exception
            WriteErrorLog(Now.ToString & " --- APP_Common.FindUOMName() --- " & ex.Message)
            ' Any name found before the failure is still returned.
            Return UOMname
        End Try
    End Function
    ''' <summary>
    ''' Counts inventory items whose UPC equals the scan exactly; the result is a count, not an id,
    ''' and 0 means no match or a failed query.
    ''' </summary>
    Public Function FindItemByUPC(_service As IPOSService, ByVal Scan As String) As Integer
        Dim returnvalue As Integer = 0
        Try
            Dim sbQuery As New StringBuilder
            Dim xmlItemDoc As New Xml.XmlDocument
            sbQuery.Append("<?xml version=""1.0"" encoding=""UTF-8""?><?qbposxml version=""2.0""?>")
            sbQuery.Append("<QBPOSXML><QBPOSXMLMsgsRq onError = ""stopOnError"">")
            sbQuery.Append("<ItemInventoryQueryRq requestID=""73931"">")
            ' The scan text is placed into the request as it is and compared with the Equal
            ' criterion.
            sbQuery.AppendFormat("<UPCFilter><MatchStringCriterion>Equal</MatchStringCriterion><UPC>{0}</UPC></UPCFilter>", Scan)
            sbQuery.Append("<IncludeRetElement>ListID</IncludeRetElement>")
            sbQuery.Append("</ItemInventoryQueryRq></QBPOSXMLMsgsRq></QBPOSXML>")

            ' Query inventory database for the inventory item
            Dim itemInven As String = _service.ProcessQBPOSXMLRequest(sbQuery.ToString)

            xmlItemDoc.LoadXml(itemInven)
            Dim itemInvens As Xml.XmlNodeList = xmlItemDoc.SelectNodes("//QBPOSXML/QBPOSXMLMsgsRs/ItemInventoryQueryRs/ItemInventoryRet") 'Evaluate the list of items found in the Item datafile
            If itemInvens.Count > 0 Then
                For Each tmpNode As Xml.XmlNode In itemInvens 'For each item found

                    ' Each returned item adds one, so a UPC shared by two items gives 2.
                    returnvalue += 1

                Next
            End If

        Catch ex As Exception
            WriteErrorLog(Now.ToString & " --- APP_Common.FindItemByUPC() --- " & ex.Message)
        End Try
        Return returnvalue
    End Function
#End Region

#Region " Custom Classes "

    ' --------------- custom data class for storing a 
    ' --------------- truck and its tare together into one object
    Public Class StoredTareInfo
        ''' <summary>
        ''' A UID of 0 means no truck; FindTruckTare and ParseTruckBarcode test this to tell a found
        ''' truck from a missing one.
        ''' </summary>
        Private _UID As Long
        ''' <summary>
        ''' The tare weight for the truck, read from its newest TruckTares row.
        ''' </summary>
        Private _TareValue As Double
        Private _TareDescription As String
        ''' <summary>
        ''' Holds the license plate in FindTruckTare results, and ParseTruckBarcode writes it into
        ''' the receipt comments as the truck ID.
        ''' </summary>
        Private _UniqueLookUp As String
        ''' <summary>
        ''' The customer ListID the truck is linked to; 0 means no link.
        ''' </summary>
        Private _CustomerListID As Long
        ''' <summary>
        ''' Converted from the DteRecorded text column when read from the database.
        ''' </summary>
        Private _TareRecordedDate As Date
        ''' <summary>
        ''' Read from the truck's AllowAutoUpdate column, where 1 means True.
        ''' </summary>
        Private _AllowAutoUpdate As Boolean
        Private _DontAttachToCustomer As Boolean


        Public Property CustomerListID As Long
            Get
                Return _CustomerListID
            End Get
            Set(value As Long)
                _CustomerListID = value
            End Set
        End Property
        Public Property UID As Long
            Get
                Return _UID
            End Get
            Set(value As Long)
                _UID = value
            End Set
        End Property
        Public Property TareValue As Double
            Get
                Return _TareValue
            End Get
            Set(value As Double)
                _TareValue = value
            End Set
        End Property
        Public Property TareRecordedDate As Date
            Get
                Return _TareRecordedDate
            End Get
            Set(value As Date)
                _TareRecordedDate = value
            End Set
        End Property
        Public Property UniqueLookUp As String
            Get
                Return _UniqueLookUp
            End Get
            Set(value As String)
                _UniqueLookUp = value
            End Set
        End Property
        Public Property TareDescription As String
            Get
                Return _TareDescription
            End Get
            Set(value As String)
                _TareDescription = value
            End Set
        End Property
        Public Property AllowAutoUpdate As Boolean
            Get
                Return _AllowAutoUpdate
            End Get
            Set(value As Boolean)
                _AllowAutoUpdate = value
            End Set
        End Property

        Public Property DontAttachToCustomer As Boolean
            Get
                Return _DontAttachToCustomer
            End Get
            Set(value As Boolean)
                _DontAttachToCustomer = value
            End Set
        End Property

        ''' <summary>
        ''' Resets the identifiers, description, tare value, date and flags, so UID becomes 0 to
        ''' mark "not found".
        ''' </summary>
        Public Sub Clear()
            _UID = 0
            _TareDescription = String.Empty
            _UniqueLookUp = String.Empty
            _TareRecordedDate = Nothing
            _TareValue = 0
            _AllowAutoUpdate = False
            _DontAttachToCustomer = False

        End Sub
    End Class
    ''' <summary>
    ''' Truck weighing data carried as text through a line's Desc2, filled by
    ''' ParseScaleFieldsFromItemDescription and written back by FormatTruckScaleLineItemDesc.
    ''' </summary>
    Public Class ScaleFields
        Private _TruckID As String
        Private _TimeIn As String
        Private _TimeOut As String
        ''' <summary>
        ''' Weights are text because they come from the description; NetWeight converts them only
        ''' when both are numeric.
        ''' </summary>
        Private _WeightIn As String
        Private _WeightOut As String
        Private _Origin As String
        Private _Destination As String
        ''' <summary>
        ''' The full description the fields were parsed from, reused by the short GW/T description
        ''' form.
        ''' </summary>
        Private _OriginalString As String

        Public Property TruckID As String
            Get
                Return _TruckID
            End Get
            Set(value As String)
                _TruckID = value
            End Set
        End Property
        Public Property TimeIn As String
            Get
                Return _TimeIn
            End Get
            Set(value As String)
                _TimeIn = value
            End Set
        End Property
        Public Property TimeOut As String
            Get
                Return _TimeOut
            End Get
            Set(value As String)
                _TimeOut = value
            End Set
        End Property
        Public Property WeightIn As String
            Get
                Return _WeightIn
            End Get
            Set(value As String)
                _WeightIn = value
            End Set
        End Property
        Public Property WeightOut As String
            Get
                Return _WeightOut
            End Get
            Set(value As String)
                _WeightOut = value
            End Set
        End Property
        Public Property Origin As String
            Get
                Return _Origin
            End Get
            Set(value As String)
                _Origin = value
            End Set
        End Property
        Public Property Destination As String
            Get
                Return _Destination
            End Get
            Set(value As String)
                _Destination = value
            End Set
        End Property
        Public Property OriginalString As String
            Get
                Return _OriginalString
            End Get
            Set(value As String)
                _OriginalString = value
            End Set
        End Property
        ''' <summary>
        ''' The absolute difference of the two weights, so the order of weighing does not matter: in
        ''' 18000 and out 52000 give 34000; it is 0 while either side is missing or not numeric.
        ''' </summary>
        Public ReadOnly Property NetWeight As String
            Get
                If IsNumeric(WeightIn) AndAlso IsNumeric(WeightOut) Then
                    ' The String-typed weights are converted implicitly for the subtraction, and
                    ' the result is returned as text.
                    Return Math.Abs(WeightIn - WeightOut)
                Else
                    Return 0
                End If
            End Get
        End Property
        ''' <summary>
        ''' Return the net weight converted into the given base unit of measure
        ''' </summary>
        ''' <param name="BaseUoM">BaseUoM to convert to</param>
        ''' <returns>Converted value</returns>
        Default Public ReadOnly Property ConvertedQty(BaseUoM As String) As Decimal
            Get
                ' The default property, so an instance called with a unit name returns the net
                ' weight in that unit, using the same divisors and rounding as
                ' FormatTruckScaleLineItemDesc.
                Dim returnValue As Decimal
                Select Case BaseUoM.ToLower
                    Case APP_Config.getAppSetting("TonUOM")
                        ' Example: a net weight of 34000 gives 17 for the ton unit.
                        returnValue = CDec(NetWeight / 2000)
                    Case APP_Config.getAppSetting("MetricTonUOM")
                        returnValue = CDec(NetWeight / 2204.6226218)
                    Case Else
                        returnValue = NetWeight
                End Select
                ' Rounded to five decimals; zero is returned unchanged.
                If returnValue <> 0 Then returnValue = Math.Round(returnValue, 5)
                Return returnValue
            End Get
        End Property
    End Class
    ''' <summary>
    ''' One parsed GS1-128 element: its tag and its value as an Object, which holds a String for the
    ''' GTIN, serial and unknown fields, a Date for the two dates and a Double for the net weight.
    ''' </summary>
    Friend Class GS1Field
        ''' <summary>
        ''' 1 to 2 digit number corresponding to defined fields.
        ''' </summary>
        Private _FieldType As GS1FieldType
        Private _Value As Object
        ''' <summary>
        ''' 1 to 2 digit number corresponding to defined fields.
        ''' </summary>
        Public Property FieldType As GS1FieldType
            Get
                Return _FieldType
            End Get
            Set(value As GS1FieldType)
                _FieldType = value
            End Set
        End Property

        Public Property Value() As Object
            Get
                Return _Value
            End Get
            Set(ByVal value As Object)
                _Value = value
            End Set
        End Property

    End Class


#End Region

End Module
