' Holds the serial-port settings, the command to send, the terminator characters and a named-group
' regular expression for reading one kind of scale. The constructor picks one setter from the
' ScaleTypes value, and that setter fills every private field at once. Afterwards the values can
' only be read through read-only properties, so each instance keeps one fixed configuration. Most
' setters use fixed values; the fallback path reads them from application settings. Command and
' terminator strings are written as semicolon-separated character codes and turned into text by
' CreateStringFromChrCodes.
Imports System.IO.Ports

Public Class Scale
    ''' <summary>
    ''' These fields are set only by the constructor's chosen setter. For No_Scale they keep their
    ''' defaults: zero numbers, enum value zero and Nothing strings.
    ''' </summary>
    Private _baudrate As Int32
    Private _databits As Int32
    Private _parity As Parity
    Private _stopbits As StopBits
    Private _readcommand As String
    Private _termchars As String
    Private _regex As String
    Private _ScaleID As String

    Private _Scaletype As ScaleTypes

    Public ReadOnly Property Name() As String
        Get
            ' Gives the enum member's name as text. For a cast integer that matches no ScaleTypes
            ' member, GetName returns Nothing.
            Return System.Enum.GetName(GetType(ScaleTypes), _Scaletype)
        End Get
    End Property

    Public ReadOnly Property BaudRate() As Int32
        Get
            Return _baudrate
        End Get
    End Property
    Public ReadOnly Property DataBits() As Int32
        Get
            Return _databits
        End Get
    End Property
    Public ReadOnly Property Parity() As Parity
        Get
            Return _parity
        End Get
    End Property
    Public ReadOnly Property StopBits() As StopBits
        Get
            Return _stopbits
        End Get
    End Property
    Public ReadOnly Property ReadCommand() As String
        Get
            Return _readcommand
        End Get
    End Property
    Public ReadOnly Property TermChars() As String
        Get
            Return _termchars
        End Get
    End Property
    Public ReadOnly Property RegEx() As String
        Get
            Return _regex
        End Get
    End Property
    Public ReadOnly Property ScaleID() As String
        Get
            Return _ScaleID
        End Get
    End Property
    Public ReadOnly Property Scaletype() As ScaleTypes
        Get
            Return _Scaletype
        End Get
    End Property

    ''' <summary>
    ''' A blank ScaleID gets a new Guid string as a generated id. In Visual Basic, string = treats
    ''' Nothing as equal to String.Empty, so a Nothing id also gets a Guid.
    ''' </summary>
    Sub New(scale_type As ScaleTypes, Optional ScaleID As String = "")
        _Scaletype = scale_type
        If ScaleID = String.Empty Then
            _ScaleID = Guid.NewGuid.ToString
        Else
            _ScaleID = ScaleID
        End If

        ' Select Case tries the listed members in order. No_Scale sets nothing. Custom, and any
        ' cast integer that matches no listed case, falls through to Case Else and loads the
        ' values from application settings.
        Select Case scale_type
            Case ScaleTypes.AND_Everest_Series
                set_AND_Everest()
            Case ScaleTypes.AND_FX_Series
                set_AND_FX()
            Case ScaleTypes.AveryWeighTronix_6712
                set_AWT_6712()
            Case ScaleTypes.AveryWeighTronix_67xx_Series
                set_AWT_67xx()
            Case ScaleTypes.AveryWeighTronix_37xx_Series
                set_AWT_37xx()
            Case ScaleTypes.Avery_7820
                set_Avery_7820()
            Case ScaleTypes.CAS_PD_Series_Type_2
                set_CAS_PD_M2()
            Case ScaleTypes.CAS_PD_Series_Type_2_15lb
                set_CAS_PD_M2_15()
            Case ScaleTypes.CAS_PD_Series_Type_5
                set_CAS_PD_M5()
            Case ScaleTypes.Detecto_ASP20
                set_Detecto_ASP20()
            Case ScaleTypes.GSE_560
                set_GSE_560()
            Case ScaleTypes.Honeywell_MS24x0
                set_HW_MS24x0()
            Case ScaleTypes.Honeywell_MS2xx0_Single_Cable
                set_HW_MS2xx0SC()
            Case ScaleTypes.Magellan_8500_Series
                set_DL_85xx()
            Case ScaleTypes.Mettler_Toledo__PS
                set_MT_PS()
            Case ScaleTypes.Mettler_Toledo_Ariva_S
                set_MT_ARIVA()
            Case ScaleTypes.Mettler_Toledo_JB_3002
                set_MT_JB()
            Case ScaleTypes.Mettler_Toledo_Viva_Series
                set_MT_VS()
            Case ScaleTypes.Mettler_Toledo_Viva_Series_OLD
                set_MT_VS_OLD()
            Case ScaleTypes.NCR_78xx_Series
                set_NCR_78xx()
            Case ScaleTypes.Ohaus_PAJGold_Series
                set_OH_PAJG()
            Case ScaleTypes.Ohaus_Scout_Pro
                set_OH_SP()
            Case ScaleTypes.RiceLake_TP_Series
                set_RL_TP()
            Case ScaleTypes.RiceLake_8201
                set_GE_Scale_RiceLake8201()
            Case ScaleTypes.SalterBrecknell_ESA_Series
                set_SB_ESA()
            Case ScaleTypes.SalterBrecknell_6710U
                set_SalterBrecknell_6710U()
            Case ScaleTypes.USA_Measurements_POS6
                set_USAM_POS6()
            Case ScaleTypes.No_Scale
                'DO NOTHING
            Case Else
                set_Custom()
        End Select
    End Sub
    ''' <summary>
    ''' Turns a list such as "13;10" into the two-character string carriage return + line feed. Each
    ''' piece is split on ';', converted with CInt and then with Chr, so a single code such as "3"
    ''' gives a one-character string. An empty or non-numeric piece makes CInt throw, so an empty
    ''' setting fails here.
    ''' </summary>
    Private Function CreateStringFromChrCodes(str As String) As String
        Dim _chrs() As String = str.Split(";")

        Dim _read As New System.Text.StringBuilder
        For x As Integer = 0 To _chrs.Length - 1
            _read.Append(Chr(CInt(_chrs(x))))
        Next
        Return (_read.ToString)
    End Function

    Private Sub set_Custom()
        ' These settings are assigned with implicit conversion from whatever getAppSetting
        ' returns. A value that cannot convert throws, and the fields after it stay unset.
        _baudrate = APP_Config.getAppSetting("BaudRate")
        _databits = APP_Config.getAppSetting("DataBits")
        ' Enum.Parse takes a member name or a numeric string; an unknown name throws
        ' ArgumentException.
        _parity = [Enum].Parse(GetType(Parity), APP_Config.getAppSetting("Parity"))
        _stopbits = [Enum].Parse(GetType(StopBits), APP_Config.getAppSetting("StopBits"))
        ' The command and terminator settings must hold semicolon-separated character codes, not
        ' literal text, because they go through CreateStringFromChrCodes.
        _readcommand = CreateStringFromChrCodes(APP_Config.getAppSetting("ReadCommand"))
        _termchars = CreateStringFromChrCodes(APP_Config.getAppSetting("CustomTermChars"))
        ' Named groups need < and >, which the settings may hold as &lt; and &gt;. Only those two
        ' entities are turned back; any other entity stays as written.
        _regex = APP_Config.getAppSetting("CustomRegEx").Replace("&lt;", "<").Replace("&gt;", ">")

    End Sub
    Private Sub set_AND_Everest()
        _baudrate = 9600
        _databits = 7
        _parity = Parity.Even
        _stopbits = StopBits.One
        _readcommand = CreateStringFromChrCodes("81;13;10")
        _termchars = CreateStringFromChrCodes("13;10")
        ' Example: "ST,+12.345 kg" followed by CR LF gives STABLE="ST", WEIGHT="12.345", UOM="kg".
        ' Any other one- or two-character prefix before the comma fills UNSTABLE instead. At least
        ' one whitespace character must separate the weight from the unit.
        _regex = "((?<STABLE>ST)|(?<UNSTABLE>.{1,2})),\+(?<WEIGHT>\d{1,6}\.\d{1,4})\s+(?<UOM>.{1,3})\r\n"
    End Sub
    Private Sub set_AND_FX()
        _baudrate = 2400
        _databits = 7
        _parity = Parity.Even
        _stopbits = StopBits.One
        _readcommand = CreateStringFromChrCodes("81;13;10")
        _termchars = CreateStringFromChrCodes("13;10")
        ' This is the same layout as the Everest pattern, with extra optional parts: an optional
        ' "xx," WEIGHTTYPE field, optional spaces around the weight, and an optional CR and LF at
        ' the end.
        _regex = "((?<STABLE>ST)|(?<UNSTABLE>.{1,2})),((?<WEIGHTTYPE>\w{1,2}),)?\+(\s+)?(?<WEIGHT>\d{1,6}\.\d{1,4})(\s+)?(?<UOM>\w{1,3})(\r)?(\n)?"
    End Sub
    Private Sub set_AWT_6712()
        _baudrate = 9600
        _databits = 7
        _parity = Parity.Even
        _stopbits = StopBits.One
        _readcommand = CreateStringFromChrCodes("87;13  ")
        _termchars = CreateStringFromChrCodes("3")
        ' The weight, unit and CR LF block is optional, so a reply with only a status field still
        ' matches. Because the STABLE branch is tried first, a status like 0p0 counts as stable,
        ' and other digit-p-digit status codes fall to UNSTABLE.
        _regex = "\x0A\s+((?<WEIGHT>\d{1,3}\.\d{1,4})(?<UOM>.{1,3})(\x0D\x0A)+)?((?<STABLE>[0,2]p0)|(?<UNSTABLE>\d{1,2}p\d))\x0D"
    End Sub
    Private Sub set_AWT_67xx()
        _baudrate = 9600
        _databits = 7
        _parity = Parity.Even
        _stopbits = StopBits.One
        _readcommand = CreateStringFromChrCodes("87;13")
        _termchars = CreateStringFromChrCodes("3")
        ' The status digits may follow an optional S. The two-digit code 00 is stable, and any
        ' other one or two digits count as unstable.
        _regex = "\x0A((?<WEIGHT>\d{1,3}\.\d{1,4})(?<UOM>.{1,3})(\x0D\x0A)+)?S?((?<STABLE>00)|(?<UNSTABLE>\d{1,2}))\x0D"
    End Sub
    Private Sub set_AWT_6720()
        _baudrate = 9600
        _databits = 7
        _parity = Parity.Even
        _stopbits = StopBits.One
        _readcommand = CreateStringFromChrCodes("87;13")
        _termchars = CreateStringFromChrCodes("03")
        _regex = "\x0A((?<WEIGHT>\d{1,3}\.\d{1,4})(?<UOM>.{1,3})(\x0D\x0A)+)?((?<STABLE>S[0,2]0)|(?<UNSTABLE>S\d+))\x0D"
    End Sub
    Private Sub set_AWT_37xx()
        _baudrate = 9600
        _databits = 8
        _parity = Parity.None
        _stopbits = StopBits.One
        _readcommand = CreateStringFromChrCodes("87;13")
        _termchars = CreateStringFromChrCodes("3")
        ' This allows up to three whitespace characters after the leading line feed, before the
        ' optional weight block.
        _regex = "\x0A\s{0,3}((?<WEIGHT>\d{1,3}\.\d{1,4})(?<UOM>.{1,3})(\x0D\x0A)+)?((?<STABLE>[0,2]0)|(?<UNSTABLE>\d{1,2}))\x0D"
    End Sub
    Private Sub set_Avery_7820()
        _baudrate = 9600
        _databits = 7
        _parity = Parity.Even
        _stopbits = StopBits.One
        _readcommand = CreateStringFromChrCodes("87;13")
        _termchars = CreateStringFromChrCodes("03")
        ' The UNSTABLE branch needs two or three digits. A two-digit status that is not matched by
        ' the STABLE class cannot match at all.
        _regex = "\x0A\s+((?<WEIGHT>\d{1,3}\.\d{1,4})(?<UOM>.{1,3})(\x0D\x0A)+)?((?<STABLE>[0,2]0)|(?<UNSTABLE>\d{1,2}\d))\x0D"
    End Sub

    Private Sub set_CAS_PD_M2()
        _baudrate = 9600
        _databits = 7
        _parity = Parity.Even
        _stopbits = StopBits.One
        ' The command is a single character with no terminator, unlike the Type 5 setter below.
        _readcommand = CreateStringFromChrCodes("87")
        _termchars = CreateStringFromChrCodes("13")
        ' ZERO must come before UNSTABLE, because \?. would also match "?P". Swapping them would
        ' report a zeroed scale as unstable. WEIGHT100 is exactly five digits with no decimal
        ' point.
        _regex = "\x02((?<ZERO>\?P)|(?<UNSTABLE>\?.)|(?<WEIGHT100>\d{5}))\x0d"
    End Sub
    Private Sub set_CAS_PD_M2_15()
        _baudrate = 9600
        _databits = 7
        _parity = Parity.Even
        _stopbits = StopBits.One
        _readcommand = CreateStringFromChrCodes("87")
        _termchars = CreateStringFromChrCodes("13")
        ' Only four digits are captured; the fifth digit before CR is matched but dropped. For
        ' example, digits 01234 give WEIGHT100="0123".
        _regex = "\x02((?<ZERO>\?P)|(?<UNSTABLE>\?.)|(?<WEIGHT100>\d{4}))\d\x0d"
    End Sub
    Private Sub set_CAS_PD_M5()
        _baudrate = 9600
        _databits = 7
        _parity = Parity.Even
        _stopbits = StopBits.One
        _readcommand = CreateStringFromChrCodes("87;13")
        _termchars = CreateStringFromChrCodes("3")
        ' Unlike the other Avery-style patterns, the weight block here is required, and the weight
        ' may have up to four whole digits.
        _regex = "\x0A(?<WEIGHT>\d{1,4}\.\d{1,4})(?<UOM>.{1,3})\x0D\x0AS?((?<STABLE>00)|(?<UNSTABLE>\d{1,2}))\x0D"
    End Sub
    Private Sub set_Detecto_ASP20()
        _baudrate = 9600
        _databits = 8
        _parity = Parity.None
        _stopbits = StopBits.One
        _readcommand = CreateStringFromChrCodes("05")
        _termchars = CreateStringFromChrCodes("13")
        ' WEIGHT may start with a minus sign. After the one-letter MODE, two spaces mean neither
        ' flag, CZ fills ZERO, and any other word fills UNSTABLE.
        _regex = ("(?<WEIGHT>(?:-)?(?=\s+)?\d+\.\d+)\s(?<UOM>\w{1,2})\s+(?<MODE>\w)\s(\s\s|(?<ZERO>CZ)|(?<UNSTABLE>\w+))")
    End Sub
    Private Sub set_GSE_560()
        _baudrate = 9600
        _databits = 7
        _parity = Parity.Even
        _stopbits = StopBits.One
        ' The code 0 makes the command a single character with code zero.
        _readcommand = CreateStringFromChrCodes("0")
        _termchars = CreateStringFromChrCodes("3")
        ' The weight here is whole digits only. UNSTABLE can match zero characters, so the group
        ' can take part in a match with an empty value.
        _regex = "\x021(?<UNSTABLE>[^\s\\]{0,2})\s{0,6}(?<WEIGHT>\d{1,6})\s+"
    End Sub
    Private Sub set_HW_MS24x0()
        _baudrate = 9600
        _databits = 7
        _parity = Parity.Space
        ' This is the only fixed setup here with Space parity. It uses two stop bits.
        _stopbits = StopBits.Two
        _readcommand = CreateStringFromChrCodes("87;13;10")
        _termchars = CreateStringFromChrCodes("3")
        _regex = "((?<WEIGHT>\d{1,3}\.\d{1,4})(?<UOM>.{1,3})(\x0D\x0A)+)?((?<STABLE>S[0,2]pp3)|(?<UNSTABLE>S[a-zA-Z0-9]{4}))"
    End Sub
    Private Sub set_HW_MS2xx0SC()
        _baudrate = 9600
        _databits = 8
        _parity = Parity.None
        _stopbits = StopBits.One
        _readcommand = CreateStringFromChrCodes("02;49;52;03;03")
        _termchars = CreateStringFromChrCodes("3")
        ' [0-9-[4]] is .NET character-class subtraction: every digit except 4. That keeps "14"
        ' followed by 4 for the weight form, so "144" plus four digits fills WEIGHT100, and "14"
        ' plus another digit fills UNSTABLE. LABEL is greedy, so it runs to the last matching
        ' delimiter in the text.
        _regex = "\x02(08B?.(?<LABEL>.+)\x03|144(?<WEIGHT100>\d{4})|14(?<UNSTABLE>[0-9-[4]]))"
    End Sub
    Private Sub set_DL_85xx()
        _baudrate = 9600
        _databits = 7
        _parity = Parity.Odd
        _stopbits = StopBits.One
        _readcommand = CreateStringFromChrCodes("83;49;52;13")
        _termchars = CreateStringFromChrCodes("13")
        ' This follows the same reply forms as the single-cable setup, but with an S prefix
        ' instead of a framing character, and with odd parity.
        _regex = "S(08.(?<LABEL>.+)|144(?<WEIGHT100>\d{4})|14(?<UNSTABLE>[0-9-[4]]))"
    End Sub
    Private Sub set_MT_PS()
        _baudrate = 9600
        _databits = 7
        _parity = Parity.Even
        _stopbits = StopBits.One
        _readcommand = CreateStringFromChrCodes("87")
        _termchars = CreateStringFromChrCodes("13")
        ' WEIGHT has a fixed form: three digits, a point, then two digits. Any reply whose second
        ' character is not a digit is read as UNSTABLE through the "?" branch.
        _regex = "\x02((?<WEIGHT>\d{3}\.\d{2})|(?<UNSTABLE>\?.))\x0d"
    End Sub
    Private Sub set_MT_ARIVA()
        _baudrate = 9600
        _databits = 7
        _parity = Parity.Even
        _stopbits = StopBits.One
        _readcommand = CreateStringFromChrCodes("87;13")
        _termchars = CreateStringFromChrCodes("3")
        ' The Viva setter uses identical settings. A stable reply is only digits and a two-letter
        ' unit, and UNSTABLE is S followed by a status character and more word characters.
        _regex = "((?<WEIGHT>\d{3}\.\d{2})(?<UOM>\w{2})|(?<UNSTABLE>S[1,3-9]\w+))"
    End Sub
    Private Sub set_MT_JB()
        _baudrate = 9600
        _databits = 8
        _parity = Parity.None
        _stopbits = StopBits.One
        _readcommand = CreateStringFromChrCodes("83;73;13;10")
        _termchars = CreateStringFromChrCodes("13;10")
        ' The group name UNSTABLE appears twice. .NET allows this, so either a space or D in the
        ' status position fills the same group, while S fills STABLE.
        _regex = "S\s((?<STABLE>S)|(?<UNSTABLE>\s)|(?<UNSTABLE>D))(\s+)(?<WEIGHT>\d{1,6}.\d{1,3})(\s)(?<UOM>\w{1,2})"
    End Sub
    Private Sub set_MT_VS()
        _baudrate = 9600
        _databits = 7
        _parity = Parity.Even
        _stopbits = StopBits.One
        _readcommand = CreateStringFromChrCodes("87;13")
        _termchars = CreateStringFromChrCodes("3")
        _regex = "((?<WEIGHT>\d{3}\.\d{2})(?<UOM>\w{2})|(?<UNSTABLE>S[1,3-9]\w+))"
    End Sub
    Private Sub set_MT_VS_OLD()
        _baudrate = 9600
        _databits = 7
        _parity = Parity.Even
        _stopbits = StopBits.One
        _readcommand = CreateStringFromChrCodes("87;13")
        ' This is the only setup with a two-code terminator that differs from the regex: the two
        ' terminator codes are read as a pair.
        _termchars = CreateStringFromChrCodes("02;63")
        _regex = "(?<WEIGHT>\d{2}\.\d{2})|(?<UNSTABLE>\x3f\x49)"
    End Sub
    Private Sub set_NCR_78xx()
        _baudrate = 9600
        _databits = 7
        _parity = Parity.Odd
        _stopbits = StopBits.One
        _readcommand = CreateStringFromChrCodes("49;52;03")
        _termchars = CreateStringFromChrCodes("03")
        ' This follows the same forms as the Honeywell single-cable pattern, without a leading
        ' frame byte. WEIGHT100 takes one to six digits.
        _regex = "(08(?<LABEL>.+)\x03|144(?<WEIGHT100>\d{1,6})|14(?<UNSTABLE>[0-9-[4]]))"
    End Sub
    Private Sub set_OH_PAJG()
        _baudrate = 9600
        _databits = 8
        _parity = Parity.None
        _stopbits = StopBits.One
        _readcommand = CreateStringFromChrCodes("80;13;10")
        _termchars = CreateStringFromChrCodes("13")
        ' This pattern captures only weight and unit; it has no stability or zero group.
        _regex = "(\s+)?(?<WEIGHT>\d{1,6}\.\d{1,4})(\s+)?(?<UOM>\w{1,3})(\r\n)?"
    End Sub
    Private Sub set_OH_SP()
        _baudrate = 2400
        _databits = 7
        _parity = Parity.None
        _stopbits = StopBits.One
        _readcommand = CreateStringFromChrCodes("80;13;10")
        _termchars = CreateStringFromChrCodes("13;10")
        ' UNSTABLE captures an optional "?" after the unit. When that character is absent, it
        ' takes part in the match with an empty value.
        _regex = "(\s+)?(?<WEIGHT>\d{1,6}\.\d{1,4})(\s+)(?<UOM>\w{1,5})(\s+)(?<UNSTABLE>\??)(\r\n)"
    End Sub
    Private Sub set_RL_TP()
        _baudrate = 1200
        _databits = 8
        _parity = Parity.None
        _stopbits = StopBits.Two
        ' Of all the fixed setups, this one uses the lowest baud rate, 1200, together with two
        ' stop bits.
        _readcommand = CreateStringFromChrCodes("79;56;13;10")
        _termchars = CreateStringFromChrCodes("13;10")
        ' 'Type -5d.dd-  ,1b,NN,L^CR^LF' 
        ' 'Sample ' +4.50lb ,20,L^CR^LF'
        _regex = "(?<POLARITY>[\+\-\w])(?<WEIGHT>\d{1,3}\.\d{1,2})(\/(?<PARITY>\d))?(\s)?(?<UOM>\w{1,2})(?<LIMIT>(\w|\s))(?<STABLE>\w)(\r\n)"
    End Sub
    Private Sub set_GE_Scale_RiceLake8201()
        _baudrate = 9600
        _databits = 8
        _parity = Parity.None
        _stopbits = StopBits.One
        ' The code 00 makes the command a single character with code zero.
        _readcommand = CreateStringFromChrCodes("00")
        _termchars = CreateStringFromChrCodes("13;10")
        ' UNSTABLE is named twice: a leading minus sign, or a non-whitespace status character,
        ' fills it. A whitespace status fills STABLE. WEIGHT is whole digits, followed by
        ' one-character UOM and GROSS fields.
        _regex = "\x02(?<UNSTABLE>-)?\s+(?<WEIGHT>\d{1,6})(?<UOM>\w)(?<GROSS>\w)((?<STABLE>\s)|(?<UNSTABLE>.))\x0D\x0A"
    End Sub
    Private Sub set_SB_ESA()
        _baudrate = 9600
        _databits = 8
        _parity = Parity.None
        _stopbits = StopBits.One
        _readcommand = CreateStringFromChrCodes("81;13;10")
        _termchars = CreateStringFromChrCodes("13;10")
        ' This uses the same reply pattern as the FX setter, but with 9600 baud and 8 data bits,
        ' no parity.
        _regex = "((?<STABLE>ST)|(?<UNSTABLE>.{1,2})),((?<WEIGHTTYPE>\w{1,2}),)?\+(\s+)?(?<WEIGHT>\d{1,6}\.\d{1,4})(\s+)?(?<UOM>\w{1,3})(\r)?(\n)?"
    End Sub
    Private Sub set_SalterBrecknell_6710U()
        _baudrate = 9600
        _databits = 7
        _parity = Parity.Even
        _stopbits = StopBits.One
        _readcommand = CreateStringFromChrCodes("87;13")
        _termchars = CreateStringFromChrCodes("03")
        ' Spaces after the leading line feed are optional. Any run of digits that the STABLE class
        ' does not take counts as UNSTABLE.
        _regex = "\x0A\s*((?<WEIGHT>\d{1,3}\.\d{1,4})(?<UOM>.{1,3})(\x0D\x0A)+)?((?<STABLE>[0,2]0)|(?<UNSTABLE>\d+))\x0D"
    End Sub
    Private Sub set_USAM_POS6()
        _baudrate = 9600
        _databits = 7
        _parity = Parity.Even
        _stopbits = StopBits.One
        _readcommand = CreateStringFromChrCodes("57")
        ' The terminator is the same two codes that close the regex, so a read that stops there
        ' ends on a full frame.
        _termchars = CreateStringFromChrCodes("03;04")
        ' The |.+ branch lets a frame with no weight still match, so only the status group is
        ' filled. One character before the closing codes is always consumed.
        _regex = "\x01\x02((?<STABLE>S)|(?<UNSTABLE>.))\s?((?<WEIGHT>\d{1,3}\.\d{1,4})(?<UOM>.{1,2})|.+).\x03\x04"
    End Sub

    ''' <summary>
    ''' The constructor has a case for every member except Custom, which reaches the settings-based
    ''' setter through Case Else.
    ''' </summary>
    Enum ScaleTypes
        AND_Everest_Series
        AND_FX_Series
        AveryWeighTronix_6712
        AveryWeighTronix_67xx_Series
        AveryWeighTronix_37xx_Series
        Avery_7820
        CAS_PD_Series_Type_2
        CAS_PD_Series_Type_2_15lb
        CAS_PD_Series_Type_5
        Detecto_ASP20
        GSE_560
        Honeywell_MS24x0
        Honeywell_MS2xx0_Single_Cable
        Magellan_8500_Series
        Mettler_Toledo__PS
        Mettler_Toledo_Ariva_S
        Mettler_Toledo_JB_3002
        Mettler_Toledo_Viva_Series
        Mettler_Toledo_Viva_Series_OLD
        NCR_78xx_Series
        Ohaus_PAJGold_Series
        Ohaus_Scout_Pro
        RiceLake_TP_Series
        RiceLake_8201
        SalterBrecknell_ESA_Series
        SalterBrecknell_6710U
        USA_Measurements_POS6
        No_Scale
        Custom
    End Enum
End Class
