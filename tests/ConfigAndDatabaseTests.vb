Imports System.Data.SQLite

''' <summary>
''' Gives each test its own settings folder: a config file with every default, as the add-on makes
''' on a first start, removed again when the test ends.
''' </summary>
Public MustInherit Class FreshConfig
    Implements IDisposable

    Protected ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N")) & "/"

    Protected Sub New()
        APP_Common.configDirPath = Folder
        APP_Common.configFilepath = Folder & "IntegratedScale.config"
        APP_Config.ValidateAppConfig(Folder, APP_Common.configFilepath)
    End Sub

    ''' <summary>Saves settings given as "Name=Value;Name=Value".</summary>
    Protected Sub Apply(settings As String)
        For Each pair In settings.Split({";"c}, StringSplitOptions.RemoveEmptyEntries)
            APP_Config.setAppSetting(pair.Split("="c)(0), pair.Split("="c)(1))
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        SQLiteConnection.ClearAllPools()
        Directory.Delete(Folder, True)
    End Sub

End Class

Public Class ConfigAndDatabaseTests
    Inherits FreshConfig

    <Fact>
    Public Sub ConfigRebuildForANewSettingKeepsTheOldValues()
        Apply("TagsContainWeight=True;SerialPort=/dev/ttyUSB-scale")
        ' A file from before ScaleModel was added to the defaults.
        Dim older = File.ReadAllText(APP_Common.configFilepath)
        File.WriteAllText(APP_Common.configFilepath, older.Replace("<ScaleModel>5000</ScaleModel>", ""))

        Assert.True(APP_Config.ValidateAppConfig(Folder, APP_Common.configFilepath))

        Assert.Equal("5000", APP_Config.getAppSetting("ScaleModel"))
        Assert.Equal("True", APP_Config.getAppSetting("TagsContainWeight"))
        Assert.Equal("/dev/ttyUSB-scale", APP_Config.getAppSetting("SerialPort"))
        Assert.True(File.Exists(Folder & "IntegratedScaleOld.config"))
    End Sub

    ''' <summary>A config file that cannot be written is reported, not taken as made.</summary>
    <Fact>
    Public Sub ConfigThatCannotBeWrittenFailsTheValidation()
        Dim blocked As String = Folder & "Blocked.config"
        Directory.CreateDirectory(blocked)

        Assert.False(APP_Config.ValidateAppConfig(Folder, blocked))
    End Sub

    ''' <summary>
    ''' An old file, with a version below 1.01 or none at all, is moved aside and rebuilt, and its
    ''' trucks and tares are copied over with their ids, so each tare still belongs to its truck.
    ''' </summary>
    <Theory>
    <InlineData("CREATE TABLE Schema_Version(Version TEXT); INSERT INTO Schema_Version VALUES ('1.00');")>
    <InlineData("")>
    Public Sub DatabaseRebuildCopiesTheOldRows(versionSql As String)
        Dim dbPath = APP_Config.getAppSetting("DBPath")
        Using db As New SQLiteConnection("Data Source=" & dbPath)
            db.Open()
            Run(db, versionSql &
                "CREATE TABLE Trucks(UID INTEGER PRIMARY KEY, Name TEXT, CustomerListID TEXT, LicensePlate TEXT);" &
                "CREATE TABLE TruckTares(UID INTEGER PRIMARY KEY, TrucksUID INTEGER, DteRecorded TEXT, TareValue REAL);" &
                "INSERT INTO Trucks VALUES (7, 'Blue Kenworth', '4001', 'ABC123');" &
                "INSERT INTO TruckTares VALUES (3, 7, '2024-03-01 08:00:00', 14200);")
        End Using

        Assert.True(APP_Config.TestDatabaseConnection(dbPath, Folder))

        Assert.True(File.Exists(Folder & "IntegratedScaleOld.db"))
        Using db As New SQLiteConnection("Data Source=" & dbPath)
            db.Open()
            Assert.Equal("1.01", Run(db, "SELECT Version FROM Schema_Version;"))
            Assert.Equal("Blue Kenworth ABC123 4001 14200.0", Run(db, "SELECT Name || ' ' || LicensePlate || ' ' || " &
                "CustomerListID || ' ' || TareValue FROM Trucks JOIN TruckTares ON Trucks.UID = TruckTares.TrucksUID;"))
        End Using
    End Sub

    Private Shared Function Run(db As SQLiteConnection, sql As String) As String
        Using command As New SQLiteCommand(sql, db)
            Return Convert.ToString(command.ExecuteScalar())
        End Using
    End Function

End Class
