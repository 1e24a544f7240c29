' Holds the read-only defaults that seed the settings file, plus fixed text shown to users.
' Setting values are strings because GetConfigDefaults writes them straight into XML. The
' serial-port values keep their own types and are converted there with CStr or Enum.GetName.
Imports System.IO.Ports
Imports System.Xml.XPath
Imports DeployLX.Licensing.v5
Imports Intuit.RSG.AddonContracts

Module APP_Constants

    ''' <summary>
    ''' Yes/no settings are stored as the strings True and False, the same text that CStr(True) and
    ''' CStr(False) produce in GetConfigDefaults.
    ''' </summary>
    Public ReadOnly AppConfig_FirstRun As String = "True"
    Public ReadOnly AppConfig_ValidLicense As String = "False"
    Public ReadOnly AppConfig_dispWelcome As String = "True"
    Public ReadOnly AppConfig_EnableIntegratedScale As String = "True"
    Public ReadOnly AppConfig_dispWeighedItemOptions As String = "False"
    Public ReadOnly AppConfig_dispRandomWeight As String = "False"
    Public ReadOnly AppConfig_dispHardwareOptions As String = "False"
    Public ReadOnly AppConfig_dispTruckScale As String = "False"
    Public ReadOnly AppConfig_dispStoredTares As String = "False"
    Public ReadOnly AppConfig_dispLicense As String = "False"
    Public ReadOnly AppConfig_dispComplete As String = "False"
    Public ReadOnly AppConfig_ScaleSearchField As String = "Desc2"
    Public ReadOnly AppConfig_ScaleSearchText As String = "by weight"
    Public ReadOnly AppConfig_ScaleUoMValue As String = String.Empty
    Public ReadOnly AppConfig_ScaleTimeoutValue As String = "500"
    Public ReadOnly AppConfig_StableWeightTimeout As String = "300"
    Public ReadOnly AppConfig_GlobalTare As String = "0.0"
    Public ReadOnly AppConfig_UseQuantityDiscounts As String = "False"
    Public ReadOnly AppConfig_QtyDiscAction As String = "Prompt"
    Public ReadOnly AppConfig_EnableDiscoScaleMode As String = "False"
    Public ReadOnly AppConfig_EnableRandomWeight As String = "True"
    Public ReadOnly AppConfig_UseReverseQtyCalc As String = "False"
    Public ReadOnly AppConfig_PromptForTare As String = "False"
    Public ReadOnly AppConfig_RecordTareInDesc As String = "False"
    Public ReadOnly AppConfig_AssumeDecimal As String = "False"
    Public ReadOnly AppConfig_AssumeDecimalLocation As String = "2"
    Public ReadOnly AppConfig_AllowManualTares As String = "True"


    ''' <summary>
    ''' Default serial setup for the scale: COM1, 9600 baud, 7 data bits, even parity, one stop bit.
    ''' </summary>
    Public ReadOnly HW_ScaleType As Scale.ScaleTypes = Scale.ScaleTypes.CAS_PD_Series_Type_2
    Public ReadOnly HW_SerialPort As String = "COM1"
    Public ReadOnly HW_BaudRate As Integer = 9600
    Public ReadOnly HW_DataBits As Integer = 7
    Public ReadOnly HW_Parity As Parity = Parity.Even
    Public ReadOnly HW_StopBits As StopBits = StopBits.One
    Public ReadOnly HW_ReadCommand As String = "87"
    Public ReadOnly HW_TermChars As String = "13"
    ''' <summary>
    ''' Default for CustomRegEx, with named groups ZERO, UNSTABLE and WEIGHT100, where WEIGHT100
    ''' matches exactly five digits. GetConfigDefaults replaces its angle brackets with entities
    ''' before it is written.
    ''' </summary>
    Public ReadOnly HW_RegEx As String = "\x02((?<ZERO>\?P)|(?<UNSTABLE>\?.)|(?<WEIGHT100>\d{5}))\x0d"

    Public ReadOnly IncompleteInterview_Msg As String = "You have not completed the Setup Interview." & vbCrLf & vbCrLf & "If you exit now, GarvoMex© may not have all the information necessary to function properly or in the best way for your store." & vbCrLf & vbCrLf & "Are you sure you want to exit?"
    Public ReadOnly IncompleteInterview_Title As String = "Setup Interview not complete"

    ''' <summary>
    ''' Format string for String.Format that takes six arguments, {0} to {5}. {2}, the higher unit
    ''' of measure, appears three times, and answering Yes picks its price, {4}.
    ''' </summary>
    Public ReadOnly QtyDiscPrompt_Msg As String = "The current Quantity ({0}) exactly matches the cut-off between UoM: {1} and UoM: {2}." & vbCrLf & vbCrLf & "The standard option is to charge at the higher unit of measure ({2}) price." & vbCrLf & vbCrLf & "Select" & vbCrLf & " 'Yes' to charge: {4}/per {5}  (the UoM: {2} price)" & vbCrLf & " -or-" & vbCrLf & " 'No' to charge: {3}/per {5}  (the UoM: {1} price)" & vbCrLf & vbCrLf & "You can disable this prompt in the 'Zenlenix Scale Settings' screen."
    Public ReadOnly QtyDiscPrompt_Title As String = "Unit of Measure Cutoff Quantity Detected"

    ''' <summary>
    ''' Sits under the all-users application data folder and ends in a backslash so the file name
    ''' can be appended directly, as the next line does.
    ''' </summary>
    Public ReadOnly UnrecognizedlogPath As String = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\Zenlenix Business\GarvoMex\"
    Public ReadOnly UnrecognizedlogFile As String = UnrecognizedlogPath & "unrecognizedlog.txt"

End Module
