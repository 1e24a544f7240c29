Imports Intuit.RSG.AddonContracts.Host
Imports DeployLX.Licensing.v5

''' <summary>
''' State shared by the add-on's buttons, workers, scan handlers and forms for the life of the host
''' process.
''' </summary>
Public Module APP_Globals

    'The POS window and its last known placement
    Public POShandle As IntPtr
    Public POSplacement As WINDOWPLACEMENT
    Public POSTop, POSLeft, POSRight, POSwidth, POSheight, POSshwcmd As Integer

    'The latest documents the host handed on
    Public CachedReceiptEntity As IPOSEntity
    Public CachedVoucherEntity As IPOSEntity

    Public IntegratedScaleLicenseIsValid As Boolean
    Public LicAllowsTruckScaleFeatures As Boolean
    Public IsUsingUOM As Boolean
    Public stopThread As Boolean
    Public _gReceiptWorkerIsRunning As Boolean
    Public SODelayThreadExists As Boolean
    Public AvailableUnits As List(Of String)
    Public _gTruckScaleMode As String
    Friend gPromptedTareValue As New StoredTareInfo

    'Handles of the add-on's own windows, so the scale window stays on top of them
    Public SimpleTareHandle As IntPtr
    Public TruckTareHandle As IntPtr
    Public PromptDisplayHandle As IntPtr
    Public WeightPromptHandle As IntPtr

    Public SetupInterview As frmSetupInterview
    Public WeightPrompt As frmWeightPrompt
    Public EditSerialSettings As frmEditSerialSettings
    Public Progress As frmProgress

    'Licensing
    Public _license As SecureLicense
    Public UseLicensing As Boolean = True
    Public timedExpire As Date
    Public App_Name As String = "GarvoMex"

    'Receipt worker counters: created so far, and not yet disposed
    Public RWCount As Integer
    Public RWCurrent As Integer

End Module
