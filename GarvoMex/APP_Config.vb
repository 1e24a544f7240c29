' Keeps the application's XML settings file and its SQLite database usable, and reads and writes
' single settings. ValidateAppConfig builds the settings file from GetConfigDefaults when it is
' absent. When any expected setting is missing, it moves the file aside as a backup and rebuilds
' it, and CreateConfigFile pulls each value back from that backup through getOldAppSetting.
' ValidateDatabase takes the database path from the settings, so it has to run after the settings
' file is valid; it either creates the database or checks its schema version, and a rebuild moves
' the old file aside, creates fresh tables and copies the rows back with UpdateDatabase. Failures
' are logged and turned into False or empty results instead of being thrown, except in
' CreateConfigFile, which rethrows.
Imports System.Xml
Imports System.IO
Imports System.IO.Ports
Imports System.Data.SQLite
Imports System.Text

Module APP_Config

    ''' <summary>
    ''' Overwrites the text of the first element with this tag name, loading and saving the whole
    ''' file on every call. If no such element exists, Item(0) is Nothing, the assignment throws,
    ''' the error is logged and the file is left as it was.
    ''' </summary>
    Public Sub setAppSetting(ByVal name As String, ByVal value As String)
        Try
            Dim doc As New XmlDocument()
            ' Keeps the indentation written by CreateConfigFile when the document is saved back.
            doc.PreserveWhitespace = True
            doc.Load(configFilepath)
            doc.GetElementsByTagName(name).Item(0).InnerText = value
            doc.Save(configFilepath)
        Catch ex As Exception
            WriteErrorLog(Now.ToString & " --- App_Config.setAppSetting() --- " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the text of the first element with this name. It returns an empty string when the
    ''' file can't be loaded or the element is missing, because Item(0) is then Nothing and reading
    ''' InnerText throws, which is logged. With duplicate names, the first one in the file wins.
    ''' </summary>
    Public Function getAppSetting(ByVal name As String) As String
        Dim retVal As String = String.Empty
        Try
            Dim xdoc As New XmlDocument
            xdoc.Load(configFilepath)
            Dim xelem As XmlElement = xdoc.GetElementsByTagName(name).Item(0)
            retVal = xelem.InnerText
        Catch ex As Exception
            WriteErrorLog(Now.ToString & " --- App_Config.getAppSetting() --- " & ex.Message)
        End Try

        Return retVal
    End Function

    ''' <summary>
    ''' Reads a setting from the backup file that ValidateAppConfig makes before regenerating the
    ''' config, so CreateConfigFile can carry user values forward. Any failure, including a missing
    ''' file or element, yields PassBackIfNull, and nothing is logged.
    ''' </summary>
    Public Function getOldAppSetting(ByVal name As String, ByVal PassBackIfNull As String) As String
        Dim retVal As String = String.Empty
        Try
            ' Uses the module-level configDirPath rather than a parameter, so this only finds the
            ' backup when the live file is IntegratedScale.config in that folder.
            If File.Exists(configDirPath & "IntegratedScaleOld.config") Then
                Dim xdoc As New XmlDocument
                xdoc.Load(configDirPath & "IntegratedScaleOld.config")
                Dim xelem As XmlElement = xdoc.GetElementsByTagName(name).Item(0)
                retVal = xelem.InnerText
            Else
                retVal = PassBackIfNull
            End If
        Catch ex As Exception
            retVal = PassBackIfNull
        End Try

        Return retVal
    End Function

    ''' <summary>
    ''' True when the file loads and holds an element with this tag, even an empty one. A missing
    ''' element makes Item(0) Nothing and the InnerText read throws, giving False. An unreadable
    ''' file also gives False, which makes ValidateAppConfig regenerate the file.
    ''' </summary>
    Private Function getAppSettingExists(ByVal name As String, ByVal tmpconfigFilepath As String) As Boolean
        Dim retVal As String = String.Empty
        Try
            Dim xdoc As New XmlDocument
            xdoc.Load(tmpconfigFilepath)
            Dim xelem As XmlElement = xdoc.GetElementsByTagName(name).Item(0)
            retVal = xelem.InnerText
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The parameters hide the module-level paths here, but getOldAppSetting and GetConfigDefaults,
    ''' which CreateConfigFile relies on, read configDirPath from outside, so callers should pass
    ''' the same paths. Returns False only when an exception escapes, after logging it.
    ''' </summary>
    Public Function ValidateAppConfig(ByVal configDirPath As String, ByVal configFilepath As String) As Boolean
        Try
            'Check to see if the correct folder structure exists, if not create it.
            If Not Directory.Exists(configDirPath) Then
                Directory.CreateDirectory(configDirPath)
            End If

            'Check to see if the config file exists, if not create it.
            If Not File.Exists(configFilepath) Then
                CreateConfigFile(configFilepath)
            Else
                'Check if the config file needs to be updated due to new/old settings
                Dim Regenerate As Boolean = False
                ' Comment entries have names containing spaces, which can't be XML element names,
                ' so they are skipped. The first real setting found missing is enough to force a
                ' rebuild.
                For Each config In GetConfigDefaults()
                    If Not config.IsComment Then
                        If Not getAppSettingExists(config.ConfigName, configFilepath) Then
                            Regenerate = True
                            Exit For
                        End If
                    End If
                Next

                ' The order matters. The earlier backup is deleted so File.Move can't fail on an
                ' existing target, and the move happens before CreateConfigFile so that every
                ' setting still present in the moved file keeps its value. Settings no longer in
                ' the defaults are dropped.
                If Regenerate Then
                    'Remove existing backup file
                    If File.Exists(configFilepath.Replace(".config", "Old.config")) Then
                        File.Delete(configFilepath.Replace(".config", "Old.config"))
                    End If
                    'Rename current .config to IntegratedScaleOld.config
                    File.Move(configFilepath, configFilepath.Replace(".config", "Old.config"))
                    'Create a new config file based on new defaults.
                    CreateConfigFile(configFilepath)
                End If
            End If

            Return True
        Catch ex As Exception
            WriteLocalLog(" --- App_Config.ValidateAppConfig() --- " & ex.Message, POSLoggerSeverity.Info)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Needs DBPath to be in the settings file already, so ValidateAppConfig must run first. A
    ''' missing database file is created fresh, with no old data copied. An existing one goes
    ''' through TestDatabaseConnection, which may rebuild it. The return value only says whether the
    ''' check ran without an exception; a failed database is reported through the message box
    ''' instead.
    ''' </summary>
    Public Function ValidateDatabase(ByVal configDirPath As String) As Boolean
        Try
            Dim LocalDataBaseLoc As String = getAppSetting("DBPath")
            Dim DatabaseOK As Boolean
            If Not File.Exists(LocalDataBaseLoc) Then
                DatabaseOK = CreateDatabase(LocalDataBaseLoc)
            Else
                DatabaseOK = TestDatabaseConnection(LocalDataBaseLoc, configDirPath)
            End If
            If Not DatabaseOK Then
                MsgBox(String.Format("GarvoMex is unable to connect to it's database. Please make sure you have access to {0}.", configDirPath))
            End If
            Return True
        Catch ex As Exception
            WriteLocalLog(" --- App_Config.ValidateDatabase() --- " & ex.Message, POSLoggerSeverity.Info)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Opens the database and reads its schema version. An older version, or any failure to open or
    ''' query (for example, no Schema_Version table), leads to a rebuild: the file is moved to
    ''' IntegratedScaleOld.db in LocalDataBaseDir, a new one is created, and the old rows are copied
    ''' in. LocalDataBaseDir must be the folder where UpdateDatabase looks for that backup.
    ''' </summary>
    Public Function TestDatabaseConnection(ByVal LocalDataBaseLoc As String, LocalDataBaseDir As String) As Boolean
        Dim command As SQLiteCommand = New SQLiteCommand()
        Dim db As SQLiteConnection = New SQLiteConnection()
        Dim r As SQLiteDataReader = Nothing
        Try
            ' A Boolean starts as False, so a Schema_Version table with no rows counts as up to
            ' date.
            Dim BadTable As Boolean ' initialize as False

            db.ConnectionString = "Data Source=" & LocalDataBaseLoc
            db.Open()
            command.Connection = db
            command.CommandType = CommandType.Text
            command.CommandText = "SELECT Version FROM Schema_Version;"
            r = command.ExecuteReader()

            ' Example: Version '1.00' gives 1.01 > 1.00, so BadTable is set and the database is
            ' rebuilt. '1.01', the value CreateDatabase writes, is kept. A Version that CDbl can't
            ' convert throws and takes the rebuild path in the handler.
            If r.HasRows Then
                If r.Read() Then
                    ' check Version >= 1.01
                    If 1.01 > CDbl(r("Version")) Then BadTable = True
                End If
            End If
            ' Everything is closed here, ahead of RenameCurrentDatabase, so the file is no longer
            ' in use by this connection when it is moved.
            r.Close()
            command.Dispose()
            db.Close()
            db.Dispose()


            If BadTable Then
                'If we had a table that was wrong then try to rebuild the database by first renaming the old one.
                RenameCurrentDatabase(LocalDataBaseLoc, LocalDataBaseDir)
                ' CreateDatabase's result isn't checked on this path, and the method still returns
                ' True.
                CreateDatabase(LocalDataBaseLoc)
                UpdateDatabase(LocalDataBaseLoc, LocalDataBaseDir)
            End If
            Return True
        Catch ex As Exception
            WriteErrorLog(Now.ToString & " --- App_Config.TestDatabaseConnection() ---  Test Of database Failed- Attempt to create database." & ex.Message)
            ' The file is let go before it is moved aside.
            If r IsNot Nothing Then r.Close()
            command.Dispose()
            db.Dispose()
            ' Same rebuild as above, but here CreateDatabase's result becomes the return value;
            ' UpdateDatabase's result is not used.
            Try
                RenameCurrentDatabase(LocalDataBaseLoc, LocalDataBaseDir)
                Dim res As Boolean = CreateDatabase(LocalDataBaseLoc)
                UpdateDatabase(LocalDataBaseLoc, LocalDataBaseDir)
                Return res
            Catch ex2 As Exception
                WriteErrorLog(Now.ToString & " --- App_Config.TestDatabaseConnection(2) --- Attempt to create database Failed - " & ex2.Message)
                Return False
            End Try

        End Try
    End Function

    ''' <summary>
    ''' Keeps a single backup: an earlier IntegratedScaleOld.db is deleted first so File.Move
    ''' doesn't fail on an existing target. Errors are only logged, and the caller goes on to
    ''' CreateDatabase either way.
    ''' </summary>
    Private Sub RenameCurrentDatabase(ByVal LocalDataBaseLoc As String, LocalDataBaseDir As String)
        'Remove the existing Backup Database file
        Try
            If File.Exists(LocalDataBaseDir & "IntegratedScaleOld.db") Then
                File.Delete(LocalDataBaseDir & "IntegratedScaleOld.db")
            End If
            File.Move(LocalDataBaseLoc, LocalDataBaseDir & "IntegratedScaleOld.db")
        Catch ex As Exception
            WriteLog(" ---App_Config.RenameCurrentDatabase() --- " & ex.Message, POSLoggerSeverity.Info)
        End Try
    End Sub

    ''' <summary>
    ''' Copies rows from the backup IntegratedScaleOld.db in configDirPath into the same-named
    ''' tables of the new database, attaching the backup under the schema name OldData. Returns
    ''' False, after logging, when an exception escapes the inner handlers.
    ''' </summary>
    Public Function UpdateDatabase(ByVal LocalDataBaseLoc As String, ByVal configDirPath As String) As Boolean
        Dim db As SQLiteConnection = New SQLiteConnection()
        Dim command As SQLiteCommand = New SQLiteCommand()
        Try
            'Open the new database
            db.ConnectionString = "Data Source=" & LocalDataBaseLoc
            db.Open()

            'Setup a connection back to the OLD database file.
            command.Connection = db
            command.CommandType = CommandType.Text
            Try
                command.CommandText = "ATTACH DATABASE @OldDatabase AS OldData;"
                ' The path is passed as a parameter, so characters such as quotes in it need no
                ' escaping in the SQL text.
                command.Parameters.AddWithValue("@OldDatabase", configDirPath & "IntegratedScaleOld.db")
                command.ExecuteNonQuery()
            Catch ex As Exception
                'This errors if we did not need to backup and this is a first time run... Ignore this error.
            End Try
            ' Cleared so the @OldDatabase value isn't carried into the later statements that reuse
            ' this command object.
            command.Parameters.Clear()

            'Get a list of database fields per table from the OLD database and then attempt to insert those fields into the identical fields on the NEW database.
            Dim sb As StringBuilder
            ' Only these three tables are copied; Schema_Version is not, so the new database keeps
            ' the version CreateDatabase wrote.
            Dim Tables As New List(Of String)
            Tables.Add("Trucks")
            Tables.Add("TruckTares")
            Tables.Add("TransactionLog")
            For Each table In Tables
                Dim fields As New List(Of String)
                sb = New StringBuilder()
                ' This query is used only for its column names: FieldCount and GetName describe
                ' the result even when the old table has no rows.
                sb.AppendFormat("SELECT * FROM OldData.{0};", table)
                command.CommandText = sb.ToString()
                Dim rdr As SQLiteDataReader = command.ExecuteReader()
                'Get a list of fields for this table.
                For i As Integer = 0 To rdr.FieldCount - 1
                    fields.Add(rdr.GetName(i))
                Next
                rdr.Close()
                Try
                    'Now using the list of fields from the OLD database attach and insert the appropriate fields into the new database.
                    If fields.Count > 0 Then
                        ' Builds one INSERT … SELECT that lists the old table's columns on both
                        ' sides. Example: old Trucks columns UID and Name give "INSERT INTO Trucks
                        ' (UID, Name) SELECT UID, Name FROM OldData.Trucks;", so UID values are
                        ' kept. If the new table lacks one of those columns, the statement fails
                        ' and that table's rows are skipped without a log entry.
                        sb = New StringBuilder()
                        sb.AppendFormat("INSERT INTO {0} ({1}", table, fields(0))
                        For f As Integer = 1 To fields.Count - 1
                            sb.AppendFormat(", {0}", fields(f))
                        Next
                        sb.AppendFormat(") SELECT {0}", fields(0))
                        For f As Integer = 1 To fields.Count - 1
                            sb.AppendFormat(", {0}", fields(f))
                        Next
                        sb.AppendFormat(" FROM OldData.{0};", table)
                        command.CommandText = sb.ToString()
                        command.ExecuteNonQuery()
                    End If
                Catch ex As Exception
                    ' Again errors here can be ignored as if this is the first time this function runs it will error...
                End Try
            Next
            'Now Detach the Old database file.
            Try
                command.CommandText = "DETACH DATABASE OldData;"
                command.ExecuteNonQuery()
            Catch ex As Exception
                ' Errors ignored.
            End Try

            command.Dispose()
            db.Close()
            db.Dispose()

            Return True
        Catch ex As Exception
            WriteLog(" ---App_Config.UpdateDatabase() --- " & ex.Message, POSLoggerSeverity.Info)
            command.Dispose()
            db.Dispose()
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Creates the tables on a new or empty file and stamps schema version 1.01; opening a path
    ''' with no file creates it. The result is True only when Trucks and TruckTares and their
    ''' indexes were all created, and the Schema_Version and TransactionLog results don't count. Run
    ''' against a database that already has these tables, the CREATE TABLE statements fail and are
    ''' logged by CreateTable, giving False.
    ''' </summary>
    Public Function CreateDatabase(ByVal LocalDataBaseLoc As String) As Boolean
        Try
            Dim db As SQLiteConnection = New SQLiteConnection()
            db.ConnectionString = "Data Source=" & LocalDataBaseLoc
            db.Open()
            Dim ver, trucks, truckTares As Boolean
            Dim sb As StringBuilder
            sb = New StringBuilder()
            sb.Append("CREATE TABLE Schema_Version(")
            sb.Append("Version  TEXT);")
            ver = CreateTable(db, sb.ToString())
            sb = New StringBuilder()
            sb.Append("INSERT INTO Schema_Version (Version) VALUES ('1.01')")
            ' CreateTable runs any non-query, so it also carries out this INSERT. The value 1.01
            ' is the lowest version TestDatabaseConnection accepts.
            ver = CreateTable(db, sb.ToString())

            'Trucks
            sb = New StringBuilder()
            sb.Append("CREATE TABLE Trucks(")
            sb.Append("UID INTEGER PRIMARY KEY AUTOINCREMENT, ")
            sb.Append("DteAdded TEXT, ")
            sb.Append("Name TEXT, ")
            sb.Append("CustomerListID TEXT, ")
            sb.Append("AllowAutoUpdate INTEGER, ")
            sb.Append("DontAttachToCustomer INTEGER, ")
            ' Because LicensePlate is UNIQUE, inserting a second truck with the same plate fails,
            ' and so does copying old rows that repeat a plate.
            sb.Append("LicensePlate TEXT UNIQUE);")
            trucks = CreateTable(db, sb.ToString())
            sb = New StringBuilder()
            ' The index is only attempted after its table exists, and its outcome replaces the
            ' flag, so a failed index also makes CreateDatabase return False.
            If trucks Then
                sb.Append("CREATE INDEX indTrucksUID ON Trucks(UID);")
                trucks = CreateTable(db, sb.ToString())
            End If
            'Truck Tares
            sb = New StringBuilder()
            sb.Append("CREATE TABLE TruckTares(")
            sb.Append("UID INTEGER PRIMARY KEY AUTOINCREMENT, ")
            sb.Append("TrucksUID INTEGER, ")
            sb.Append("DteRecorded TEXT, ")
            sb.Append("TareValue REAL);")
            truckTares = CreateTable(db, sb.ToString())
            sb = New StringBuilder()
            If truckTares Then
                sb.Append("CREATE INDEX indTruckTaresDteRecorded ON TruckTares(DteRecorded);")
                truckTares = CreateTable(db, sb.ToString())
            End If

            'Transaction Log
            sb = New StringBuilder()
            sb.Append("CREATE TABLE TransactionLog(")
            sb.Append("UID INTEGER PRIMARY KEY AUTOINCREMENT, ")
            sb.Append("TxnListID INTEGER, ")
            sb.Append("DocumentNumber TEXT, ")
            sb.Append("DteRecorded TEXT, ")
            sb.Append("ItemName TEXT, ")
            sb.Append("TagNumber TEXT, ")
            sb.Append("WeightIn REAL, ")
            sb.Append("TimeIn TEXT, ")
            sb.Append("WeightOut REAL, ")
            sb.Append("TimeOut TEXT")
            sb.Append("); ")
            Dim transactionLog As Boolean = CreateTable(db, sb.ToString())

            db.Close()
            db = Nothing

            If trucks And truckTares Then
                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            WriteErrorLog(Now.ToString & " --- App_Config.CreateDatabase() --- " & ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Runs one statement on the open connection and reports success as a Boolean, logging the
    ''' error on failure. The caller's connection stays open.
    ''' </summary>
    Private Function CreateTable(ByRef conn As SQLiteConnection, sql As String) As Boolean
        Try

            Dim command As SQLiteCommand = conn.CreateCommand()
            command.CommandText = sql
            command.ExecuteNonQuery()
            command.Dispose()
            Return True
        Catch ex As Exception
            WriteErrorLog(Now.ToString & " --- App_Config.CreateTable() --- " & ex.Message)
            Return False
        End Try
    End Function

    'Note: Must check in GetSettingsFromFile() if there is a setting enabled when we pull data from the config.
    'That function is checking by the name in the first field of the setting to ascertain the id, therefore the names
    'must be unique. If two setting have the same name the program progresses unpredictably.
    Private Function GetConfigDefaults() As ConfigDefaultList
        ' Builds the ordered list that both the config file layout and ValidateAppConfig's check
        ' follow; entries with IsComment set become XML comments whose text is the name. An entry
        ' added here is missing from existing config files, so the next ValidateAppConfig
        ' regenerates them and carries the other values over.
        Dim localDataBasePath As String = configDirPath & "IntegratedScale.db"
        Return New ConfigDefaultList() From {New ConfigDefault("FirstRun", AppConfig_FirstRun, False),
                                             New ConfigDefault("DebugMode", "False", False),
                                             New ConfigDefault("DBPath", localDataBasePath, False),
                                             New ConfigDefault("dispWelcome", AppConfig_dispWelcome, False),
                                             New ConfigDefault("dispWeighedItemOptions", AppConfig_dispWeighedItemOptions, False),
                                             New ConfigDefault("dispHardwareOptions", AppConfig_dispHardwareOptions, False),
                                             New ConfigDefault("dispRandomWeight", AppConfig_dispRandomWeight, False),
                                             New ConfigDefault("dispTruckScale", AppConfig_dispTruckScale, False),
                                             New ConfigDefault("dispStoredTares", AppConfig_dispStoredTares, False),
                                             New ConfigDefault("dispLicense", AppConfig_dispLicense, False),
                                             New ConfigDefault("dispComplete", AppConfig_dispComplete, False),
                                             New ConfigDefault("ScaleSearchField", AppConfig_ScaleSearchField, False),
                                             New ConfigDefault("ScaleSearchText", AppConfig_ScaleSearchText, False),
                                             New ConfigDefault("ScaleUoMValue", AppConfig_ScaleUoMValue, False),
                                             New ConfigDefault("ScaleTimeoutValue", AppConfig_ScaleTimeoutValue, False),
                                             New ConfigDefault("StableWeightTimeout", AppConfig_StableWeightTimeout, False),
                                             New ConfigDefault("GlobalTare", AppConfig_GlobalTare, False),
                                             New ConfigDefault("UseQuantityDiscounts", AppConfig_UseQuantityDiscounts, False),
                                             New ConfigDefault("QtyDiscAction", AppConfig_QtyDiscAction, False),
                                             New ConfigDefault("EnableDiscoScaleMode", AppConfig_EnableDiscoScaleMode, False),
                                             New ConfigDefault("PromptForTare", AppConfig_PromptForTare, False),
                                             New ConfigDefault("TareWindowFocusDelay", "300", False),
                                             New ConfigDefault("RecordTareInDesc", AppConfig_RecordTareInDesc, False),
                                             New ConfigDefault("AssumeDecimal", AppConfig_AssumeDecimal, False),
                                             New ConfigDefault("AssumeDecimalLocation", AppConfig_AssumeDecimalLocation, False),
                                             New ConfigDefault("AllowManualTares", AppConfig_AllowManualTares, False),
                                             New ConfigDefault("TonUOM", "tons", False),
                                             New ConfigDefault("MetricTonUOM", "metric tons", False),
                                             New ConfigDefault("EnableScale", AppConfig_EnableIntegratedScale, False),
                                             New ConfigDefault("ScaleType", [Enum].GetName(GetType(Scale.ScaleTypes), HW_ScaleType), False),
                                             New ConfigDefault("SerialPort", HW_SerialPort, False),
                                             New ConfigDefault("BaudRate", CStr(HW_BaudRate), False),
                                             New ConfigDefault("DataBits", CStr(HW_DataBits), False),
                                             New ConfigDefault("Parity", [Enum].GetName(GetType(Parity), HW_Parity), False),
                                             New ConfigDefault("StopBits", [Enum].GetName(GetType(StopBits), HW_StopBits), False),
                                             New ConfigDefault("ReadCommand", HW_ReadCommand, False),
                                             New ConfigDefault("CustomTermChars", HW_TermChars, False),
                                             New ConfigDefault("CustomRegEx", HW_RegEx.Replace("<", "&lt;").Replace(">", "&gt;"), False),
                                             New ConfigDefault("TareSortOrder", "Trucks.LicensePlate", False),
                                             New ConfigDefault("DecimalPlaces", "2", False),
                                             New ConfigDefault("NTEP Features", "", True),
                                             New ConfigDefault("DisableNTEPFeatures", CStr(False), False),
                                             New ConfigDefault("ScaleCapacity", String.Empty, False),
                                             New ConfigDefault("ScaleUOM", String.Empty, False),
                                             New ConfigDefault("ScaleAccuracy", String.Empty, False),
                                             New ConfigDefault("Random Weight Settings", "", True),
                                             New ConfigDefault("EnableRandomWeight", CStr(True), False),
                                             New ConfigDefault("UseExpandedTotalPrice", CStr(False), False),
                                             New ConfigDefault("UseExpandedTotalPriceItemSKU", CStr(False), False),
                                             New ConfigDefault("LookupMatchingUPC", CStr(False), False),
                                             New ConfigDefault("EnableCustomLotTrackingFormat", CStr(False), False),
                                             New ConfigDefault("TagsContainWeight", "False", False),
                                             New ConfigDefault("UseReverseQtyCalc", CStr(True), False),
                                             New ConfigDefault("UsePriceEnforcement", CStr(True), False),
                                             New ConfigDefault("TagsIncludeTax", CStr(False), False),
                                             New ConfigDefault("ThreeDecimalPlaceRandomWeight", CStr(False), False),
                                             New ConfigDefault("VoucherTagsContainWeight", CStr(False), False),
                                             New ConfigDefault("VoucherThreeDecimalPlaceRandomWeight", CStr(False), False),
                                             New ConfigDefault("VoucherUseReverseQtyCalc", CStr(True), False),
                                             New ConfigDefault("VoucherUsePriceEnforcement", CStr(True), False),
                                             New ConfigDefault("VoucherTagsIncludeTax", CStr(False), False),
                                             New ConfigDefault("RoundCalculatedQty", CStr(True), False),
                                             New ConfigDefault("VoucherFieldUsedToCalcQty", "QBPrc1", False),
                                             New ConfigDefault("ForceScaleWindowFocus", CStr(True), False),
                                             New ConfigDefault("Scrap Functions", "", True),
                                             New ConfigDefault("AllowScrapFunctions", CStr(False), False),
                                             New ConfigDefault("ScrapItemNumberField", "BulkItemNumber", False),
                                             New ConfigDefault("SurchargeSearchText", "surcharge", False),
                                             New ConfigDefault("SurchargePercentFieldName", "InvnUDF1", False),
                                             New ConfigDefault("TruckScaleMode", "Selling", False),
                                             New ConfigDefault("DaysTillTareExpires", "0", False),
                                             New ConfigDefault("EnableOriginDestination", CStr(False), False),
                                             New ConfigDefault("SoConversionDelay", CStr(5), False),
                                             New ConfigDefault("ScaleIP", String.Empty, False),
                                             New ConfigDefault("ScalePort", "20304", False),
                                             New ConfigDefault("ScaleModel", "5000", False)}
    End Function

    ''' <summary>
    ''' Writes the whole file from scratch, replacing any file already at the path. Each setting's
    ''' value comes from the backup through getOldAppSetting and falls back to the default, so a
    ''' first run that finds a leftover backup also reuses its values.
    ''' </summary>
    Private Sub CreateConfigFile(ByVal configFilepath As String)
        Dim writer As XmlTextWriter = Nothing
        Try
            'Build a config file that mirrors Contracts.Hardware.Scale settings
            writer = New XmlTextWriter(configFilepath, Nothing)
            ' Indented output puts each setting on its own line, and setAppSetting keeps that
            ' whitespace on later saves.
            writer.Formatting = Formatting.Indented
            writer.WriteStartDocument()
            writer.WriteStartElement("ApplicationConfiguration")

            For Each config In GetConfigDefaults()
                If config.IsComment Then
                    writer.WriteComment(config.ConfigName)
                Else
                    writer.WriteElementString(config.ConfigName, getOldAppSetting(config.ConfigName, config.DefaultValue))
                End If
            Next
            writer.WriteEndElement()
            writer.WriteEndDocument()

            writer.Close()
        Catch ex As Exception
            ' The file is let go and the failure goes on to ValidateAppConfig, which reports it.
            If writer IsNot Nothing Then writer.Close()
            Throw
        End Try
    End Sub

End Module
