Option Strict On
Option Explicit On
Imports System.Windows.Forms
''' <summary>
''' Every constant here is a bare number that the data tables store in place of a name. Changing a
''' value therefore re-points every table row that holds the old number. Each series runs densely
''' from 0 with no repeats, so a new entry takes the next number at the end of its series.
''' </summary>
Module Named_Constants

#Region "Menu titles"
    'These constants are used in .MENU_TITLE fields of MMatrix tables.
    Public Const MENU_MAIN As Byte = 0
    ''' <summary>
    ''' MENU_MAIN holds 0, so a .MENU_TITLE of 0 names the main menu. Unlike the NAM, MES, COMMAND
    ''' and TITLE series, this series has no Blank entry at 0.
    ''' </summary>
    Public Const MENU_CALIB As Byte = 1
    Public Const MENU_TOOLS As Byte = 2
    ''' <summary>
    ''' MENU_SETUPPASSWORDS = 3 and MENU_PASSWORDS = 6 are separate menu rows. Putting the other
    ''' constant in a .MENU_TITLE still compiles, because both are Byte constants, but the row then
    ''' names the other menu.
    ''' </summary>
    Public Const MENU_SETUPPASSWORDS As Byte = 3
    ''' <summary>
    ''' MENU_HELP = 4 has a title-series counterpart TITLE_Help_Menu = 30 and a name-series
    ''' counterpart NAM_HELP = 5. Each number belongs to its own kind of field, so none can replace
    ''' another.
    ''' </summary>
    Public Const MENU_HELP As Byte = 4
    Public Const MENU_READING As Byte = 5
    Public Const MENU_PASSWORDS As Byte = 6
    Public Const MENU_DISPLAY As Byte = 7
    ''' <summary>
    ''' The system stem has two menus, MENU_SYSTEM = 8 and MENU_ADP_SYSTEM = 43, and the title
    ''' series has its own TITLE_System_Menu = 23. The three values share nothing beyond the stem.
    ''' </summary>
    Public Const MENU_SYSTEM As Byte = 8
    ''' <summary>
    ''' MENU_TIMEDATE = 9 matches neither NAM_TIMEDATE = 32 nor TITLE_Time_Date = 24, although all
    ''' three carry the same stem.
    ''' </summary>
    Public Const MENU_TIMEDATE As Byte = 9
    ''' <summary>
    ''' MENU_COMM = 10 and MENU_COMMCNC = 60 are distinct menus. The CNC menus sit at 60, 61 and 63,
    ''' split by MENU_NETWORKSETTINGS at 62, so they form no single run.
    ''' </summary>
    Public Const MENU_COMM As Byte = 10
    Public Const MENU_TRACE As Byte = 11
    ''' <summary>
    ''' The printer stem appears in four series: MENU_PRINTER = 12, TITLE_Printer_Menu = 26,
    ''' NAM_PRINTER = 39 and VAL_PRINTER = 115. Picking the constant by the prefix that matches the
    ''' field being filled keeps a row pointing at the intended entry.
    ''' </summary>
    Public Const MENU_PRINTER As Byte = 12
    ''' <summary>
    ''' MENU_SERIAL = 13 differs from TITLE_Serial_Menu = 27 and from the setting choice VAL_SERIAL
    ''' = 116.
    ''' </summary>
    Public Const MENU_SERIAL As Byte = 13
    ''' <summary>
    ''' MENU_ADDSCALE = 14 and TITLE_Add_new_scale = 19 share a meaning in their names only. Their
    ''' numbers differ by 5, and no rule in this module links them.
    ''' </summary>
    Public Const MENU_ADDSCALE As Byte = 14
    ''' <summary>
    ''' MENU_LIMIT is singular, while NAM_LIMITS = 54 and TITLE_Limits = 11 are plural. Each
    ''' constant has to be spelt exactly as declared here.
    ''' </summary>
    Public Const MENU_LIMIT As Byte = 15
    Public Const MENU_METHODS As Byte = 16
    ''' <summary>
    ''' MENU_TEMP = 17 and NAM_TEMP = 91 share a stem but not a series. A .MENU_TITLE takes 17, and
    ''' a .MNAME_IDENT takes 91.
    ''' </summary>
    Public Const MENU_TEMP As Byte = 17
    ''' <summary>
    ''' The plain method data menus 18, 19 and 20 pair by name with the AD menus 33, 34 and 35. Each
    ''' pair differs by 15 (18 to 33, 19 to 34, 20 to 35), but that gap is only a feature of the
    ''' listing. A menu appended at 77 does not keep it.
    ''' </summary>
    Public Const MENU_METHODDATA As Byte = 18
    Public Const MENU_METHODDATAACID As Byte = 19
    Public Const MENU_METHODDATAOFFSET As Byte = 20
    ''' <summary>
    ''' MENU_SELSTDSCALE = 21 and MENU_SELSCALE = 22 are neighbours with similar names. Typing one
    ''' for the other still compiles and moves the row to the other menu.
    ''' </summary>
    Public Const MENU_SELSTDSCALE As Byte = 21
    Public Const MENU_SELSCALE As Byte = 22
    ''' <summary>
    ''' MENU_DEFAULT = 23 is followed by MENU_SETUPDEFAULTSTD at 24, but its sibling
    ''' MENU_SETUPDEFAULTCFR sits apart at 31. The two setup-default menus are not adjacent.
    ''' </summary>
    Public Const MENU_DEFAULT As Byte = 23
    Public Const MENU_SETUPDEFAULTSTD As Byte = 24
    ''' <summary>
    ''' The user menus fill 25 to 30 in one run: USERS, USERRIGHTS, SELUSER, SELUSERRFID,
    ''' CUSTSECURITY and SETUPUSERS. The ADP user-rights menu stands apart at MENU_ADP_USERRIGHTS =
    ''' 45.
    ''' </summary>
    Public Const MENU_USERS As Byte = 25
    Public Const MENU_USERRIGHTS As Byte = 26
    Public Const MENU_SELUSER As Byte = 27
    Public Const MENU_SELUSERRFID As Byte = 28
    Public Const MENU_CUSTSECURITY As Byte = 29
    Public Const MENU_SETUPUSERS As Byte = 30
    Public Const MENU_SETUPDEFAULTCFR As Byte = 31
    ''' <summary>
    ''' MENU_METHODDATASTD = 32 is a fourth plain method data menu. It is not adjacent to the first
    ''' three at 18 to 20, so range checks over 18 to 20 miss it.
    ''' </summary>
    Public Const MENU_METHODDATASTD As Byte = 32
    Public Const MENU_METHODDATAAD As Byte = 33
    Public Const MENU_METHODDATAADACID As Byte = 34
    Public Const MENU_METHODDATAADOFFSET As Byte = 35
    ''' <summary>
    ''' MENU_OFFSETCONSTS = 36 shares no value with the title entries that mention offsets,
    ''' TITLE_Offsets = 33 and TITLE_Correction_Offsets = 43.
    ''' </summary>
    Public Const MENU_OFFSETCONSTS As Byte = 36
    ''' <summary>
    ''' The secondary reading stem has three numbers in three series: MENU_SECREADING = 37,
    ''' TITLE_Secondary_Reading = 44 and NAM_SECREADING = 171.
    ''' </summary>
    Public Const MENU_SECREADING As Byte = 37
    ''' <summary>
    ''' MENU_AUS32SETTINGS = 38 is the last plain menu before the ADP block at 39. The title entry
    ''' with the same stem is TITLE_AUS32_Settings = 45, and the name texts NAM_AUS32_NP, _WBI and
    ''' _F sit at 263 to 265.
    ''' </summary>
    Public Const MENU_AUS32SETTINGS As Byte = 38
    ''' <summary>
    ''' The ADP menus 39 to 45 are separate rows from the plain menus with the same stem, e.g.
    ''' MENU_CALIB = 1 and MENU_ADP_CALIB = 39. The ADP6 menus from 64 onward form a third group.
    ''' </summary>
    Public Const MENU_ADP_CALIB As Byte = 39
    ''' <summary>
    ''' No fixed offset turns a plain menu into its ADP twin. Calibration gives 39 − 1 = 38 and
    ''' tools gives 40 − 2 = 38, but reading gives 41 − 5 = 36, display 42 − 7 = 35, system 43 − 8 =
    ''' 35, printer 44 − 12 = 32 and user rights 45 − 26 = 19.
    ''' </summary>
    Public Const MENU_ADP_TOOLS As Byte = 40
    Public Const MENU_ADP_READING As Byte = 41
    Public Const MENU_ADP_DISPLAY As Byte = 42
    Public Const MENU_ADP_SYSTEM As Byte = 43
    Public Const MENU_ADP_PRINTER As Byte = 44
    Public Const MENU_ADP_USERRIGHTS As Byte = 45
    ''' <summary>
    ''' The six method selection menus run from 46 to 51, with no suffix and then SR, CON, PU, PI
    ''' and PC. Those five suffixes recur in the ADP6 method data menus at 67 to 71, in the same
    ''' order and each 20 higher (47 to 67, 51 to 71).
    ''' </summary>
    Public Const MENU_SELMETHOD As Byte = 46
    Public Const MENU_SELMETHODSR As Byte = 47
    Public Const MENU_SELMETHODCON As Byte = 48
    Public Const MENU_SELMETHODPU As Byte = 49
    Public Const MENU_SELMETHODPI As Byte = 50
    Public Const MENU_SELMETHODPC As Byte = 51
    ''' <summary>
    ''' The five settings menus from 52 to 56 have title entries TITLE_Purity_Settings = 46 to
    ''' TITLE_Per_Change_Settings = 50 in the same order. Each menu is 6 higher than its title (52 −
    ''' 46 = 6, 56 − 50 = 6), but the gap holds only inside this run.
    ''' </summary>
    Public Const MENU_PURITYSETTINGS As Byte = 52
    Public Const MENU_SPECROTSETTINGS As Byte = 53
    Public Const MENU_CONCSETTINGS As Byte = 54
    Public Const MENU_PERINVSUCSETTINGS As Byte = 55
    Public Const MENU_PERCHSETTINGS As Byte = 56
    Public Const MENU_300READING As Byte = 57
    ''' <summary>
    ''' The record stem has four numbers: MENU_RECORD = 58 for .MENU_TITLE, COMMAND_Record = 33 for
    ''' .COMMAND_CODE, NAM_RECORD = 221 for .MNAME_IDENT, and TITLE_Record_Menu = 51 in the title
    ''' series.
    ''' </summary>
    Public Const MENU_RECORD As Byte = 58
    ''' <summary>
    ''' MENU_USB = 59 differs from TITLE_USB_Menu = 52, NAM_USB = 215 and VAL_USB = 117.
    ''' </summary>
    Public Const MENU_USB As Byte = 59
    Public Const MENU_COMMCNC As Byte = 60
    Public Const MENU_TOOLSCNC As Byte = 61
    ''' <summary>
    ''' MENU_NETWORKSETTINGS = 62, TITLE_Network_Menu = 53, NAM_NETWORK = 223 and VAL_NETWORK = 119
    ''' all carry different numbers.
    ''' </summary>
    Public Const MENU_NETWORKSETTINGS As Byte = 62
    ''' <summary>
    ''' The display stem has three menus, MENU_DISPLAY = 7, MENU_ADP_DISPLAY = 42 and
    ''' MENU_DISPLAYCNC = 63. The title series has one entry, TITLE_Display_Menu = 22.
    ''' </summary>
    Public Const MENU_DISPLAYCNC As Byte = 63
    ''' <summary>
    ''' Method data menus are spread over three ranges: 18 to 20, 32 to 35, and 64 to 71 plus 76. No
    ''' single numeric range covers all of them.
    ''' </summary>
    Public Const MENU_ADP6_METHODDATA As Byte = 64
    ''' <summary>
    ''' MENU_ADP6_METHODDATAAD_A = 65 and _X = 66 carry letter suffixes. The SR to PC suffixes
    ''' follow at 67 to 71, and MENU_ADP6_METHODDATAADSRM stands alone at 76.
    ''' </summary>
    Public Const MENU_ADP6_METHODDATAAD_A As Byte = 65
    Public Const MENU_ADP6_METHODDATAAD_X As Byte = 66
    Public Const MENU_ADP6_METHODDATAADSR As Byte = 67
    Public Const MENU_ADP6_METHODDATAADCON As Byte = 68
    Public Const MENU_ADP6_METHODDATAADPU As Byte = 69
    Public Const MENU_ADP6_METHODDATAADPI As Byte = 70
    Public Const MENU_ADP6_METHODDATAADPC As Byte = 71
    Public Const MENU_ADP6_RESOLUTIONS As Byte = 72
    ''' <summary>
    ''' Five reading menus exist: MENU_READING = 5, MENU_SECREADING = 37, MENU_ADP_READING = 41,
    ''' MENU_300READING = 57 and MENU_ADP6_READING = 73.
    ''' </summary>
    Public Const MENU_ADP6_READING As Byte = 73
    ''' <summary>
    ''' MENU_ADP6_SETUP = 74 is the one menu whose name ends in SETUP. The menus starting with
    ''' SETUP, at 3, 24, 30 and 31, are other rows, and NAM_SETUP = 3 and TITLE_Setup = 4 belong to
    ''' other series.
    ''' </summary>
    Public Const MENU_ADP6_SETUP As Byte = 74
    ''' <summary>
    ''' Four tools menus exist: MENU_TOOLS = 2, MENU_ADP_TOOLS = 40, MENU_TOOLSCNC = 61 and
    ''' MENU_ADP6_TOOLS = 75.
    ''' </summary>
    Public Const MENU_ADP6_TOOLS As Byte = 75
    ''' <summary>
    ''' This is the last menu number, so the next new menu takes 77. Menu numbers are Byte, so the
    ''' series can grow only up to 255.
    ''' </summary>
    Public Const MENU_ADP6_METHODDATAADSRM As Byte = 76

#End Region

#Region "Names"

    'These constants are used in .MNAME_IDENT fields.
    Public Const NAM_BLANK As Integer = 0
    ''' <summary>
    ''' Name numbers are Integer because this series already runs past 255, up to 434. With Option
    ''' Strict On, declaring them As Byte would not compile for the upper values.
    ''' </summary>
    Public Const NAM_CALIBRATION As Integer = 1
    ''' <summary>
    ''' Some numbers coincide across series: MENU_CALIB and NAM_CALIBRATION are both 1, and
    ''' MENU_TOOLS and NAM_TOOLS are both 2. The match ends at 3, where MENU_SETUPPASSWORDS and
    ''' NAM_SETUP differ, so a menu number never stands in for a name number.
    ''' </summary>
    Public Const NAM_TOOLS As Integer = 2
    Public Const NAM_SETUP As Integer = 3
    Public Const NAM_INFORMATION As Integer = 4
    Public Const NAM_HELP As Integer = 5
    ''' <summary>
    ''' NAM_ZERO = 6 and NAM_SPAN = 7 are adjacent. NAM_SPANONLY sits far off at 247, and
    ''' NAM_ZEROINGINSTR sits at 319.
    ''' </summary>
    Public Const NAM_ZERO As Integer = 6
    Public Const NAM_SPAN As Integer = 7
    ''' <summary>
    ''' NAM_UNDO = 8 is a name text. The message parts with a related stem, MES_UNDOCALIBNM_0 to _2,
    ''' sit at 277 to 279 in the message series.
    ''' </summary>
    Public Const NAM_UNDO As Integer = 8
    ''' <summary>
    ''' NAM_REPORT = 9 differs from NAM_MAINTREPORT = 289, NAM_REPORTNO = 292 and the message
    ''' MES_CALIBREPORT = 110.
    ''' </summary>
    Public Const NAM_REPORT As Integer = 9
    ''' <summary>
    ''' NAM_FREE10 and NAM_FREE11 keep 10 and 11 in the run. Giving either number a new meaning
    ''' changes how any stored row still holding it is read.
    ''' </summary>
    Public Const NAM_FREE10 As Integer = 10
    Public Const NAM_FREE11 As Integer = 11
    ''' <summary>
    ''' NAM_SETUPWIZARD = 12 differs from TITLE_Setup_Wizard = 32. The wizard step texts are the
    ''' MES_SETWIZ entries starting at 53.
    ''' </summary>
    Public Const NAM_SETUPWIZARD As Integer = 12
    ''' <summary>
    ''' NAM_SAVEDRESULTS = 13 differs from NAM_SAVEDRESULT = 87, NAM_SAVEDRESULTOPTS = 249 and
    ''' NAM_SAVEDRESULTPRINTER = 366.
    ''' </summary>
    Public Const NAM_SAVEDRESULTS As Integer = 13
    ''' <summary>
    ''' The methods stem has three numbers: NAM_METHODS = 14, MENU_METHODS = 16 and COMMAND_Methods
    ''' = 3.
    ''' </summary>
    Public Const NAM_METHODS As Integer = 14
    Public Const NAM_PASSWORDS As Integer = 15
    Public Const NAM_DISPLAY As Integer = 16
    Public Const NAM_READING As Integer = 17
    Public Const NAM_SYSTEM As Integer = 18
    ''' <summary>
    ''' NAM_OPERATOR = 19 and NAM_SUPERVISOR = 20 are adjacent. NAM_SUPERVISORSETTINGS = 317 and
    ''' NAM_SUPERVISORONLY = 349 are separate entries further on.
    ''' </summary>
    Public Const NAM_OPERATOR As Integer = 19
    Public Const NAM_SUPERVISOR As Integer = 20
    Public Const NAM_HEADER As Integer = 21
    Public Const NAM_TEMPERATURE As Integer = 22
    ''' <summary>
    ''' NAM_QUALITY = 23 and NAM_QUAL = 92 are two texts with one stem. Choosing one or the other
    ''' changes which text a row names.
    ''' </summary>
    Public Const NAM_QUALITY As Integer = 23
    ''' <summary>
    ''' NAM_READINGINFO = 24 differs from NAM_READING = 17, NAM_READINGS = 106 and the message parts
    ''' MES_PDFREADINFO_0 to _4 at 354 to 358.
    ''' </summary>
    Public Const NAM_READINGINFO As Integer = 24
    Public Const NAM_CONFIGURATION As Integer = 25
    ''' <summary>
    ''' NAM_RECURRANCE = 26, VAL_READRECURRANCE = 4 and TITLE_Recurrance = 15 all use this spelling.
    ''' A search under any other spelling will not find them.
    ''' </summary>
    Public Const NAM_RECURRANCE As Integer = 26
    Public Const NAM_RESOL As Integer = 27
    Public Const NAM_APPLCORRECTIONS As Integer = 28
    ''' <summary>
    ''' NAM_SCALES = 29 differs from NAM_SCALE = 50, NAM_SCALECOLON = 102 and NAM_SCALER = 129.
    ''' </summary>
    Public Const NAM_SCALES As Integer = 29
    ''' <summary>
    ''' NAM_TEMPCOMPS = 30 differs from NAM_TEMPCOMP = 51 and NAM_TC = 90. VAL_STDTEMPCOMP = 7
    ''' belongs to the value series and goes in .SETTING fields.
    ''' </summary>
    Public Const NAM_TEMPCOMPS As Integer = 30
    ''' <summary>
    ''' NAM_LANGUAGE = 31 is a name text, and VAL_LANGUAGES = 13 is the setting value with the same
    ''' stem. The language message parts are MES_CHANGELANG_0 and _1 at 7 and 8.
    ''' </summary>
    Public Const NAM_LANGUAGE As Integer = 31
    Public Const NAM_TIMEDATE As Integer = 32
    ''' <summary>
    ''' NAM_COMMUNICATIONS = 33 differs from MENU_COMM = 10 and TITLE_Comms_Menu = 25.
    ''' </summary>
    Public Const NAM_COMMUNICATIONS As Integer = 33
    ''' <summary>
    ''' NAM_TRACEABILITY = 34 differs from MENU_TRACE = 11 and TITLE_Traceability = 28.
    ''' </summary>
    Public Const NAM_TRACEABILITY As Integer = 34
    ''' <summary>
    ''' NAM_TEMPCONTROL = 35 differs from TITLE_Temp_Control = 29 and from the setting value
    ''' VAL_TEMPMODE = 51.
    ''' </summary>
    Public Const NAM_TEMPCONTROL As Integer = 35
    Public Const NAM_DATEFORMAT As Integer = 36
    ''' <summary>
    ''' NAM_SUMMERTIME = 37 and NAM_SETCLOCK = 38 are adjacent. The clock messages MES_CLOCKSET = 18
    ''' and MES_SETCLOCKDOTS = 285 live in the message series.
    ''' </summary>
    Public Const NAM_SUMMERTIME As Integer = 37
    Public Const NAM_SETCLOCK As Integer = 38
    ''' <summary>
    ''' Four name texts carry the printer word: NAM_PRINTER = 39, NAM_NETWORKPRINTER = 229,
    ''' NAM_SELECTPRINTER = 273 and NAM_SAVEDRESULTPRINTER = 366.
    ''' </summary>
    Public Const NAM_PRINTER As Integer = 39
    Public Const NAM_SERIALPORT As Integer = 40
    Public Const NAM_BAUDRATE As Integer = 41
    Public Const NAM_WORDLEN As Integer = 42
    ''' <summary>
    ''' NAM_BATCHCODE = 43 differs from NAM_BATCH = 70 and from the setting value VAL_BATCHFORMAT =
    ''' 53.
    ''' </summary>
    Public Const NAM_BATCHCODE As Integer = 43
    Public Const NAM_AUTOINCR As Integer = 44
    Public Const NAM_LOGUSER As Integer = 45
    ''' <summary>
    ''' NAM_MODE = 46 differs from NAM_MODEMETHOD = 147, NAM_MODECONFIG = 245, NAM_MODEMENU = 288
    ''' and the key code COMMAND_Mode = 32.
    ''' </summary>
    Public Const NAM_MODE As Integer = 46
    ''' <summary>
    ''' NAM_SERIAL1 = 47 and NAM_PARALLEL = 48 are adjacent name texts. Neither is a setting value;
    ''' the port choices in .SETTING fields come from the VAL series.
    ''' </summary>
    Public Const NAM_SERIAL1 As Integer = 47
    Public Const NAM_PARALLEL As Integer = 48
    Public Const NAM_RECAFTERREAD As Integer = 49
    Public Const NAM_SCALE As Integer = 50
    Public Const NAM_TEMPCOMP As Integer = 51
    Public Const NAM_SETTEMP As Integer = 52
    ''' <summary>
    ''' NAM_STABILITY = 53 differs from NAM_STABLE = 141, TITLE_Stability = 10 and the setting value
    ''' VAL_STABPAR = 41.
    ''' </summary>
    Public Const NAM_STABILITY As Integer = 53
    ''' <summary>
    ''' NAM_LIMITS = 54 and NAM_LIMITDATA = 139 are separate texts. The title series has
    ''' TITLE_Limits = 11 and TITLE_Limits_Data = 21.
    ''' </summary>
    Public Const NAM_LIMITS As Integer = 54
    Public Const NAM_USEMETHODS As Integer = 55
    Public Const NAM_HIDENORMAL As Integer = 56
    Public Const NAM_SELTYPE As Integer = 57
    Public Const NAM_PRINTLIST As Integer = 58
    ''' <summary>
    ''' NAM_CHANGEPIN = 59 differs from NAM_CHANGEPASSWORD = 414, and NAM_PIN = 397 differs from
    ''' NAM_PASSWORD = 415.
    ''' </summary>
    Public Const NAM_CHANGEPIN As Integer = 59
    ''' <summary>
    ''' NAM_ALTER = 60 and NAM_DELETE = 61 are adjacent. NAM_DELETEMETHOD = 133 and NAM_DELETINGITEM
    ''' = 418 are separate texts.
    ''' </summary>
    Public Const NAM_ALTER As Integer = 60
    Public Const NAM_DELETE As Integer = 61
    ''' <summary>
    ''' NAM_FROMLIBRARY = 62 and NAM_FROMDATA = 63 are one pair, and NAM_FROMUSB = 250 and
    ''' NAM_FROMNET = 251 are a second pair far later in the series.
    ''' </summary>
    Public Const NAM_FROMLIBRARY As Integer = 62
    Public Const NAM_FROMDATA As Integer = 63
    Public Const NAM_NUMFORMAT As Integer = 64
    Public Const NAM_PARAMETER As Integer = 65
    ''' <summary>
    ''' NAM_LOWERLIMIT = 66, NAM_UPPERLIMIT = 67 and NAM_TOLERANCE = 68 run consecutively, directly
    ''' after NAM_PARAMETER = 65.
    ''' </summary>
    Public Const NAM_LOWERLIMIT As Integer = 66
    Public Const NAM_UPPERLIMIT As Integer = 67
    Public Const NAM_TOLERANCE As Integer = 68
    Public Const NAM_DISABLEPRESSER As Integer = 69
    Public Const NAM_BATCH As Integer = 70
    ''' <summary>
    ''' NAM_OPER = 71 differs from NAM_OPERATOR = 19 and NAM_OPERSHORT = 242.
    ''' </summary>
    Public Const NAM_OPER As Integer = 71
    Public Const NAM_SCALEADDED As Integer = 72
    ''' <summary>
    ''' The scale texts NAM_SELSCALE, NAM_ALTERSCALE and NAM_NEWSCALE at 73 to 75 pair by name with
    ''' NAM_SELTC, NAM_ALTERTC and NAM_NEWTC at 80 to 82, each 7 higher (73 + 7 = 80).
    ''' NAM_ALTERPROFILE and NAM_NEWPROFILE at 85 and 86 have their select text apart, at
    ''' NAM_SELPROFILE = 169.
    ''' </summary>
    Public Const NAM_SELSCALE As Integer = 73
    Public Const NAM_ALTERSCALE As Integer = 74
    Public Const NAM_NEWSCALE As Integer = 75
    ''' <summary>
    ''' Six texts carry the name word: NAM_NAME = 76, NAM_CHANGENAME = 83, NAM_USERNAME = 160,
    ''' NAM_ACTUALNAME = 161 and NAM_FILENAME = 252, plus MES_NAMEIDNOTVALID in the message series.
    ''' </summary>
    Public Const NAM_NAME As Integer = 76
    ''' <summary>
    ''' NAM_CONSTANT = 77 and NAM_CONSTANTS = 103 are separate texts. COMMAND_Const = 31 is a key
    ''' code, not a name.
    ''' </summary>
    Public Const NAM_CONSTANT As Integer = 77
    ''' <summary>
    ''' The colon texts are NAM_OFFSETCOLON = 78, NAM_EQUATIONCOLON = 79, NAM_SCALECOLON = 102,
    ''' NAM_METHODCOLON = 138, NAM_IDCOLON = 248 and NAM_PROGRESSCOLON = 333. Their plain forms,
    ''' such as NAM_OFFSET = 128 and NAM_EQUATION = 345, are other rows.
    ''' </summary>
    Public Const NAM_OFFSETCOLON As Integer = 78
    Public Const NAM_EQUATIONCOLON As Integer = 79
    Public Const NAM_SELTC As Integer = 80
    Public Const NAM_ALTERTC As Integer = 81
    Public Const NAM_NEWTC As Integer = 82
    Public Const NAM_CHANGENAME As Integer = 83
    Public Const NAM_CONFIRMPIN As Integer = 84
    Public Const NAM_ALTERPROFILE As Integer = 85
    Public Const NAM_NEWPROFILE As Integer = 86
    Public Const NAM_SAVEDRESULT As Integer = 87
    Public Const NAM_OF As Integer = 88
    ''' <summary>
    ''' NAM_TIME = 89, NAM_DATE = 136 and NAM_TIMEDATE = 32 are three separate texts.
    ''' </summary>
    Public Const NAM_TIME As Integer = 89
    Public Const NAM_TC As Integer = 90
    ''' <summary>
    ''' NAM_TEMP = 91 differs from NAM_TEMPERATURE = 22, NAM_SETTEMP = 52 and NAM_SETDEGC = 243.
    ''' </summary>
    Public Const NAM_TEMP As Integer = 91
    Public Const NAM_QUAL As Integer = 92
    Public Const NAM_DECERROR As Integer = 93
    Public Const NAM_SELECTMETH As Integer = 94
    ''' <summary>
    ''' NAM_DEFAULT, NAM_DEFAULTCONFIRM and NAM_DEFAULTSUCCESS run consecutively from 95 to 97. The
    ''' default stem also appears as MENU_DEFAULT = 23, TITLE_Default_Menu = 36 and COMMAND_Default
    ''' = 43.
    ''' </summary>
    Public Const NAM_DEFAULT As Integer = 95
    Public Const NAM_DEFAULTCONFIRM As Integer = 96
    Public Const NAM_DEFAULTSUCCESS As Integer = 97
    ''' <summary>
    ''' NAM_SAVINGDATA = 98 and NAM_SAVEFACTDATA = 100 are separated by NAM_MEMFULL = 99.
    ''' </summary>
    Public Const NAM_SAVINGDATA As Integer = 98
    Public Const NAM_MEMFULL As Integer = 99
    Public Const NAM_SAVEFACTDATA As Integer = 100
    Public Const NAM_VALUE As Integer = 101
    Public Const NAM_SCALECOLON As Integer = 102
    Public Const NAM_CONSTANTS As Integer = 103
    Public Const NAM_FREE104 As Integer = 104
    ''' <summary>
    ''' NAM_INSTR = 105 and NAM_INSTRUMENT = 405 are separate texts.
    ''' </summary>
    Public Const NAM_INSTR As Integer = 105
    Public Const NAM_READINGS As Integer = 106
    ''' <summary>
    ''' NAM_CLEANPRISM = 107 is a single name text. The message parts MES_CLEANPRISM_0 and _1 sit at
    ''' 39 and 40 in the message series.
    ''' </summary>
    Public Const NAM_CLEANPRISM As Integer = 107
    Public Const NAM_CONFIGDISP As Integer = 108
    ''' <summary>
    ''' NAM_SAVEDRESTITLE, NAM_SAVEDRESQTY and NAM_SAVEDRESFREE run from 109 to 111.
    ''' NAM_SAVEDRESFREE is a named entry, not one of the NAM_FREEnn placeholders.
    ''' </summary>
    Public Const NAM_SAVEDRESTITLE As Integer = 109
    Public Const NAM_SAVEDRESQTY As Integer = 110
    Public Const NAM_SAVEDRESFREE As Integer = 111
    ''' <summary>
    ''' NAM_AUTOCALIB = 112 is a name text. The three parts MES_AUTOCALLOGIN_0 to _2 at 130 to 132
    ''' are messages.
    ''' </summary>
    Public Const NAM_AUTOCALIB As Integer = 112
    Public Const NAM_SERIALCOMMAND As Integer = 113
    ''' <summary>
    ''' NAM_ADJUSTINGLEDS = 114 differs from the message MES_ADJUSTINGLIGHT = 401.
    ''' </summary>
    Public Const NAM_ADJUSTINGLEDS As Integer = 114
    ''' <summary>
    ''' NAM_MIN, NAM_MAX, NAM_MEAN and NAM_STDDEV run from 115 to 118. NAM_PRINTSTATS = 143 and the
    ''' eight parts MES_PRINTSTATS_0 to _7 at 326 to 333 are separate entries.
    ''' </summary>
    Public Const NAM_MIN As Integer = 115
    Public Const NAM_MAX As Integer = 116
    Public Const NAM_MEAN As Integer = 117
    Public Const NAM_STDDEV As Integer = 118
    ''' <summary>
    ''' NAM_PRINTING = 119, NAM_PLEASEWAIT = 120 and NAM_STARTINGUP = 121 are consecutive.
    ''' MES_STARTINGUPXOFX = 273 is a message, not this name text.
    ''' </summary>
    Public Const NAM_PRINTING As Integer = 119
    Public Const NAM_PLEASEWAIT As Integer = 120
    Public Const NAM_STARTINGUP As Integer = 121
    ''' <summary>
    ''' Like NAM_FREE10, the FREE entries at 104, 122, 125 and 127 keep their numbers. A new meaning
    ''' for one of them applies to every row that still holds it.
    ''' </summary>
    Public Const NAM_FREE122 As Integer = 122
    Public Const NAM_LOGMAINT As Integer = 123
    ''' <summary>
    ''' NAM_SPREAD = 124 differs from the message MES_TEMPSPREADAIM = 296.
    ''' </summary>
    Public Const NAM_SPREAD As Integer = 124
    Public Const NAM_FREE125 As Integer = 125
    ''' <summary>
    ''' NAM_NOTE = 126 sits between NAM_FREE125 and NAM_FREE127, so 125 to 127 is not a free run.
    ''' </summary>
    Public Const NAM_NOTE As Integer = 126
    Public Const NAM_FREE127 As Integer = 127
    ''' <summary>
    ''' NAM_OFFSET = 128 differs from NAM_AUTOOFFSET = 173, NAM_AUTOOFFSETAPPLIED = 174 and
    ''' NAM_OFFSETCOLON = 78.
    ''' </summary>
    Public Const NAM_OFFSET As Integer = 128
    Public Const NAM_SCALER As Integer = 129
    ''' <summary>
    ''' NAM_PREPAIRING = 130 is a name text, and MES_PREPAIRSECLEFT = 295 is a message with the same
    ''' stem.
    ''' </summary>
    Public Const NAM_PREPAIRING As Integer = 130
    Public Const NAM_DISABLED As Integer = 131
    ''' <summary>
    ''' NAM_PRESSERTYPE = 132 differs from NAM_DISABLEPRESSER = 69.
    ''' </summary>
    Public Const NAM_PRESSERTYPE As Integer = 132
    Public Const NAM_DELETEMETHOD As Integer = 133
    Public Const NAM_MULTI_POINT As Integer = 134
    Public Const NAM_SETTINGSDOTDOTDOT As Integer = 135
    ''' <summary>
    ''' NAM_SETTINGSDOTDOTDOT = 135 differs from NAM_SETTINGS = 323 and from the key code
    ''' COMMAND_Settings = 44.
    ''' </summary>
    Public Const NAM_DATE As Integer = 136
    ''' <summary>
    ''' NAM_CALIBPOINT = 137 differs from the messages MES_AIMPOINT = 12 and MES_APPLYMIDPOINT =
    ''' 127.
    ''' </summary>
    Public Const NAM_CALIBPOINT As Integer = 137
    Public Const NAM_METHODCOLON As Integer = 138
    Public Const NAM_LIMITDATA As Integer = 139
    ''' <summary>
    ''' NAM_METHODLIST = 140 is a name text. The messages MES_OUTPUTMETHODLIST = 245 and
    ''' MES_UNABLEPDFMETHODLIST_0 to _3 at 246 to 249 are separate entries.
    ''' </summary>
    Public Const NAM_METHODLIST As Integer = 140
    Public Const NAM_STABLE As Integer = 141
    ''' <summary>
    ''' NAM_ACID = 142 differs from the menus MENU_METHODDATAACID = 19 and MENU_METHODDATAADACID =
    ''' 34.
    ''' </summary>
    Public Const NAM_ACID As Integer = 142
    Public Const NAM_PRINTSTATS As Integer = 143
    Public Const NAM_ANALYSIS As Integer = 144
    Public Const NAM_MULTIPRINT As Integer = 145
    Public Const NAM_READINGUDSTC As Integer = 146
    Public Const NAM_MODEMETHOD As Integer = 147
    ''' <summary>
    ''' NAM_CALIBRATOR = 148 differs from NAM_CALIBRATION = 1.
    ''' </summary>
    Public Const NAM_CALIBRATOR As Integer = 148
    ''' <summary>
    ''' NAM_MANAGEUSERS = 149 and NAM_PROTECTION = 150 are adjacent. The setting value
    ''' VAL_PROTECTIONLEVEL = 73 goes in .SETTING fields instead.
    ''' </summary>
    Public Const NAM_MANAGEUSERS As Integer = 149
    Public Const NAM_PROTECTION As Integer = 150
    ''' <summary>
    ''' NAM_USERSELECTION = 151 is a name text, and VAL_USERSELECTTYPE = 77 is the setting value
    ''' with a similar stem.
    ''' </summary>
    Public Const NAM_USERSELECTION As Integer = 151
    ''' <summary>
    ''' The seven texts NAM_PINLEN to NAM_FASTPINCHANGE fill 152 to 158 in one run. Messages with
    ''' the same stems, such as MES_PINLENCHLEVEL_0 to _4 at 135 to 139, MES_PINTOOOLD_0 and _1, and
    ''' MES_PINPREVUSED_0 to _2, live in the message series.
    ''' </summary>
    Public Const NAM_PINLEN As Integer = 152
    Public Const NAM_MAXPINAGE As Integer = 153
    Public Const NAM_REMEMBERUSER As Integer = 154
    Public Const NAM_RESETONLY As Integer = 155
    Public Const NAM_PROHIBITPINRECYCLE As Integer = 156
    Public Const NAM_USERLOCKOUT As Integer = 157
    Public Const NAM_FASTPINCHANGE As Integer = 158
    Public Const NAM_RESETPIN As Integer = 159
    Public Const NAM_USERNAME As Integer = 160
    Public Const NAM_ACTUALNAME As Integer = 161
    ''' <summary>
    ''' NAM_SETRIGHTS = 162 differs from TITLE_Set_Users_Rights = 12.
    ''' </summary>
    Public Const NAM_SETRIGHTS As Integer = 162
    ''' <summary>
    ''' NAM_CREATENEWUSER = 163 and NAM_NEWUSER = 165 are separated by NAM_LOCKACCOUNT = 164. The
    ''' three parts MES_NEWUSERSURE_0 to _2 sit at 149 to 151.
    ''' </summary>
    Public Const NAM_CREATENEWUSER As Integer = 163
    ''' <summary>
    ''' Four lock texts exist: NAM_USERLOCKOUT = 157, NAM_LOCKACCOUNT = 164, NAM_LOCKED = 393 and
    ''' NAM_LOCKEDOUT = 413.
    ''' </summary>
    Public Const NAM_LOCKACCOUNT As Integer = 164
    Public Const NAM_NEWUSER As Integer = 165
    ''' <summary>
    ''' NAM_KEEPLOGGEDIN = 166 differs from NAM_REMEMBERUSER = 154 and NAM_REMEMBERLAST = 327.
    ''' </summary>
    Public Const NAM_KEEPLOGGEDIN As Integer = 166
    ''' <summary>
    ''' The users stem has four numbers in four series: NAM_USERS = 167, MENU_USERS = 25,
    ''' TITLE_Users = 40 and VAL_STDUSERS = 9.
    ''' </summary>
    Public Const NAM_USERS As Integer = 167
    ''' <summary>
    ''' NAM_PAIRRFID = 168 is a name text. VAL_PAIRIDTAG = 79 is a setting value, MENU_SELUSERRFID =
    ''' 28 is a menu, and MES_SETRFIDDOTS = 288 is a message.
    ''' </summary>
    Public Const NAM_PAIRRFID As Integer = 168
    Public Const NAM_SELPROFILE As Integer = 169
    ''' <summary>
    ''' NAM_ADVANCED = 170 differs from TITLE_Advanced_Config = 42.
    ''' </summary>
    Public Const NAM_ADVANCED As Integer = 170
    Public Const NAM_SECREADING As Integer = 171
    Public Const NAM_RESET As Integer = 172
    Public Const NAM_AUTOOFFSET As Integer = 173
    Public Const NAM_AUTOOFFSETAPPLIED As Integer = 174
    ''' <summary>
    ''' NAM_MULTIPLICATION = 175 and NAM_RANGE = 176 are adjacent. NAM_RANGE differs from the
    ''' setting value VAL_RANGES = 90.
    ''' </summary>
    Public Const NAM_MULTIPLICATION As Integer = 175
    Public Const NAM_RANGE As Integer = 176
    ''' <summary>
    ''' The concentration texts are spread out: NAM_CONC = 177, NAM_CONCGL = 184, NAM_CONCSHORT =
    ''' 191 and NAM_CONCDATA = 192. The menu is MENU_CONCSETTINGS = 54.
    ''' </summary>
    Public Const NAM_CONC As Integer = 177
    Public Const NAM_TUBELEN As Integer = 178
    ''' <summary>
    ''' The specific rotation texts are NAM_SPECROT = 179, NAM_SPECROTDATA = 190 and
    ''' NAM_SPECROTSHORT = 193, which are not adjacent.
    ''' </summary>
    Public Const NAM_SPECROT As Integer = 179
    ''' <summary>
    ''' NAM_BRIX = 180 and NAM_BRIXSHORT = 188 are two forms of one text, eight numbers apart.
    ''' </summary>
    Public Const NAM_BRIX As Integer = 180
    ''' <summary>
    ''' NAM_RSTART, NAM_REND and NAM_CSTART run from 181 to 183 as three consecutive texts.
    ''' </summary>
    Public Const NAM_RSTART As Integer = 181
    Public Const NAM_REND As Integer = 182
    Public Const NAM_CSTART As Integer = 183
    Public Const NAM_CONCGL As Integer = 184
    ''' <summary>
    ''' NAM_PERINVDATA = 185 and NAM_PERCHANGEDATA = 186 are name texts. The matching-stem menus are
    ''' MENU_PERINVSUCSETTINGS = 55 and MENU_PERCHSETTINGS = 56.
    ''' </summary>
    Public Const NAM_PERINVDATA As Integer = 185
    Public Const NAM_PERCHANGEDATA As Integer = 186
    Public Const NAM_WARNINGFREQ As Integer = 187
    Public Const NAM_BRIXSHORT As Integer = 188
    Public Const NAM_LEN As Integer = 189
    Public Const NAM_SPECROTDATA As Integer = 190
    Public Const NAM_CONCSHORT As Integer = 191
    Public Const NAM_CONCDATA As Integer = 192
    Public Const NAM_SPECROTSHORT As Integer = 193
    Public Const NAM_PURITYDATA As Integer = 194
    ''' <summary>
    ''' NAM_REFRACTOMETER = 195 is a name text, and VAL_PURITYREFRACT = 100 is a setting value.
    ''' </summary>
    Public Const NAM_REFRACTOMETER As Integer = 195
    ''' <summary>
    ''' NAM_SYSTEMLOG = 196 and NAM_SYSLOGOPTS = 202 are separate texts. The log messages
    ''' MES_SYSLOGFULL_0 and MES_SYSLOG_NEARFULL_0 start at 637 and 645.
    ''' </summary>
    Public Const NAM_SYSTEMLOG As Integer = 196
    ''' <summary>
    ''' NAM_DAY = 197 and NAM_DAYS = 198 are singular and plural as two separate entries.
    ''' </summary>
    Public Const NAM_DAY As Integer = 197
    Public Const NAM_DAYS As Integer = 198
    ''' <summary>
    ''' NAM_TYPE, NAM_USER and NAM_TEXT run from 199 to 201 as three consecutive texts.
    ''' </summary>
    Public Const NAM_TYPE As Integer = 199
    Public Const NAM_USER As Integer = 200
    Public Const NAM_TEXT As Integer = 201
    Public Const NAM_SYSLOGOPTS As Integer = 202
    Public Const NAM_SORTORDER As Integer = 203
    Public Const NAM_FILTERED As Integer = 204
    Public Const NAM_SECONDSHORT As Integer = 205
    ''' <summary>
    ''' Time unit texts come in several forms. Minutes have NAM_MINUTESHORT = 206, NAM_MINS = 332
    ''' and NAM_MINUTES = 336; seconds have NAM_SECONDSHORT = 205 and NAM_SECONDS = 237.
    ''' </summary>
    Public Const NAM_MINUTESHORT As Integer = 206
    ''' <summary>
    ''' NAM_ASTM_D2140 = 207 is not adjacent to its three related entries, NAM_ASTM_D2140_CA to _CP
    ''' at 260 to 262.
    ''' </summary>
    Public Const NAM_ASTM_D2140 As Integer = 207
    Public Const NAM_EVAL_F As Integer = 208
    ''' <summary>
    ''' NAM_DENSITY to NAM_RESPONSE fill 209 to 213 in order. NAM_RESPONSE differs from the setting
    ''' value VAL_READRESPONSE = 97.
    ''' </summary>
    Public Const NAM_DENSITY As Integer = 209
    Public Const NAM_SGVALUE As Integer = 210
    Public Const NAM_VISCOSITY As Integer = 211
    Public Const NAM_OD As Integer = 212
    Public Const NAM_RESPONSE As Integer = 213
    Public Const NAM_CSVLIMS As Integer = 214
    Public Const NAM_USB As Integer = 215
    ''' <summary>
    ''' The copy and move texts come in pairs: NAM_COPYPDF 216 and NAM_MOVEPDF 217, NAM_COPYPDFTOUSB
    ''' 283 and NAM_MOVEPDFTOUSB 284, NAM_COPYFILESUSB 423 and NAM_MOVEFILESUSB 424. NAM_COPYTOUSB =
    ''' 311 stands alone.
    ''' </summary>
    Public Const NAM_COPYPDF As Integer = 216
    Public Const NAM_MOVEPDF As Integer = 217
    ''' <summary>
    ''' The backup texts are spread over NAM_BACKUPRESTORE = 218, NAM_BACKUPTOUSB = 290,
    ''' NAM_BACKUPREMINDER = 365, NAM_LASTBACKUP = 425, NAM_BACKUPSYSTEM = 432 and NAM_BACKUPNOW =
    ''' 433.
    ''' </summary>
    Public Const NAM_BACKUPRESTORE As Integer = 218
    Public Const NAM_CLONEFROM As Integer = 219
    ''' <summary>
    ''' NAM_UPDATESOFTWARE = 220 is a name text. MES_SUREUPDATE_0 and _1 at 239 and 240 are message
    ''' parts.
    ''' </summary>
    Public Const NAM_UPDATESOFTWARE As Integer = 220
    Public Const NAM_RECORD As Integer = 221
    ''' <summary>
    ''' The serial port texts are NAM_SERIALPORT = 40, NAM_SERIAL1 = 47, NAM_SERIALPORT1 = 222,
    ''' NAM_USBSERIALPORT = 325 and NAM_USBSERIALADAPTOR = 364.
    ''' </summary>
    Public Const NAM_SERIALPORT1 As Integer = 222
    Public Const NAM_NETWORK As Integer = 223
    Public Const NAM_REMOTEDISP As Integer = 224
    ''' <summary>
    ''' NAM_DHCP, NAM_IPADDRESS, NAM_SUBNETMASK and NAM_DEFGATEWAY fill 225 to 228 in one run.
    ''' </summary>
    Public Const NAM_DHCP As Integer = 225
    Public Const NAM_IPADDRESS As Integer = 226
    Public Const NAM_SUBNETMASK As Integer = 227
    Public Const NAM_DEFGATEWAY As Integer = 228
    Public Const NAM_NETWORKPRINTER As Integer = 229
    Public Const NAM_SOFTKEYS As Integer = 230
    ''' <summary>
    ''' The export texts are NAM_EXPORTRESULT = 231, NAM_EXPORTUSB = 232, NAM_EXPORTLOGSTOUSB = 285,
    ''' NAM_EXPORTING = 303, NAM_EXPORTDATA = 367, NAM_EXPORTSETTINGS = 368 and NAM_EXPORTED = 376.
    ''' The key code is COMMAND_Export = 47.
    ''' </summary>
    Public Const NAM_EXPORTRESULT As Integer = 231
    Public Const NAM_EXPORTUSB As Integer = 232
    ''' <summary>
    ''' NAM_CLEARRESULTS = 233 differs from the message parts MES_CLEARRES_0 and _1 at 37 and 38 and
    ''' MES_WANTTOCLEARRESULTS_0 and _1 at 250 and 251.
    ''' </summary>
    Public Const NAM_CLEARRESULTS As Integer = 233
    ''' <summary>
    ''' NAM_WAVELEN = 234 and NAM_WAVELENSHORT = 244 are two forms of one text. The messages
    ''' MES_CHANGINGWAVELEN = 261 and MES_WAVELENCHANGED = 272 are separate.
    ''' </summary>
    Public Const NAM_WAVELEN As Integer = 234
    Public Const NAM_SCANS As Integer = 235
    Public Const NAM_RESOLUTIONS As Integer = 236
    Public Const NAM_SECONDS As Integer = 237
    Public Const NAM_CLEANSCREEN As Integer = 238
    ''' <summary>
    ''' NAM_LAMPDETAILS = 239 and NAM_NEWLAMP = 240 are adjacent. The lamp messages start at
    ''' MES_CONFIRMNEWLAMP_0 = 252.
    ''' </summary>
    Public Const NAM_LAMPDETAILS As Integer = 239
    Public Const NAM_NEWLAMP As Integer = 240
    ''' <summary>
    ''' NAM_VIEWEVENTDETAILS = 241 differs from the messages MES_SELECTEDEVENT = 204 and
    ''' MES_NOEVENTSELECTED = 205.
    ''' </summary>
    Public Const NAM_VIEWEVENTDETAILS As Integer = 241
    Public Const NAM_OPERSHORT As Integer = 242
    Public Const NAM_SETDEGC As Integer = 243
    Public Const NAM_WAVELENSHORT As Integer = 244
    Public Const NAM_MODECONFIG As Integer = 245
    Public Const NAM_DETAILS As Integer = 246
    Public Const NAM_SPANONLY As Integer = 247
    Public Const NAM_IDCOLON As Integer = 248
    Public Const NAM_SAVEDRESULTOPTS As Integer = 249
    Public Const NAM_FROMUSB As Integer = 250
    Public Const NAM_FROMNET As Integer = 251
    Public Const NAM_FILENAME As Integer = 252
    ''' <summary>
    ''' NAM_ADDNEWTC = 255 is the last name number that a Byte could hold. NAM_FILTERBYDATE at 256
    ''' is the first one past it.
    ''' </summary>
    Public Const NAM_SELECTSCALEFILE As Integer = 253
    Public Const NAM_SELECTTCFILE As Integer = 254
    Public Const NAM_ADDNEWTC As Integer = 255
    ''' <summary>
    ''' NAM_FILTERBYDATE, NAM_TODAY and NAM_SELECTDATE run from 256 to 258. The message
    ''' MES_FILTEREDBYDATE = 308 is separate.
    ''' </summary>
    Public Const NAM_FILTERBYDATE As Integer = 256
    Public Const NAM_TODAY As Integer = 257
    Public Const NAM_SELECTDATE As Integer = 258
    ''' <summary>
    ''' NAM_FACTORYSET = 259 differs from NAM_SAVEFACTDATA = 100.
    ''' </summary>
    Public Const NAM_FACTORYSET As Integer = 259
    Public Const NAM_ASTM_D2140_CA As Integer = 260
    Public Const NAM_ASTM_D2140_CN As Integer = 261
    Public Const NAM_ASTM_D2140_CP As Integer = 262
    Public Const NAM_AUS32_NP As Integer = 263
    Public Const NAM_AUS32_WBI As Integer = 264
    Public Const NAM_AUS32_F As Integer = 265
    Public Const NAM_NODOT As Integer = 266
    ''' <summary>
    ''' The filter texts NAM_FILTERSCHANGED to NAM_NEWFILTERSFITTED fill 267 to 271.
    ''' NAM_FILTERCHANGEREMIND = 291 and NAM_FILTERREPLACEMENT = 298 are separate, later entries.
    ''' </summary>
    Public Const NAM_FILTERSCHANGED As Integer = 267
    Public Const NAM_FILTERREMINDER As Integer = 268
    Public Const NAM_FREQUENCY As Integer = 269
    Public Const NAM_LASTCHANGED As Integer = 270
    Public Const NAM_NEWFILTERSFITTED As Integer = 271
    ''' <summary>
    ''' NAM_TO = 272 and NAM_OF = 88 are short joining texts, far apart in the series.
    ''' </summary>
    Public Const NAM_TO As Integer = 272
    Public Const NAM_SELECTPRINTER As Integer = 273
    Public Const NAM_ANGLE As Integer = 274
    Public Const NAM_TUBELENSHORT As Integer = 275
    ''' <summary>
    ''' NAM_SUCROSE = 276 is a name text. The menu whose name carries a similar stem is
    ''' MENU_PERINVSUCSETTINGS = 55.
    ''' </summary>
    Public Const NAM_SUCROSE As Integer = 276
    ''' <summary>
    ''' NAM_SOURCEDATA = 277 and NAM_DATA = 278 are adjacent name texts. TITLE_Data_Menu = 55
    ''' belongs to the title series.
    ''' </summary>
    Public Const NAM_SOURCEDATA As Integer = 277
    Public Const NAM_DATA As Integer = 278
    ''' <summary>
    ''' NAM_MAINTENANCE = 279 and NAM_SERVICEMENU = 280 are adjacent. TITLE_Maintenance_Menu = 56
    ''' belongs to the title series.
    ''' </summary>
    Public Const NAM_MAINTENANCE As Integer = 279
    Public Const NAM_SERVICEMENU As Integer = 280
    ''' <summary>
    ''' NAM_CHANGESAMPLE = 281 and NAM_SAMPLE = 282 are adjacent. NAM_MEASURINGSAMPLE = 318 is a
    ''' separate text.
    ''' </summary>
    Public Const NAM_CHANGESAMPLE As Integer = 281
    Public Const NAM_SAMPLE As Integer = 282
    Public Const NAM_COPYPDFTOUSB As Integer = 283
    Public Const NAM_MOVEPDFTOUSB As Integer = 284
    Public Const NAM_EXPORTLOGSTOUSB As Integer = 285
    ''' <summary>
    ''' NAM_CONTACT = 286 is a name text. The contact help message is the MES_HELPCONT run at 46 to
    ''' 52.
    ''' </summary>
    Public Const NAM_CONTACT As Integer = 286
    ''' <summary>
    ''' NAM_USERGUIDE = 287 is a name text. The messages MES_SELECTUSERGUIDE = 418, MES_NOUSERGUIDES
    ''' = 419 and MES_SEEUSERGUIDE_0 = 584 are separate.
    ''' </summary>
    Public Const NAM_USERGUIDE As Integer = 287
    Public Const NAM_MODEMENU As Integer = 288
    Public Const NAM_MAINTREPORT As Integer = 289
    Public Const NAM_BACKUPTOUSB As Integer = 290
    Public Const NAM_FILTERCHANGEREMIND As Integer = 291
    ''' <summary>
    ''' Nine consecutive texts, from NAM_REPORTNO = 292 to NAM_REQUIREDSOON = 300, lie between
    ''' NAM_FILTERCHANGEREMIND = 291 and NAM_RECORDING = 301.
    ''' </summary>
    Public Const NAM_REPORTNO As Integer = 292
    Public Const NAM_ENGINEER As Integer = 293
    Public Const NAM_COMPANY As Integer = 294
    Public Const NAM_INTERVAL As Integer = 295
    Public Const NAM_ACCREDITATION As Integer = 296
    Public Const NAM_SERVICEINSPECT As Integer = 297
    Public Const NAM_FILTERREPLACEMENT As Integer = 298
    Public Const NAM_OVERDUE As Integer = 299
    Public Const NAM_REQUIREDSOON As Integer = 300
    ''' <summary>
    ''' The recording stem has three numbers: NAM_RECORDING = 301, COMMAND_Recording = 37 and
    ''' TITLE_Recording_Menu = 57.
    ''' </summary>
    Public Const NAM_RECORDING As Integer = 301
    Public Const NAM_PORTS As Integer = 302
    Public Const NAM_EXPORTING As Integer = 303
    Public Const NAM_REPLACEMENTSTATUS As Integer = 304
    Public Const NAM_DISPBRIGHTNESS As Integer = 305
    ''' <summary>
    ''' NAM_NONE = 306 is a name text. The setting values VAL_NA = 157 and VAL_NOTSET = 171 belong
    ''' to the value series.
    ''' </summary>
    Public Const NAM_NONE As Integer = 306
    ''' <summary>
    ''' NAM_AUTHORISED = 307 and NAM_OFFICIAL = 308 are adjacent texts.
    ''' </summary>
    Public Const NAM_AUTHORISED As Integer = 307
    Public Const NAM_OFFICIAL As Integer = 308
    ''' <summary>
    ''' NAM_MOISTURESHORT = 309 and NAM_MOISTUREPERCENTAGE = 310 are a short and a long form, kept
    ''' adjacent.
    ''' </summary>
    Public Const NAM_MOISTURESHORT As Integer = 309
    Public Const NAM_MOISTUREPERCENTAGE As Integer = 310
    Public Const NAM_COPYTOUSB As Integer = 311
    ''' <summary>
    ''' NAM_PCSOFTWARE = 312 differs from NAM_SOFTWARE = 406 and NAM_UPDATESOFTWARE = 220.
    ''' </summary>
    Public Const NAM_PCSOFTWARE As Integer = 312
    ''' <summary>
    ''' NAM_TITLE = 313 is a name text for .MNAME_IDENT fields. It is not part of the TITLE_ series,
    ''' whose numbers stop at 57.
    ''' </summary>
    Public Const NAM_TITLE As Integer = 313
    ''' <summary>
    ''' NAM_CODENO, NAM_ISSUEDATE and NAM_DESCRIPTION run from 314 to 316, directly after NAM_TITLE.
    ''' </summary>
    Public Const NAM_CODENO As Integer = 314
    Public Const NAM_ISSUEDATE As Integer = 315
    Public Const NAM_DESCRIPTION As Integer = 316
    Public Const NAM_SUPERVISORSETTINGS As Integer = 317
    Public Const NAM_MEASURINGSAMPLE As Integer = 318
    Public Const NAM_ZEROINGINSTR As Integer = 319
    ''' <summary>
    ''' NAM_MEASFAILED = 320, NAM_ZEROFAILED = 321 and NAM_ERROR = 322 are consecutive. The message
    ''' MES_ERRORCODE = 548 is separate.
    ''' </summary>
    Public Const NAM_MEASFAILED As Integer = 320
    Public Const NAM_ZEROFAILED As Integer = 321
    Public Const NAM_ERROR As Integer = 322
    Public Const NAM_SETTINGS As Integer = 323
    ''' <summary>
    ''' NAM_DEFAULTCALIB = 324 is a name text. The message parts MES_SUREDEFCALIB_0 to _2 sit at 534
    ''' to 536.
    ''' </summary>
    Public Const NAM_DEFAULTCALIB As Integer = 324
    Public Const NAM_USBSERIALPORT As Integer = 325
    ''' <summary>
    ''' NAM_PDFFILES = 326 differs from NAM_COPYPDF = 216 and NAM_MOVEPDF = 217.
    ''' </summary>
    Public Const NAM_PDFFILES As Integer = 326
    Public Const NAM_REMEMBERLAST As Integer = 327
    ''' <summary>
    ''' Tube length has five name texts: NAM_TUBELEN = 178, NAM_TUBELENSHORT = 275, and this entry
    ''' with its two neighbours at 328 to 330.
    ''' </summary>
    Public Const NAM_TUBELENSHORTDM As Integer = 328
    Public Const NAM_TUBELENNOUNIT As Integer = 329
    Public Const NAM_TUBELENSHORTNOUNIT As Integer = 330
    ''' <summary>
    ''' NAM_DURATION, NAM_MINS, NAM_PROGRESSCOLON, NAM_STOPPED and NAM_COMPLETED run from 331 to
    ''' 335.
    ''' </summary>
    Public Const NAM_DURATION As Integer = 331
    Public Const NAM_MINS As Integer = 332
    Public Const NAM_PROGRESSCOLON As Integer = 333
    Public Const NAM_STOPPED As Integer = 334
    Public Const NAM_COMPLETED As Integer = 335
    Public Const NAM_MINUTES As Integer = 336
    ''' <summary>
    ''' NAM_PAGE = 337 is a name text. The message MES_PAGEXOFX = 423 is separate.
    ''' </summary>
    Public Const NAM_PAGE As Integer = 337
    ''' <summary>
    ''' Hours have NAM_HOURS = 338 and NAM_HMS = 348. The setting value VAL_HHMM = 159 belongs to
    ''' the value series.
    ''' </summary>
    Public Const NAM_HOURS As Integer = 338
    Public Const NAM_USERDEFINED As Integer = 339
    ''' <summary>
    ''' NAM_CONNECTIONTEST = 340 stands between NAM_USERDEFINED = 339 and the CSV texts that begin
    ''' at 341.
    ''' </summary>
    Public Const NAM_CONNECTIONTEST As Integer = 340
    ''' <summary>
    ''' The CSV name texts are NAM_CSVPARAMETERPOS = 341, NAM_CSVDELIMITER = 346 and
    ''' NAM_CSVTERMINATOR = 347. The choices for delimiter and terminator are the VAL entries at 164
    ''' to 170.
    ''' </summary>
    Public Const NAM_CSVPARAMETERPOS As Integer = 341
    Public Const NAM_SELECTPARAMETERVALUE As Integer = 342
    ''' <summary>
    ''' NAM_POL, NAM_EQUATIONTYPE and NAM_EQUATION run from 343 to 345. The equation choices
    ''' VAL_STANDARD to VAL_POLYNOMIAL sit at 160 to 163 in the value series.
    ''' </summary>
    Public Const NAM_POL As Integer = 343
    Public Const NAM_EQUATIONTYPE As Integer = 344
    Public Const NAM_EQUATION As Integer = 345
    Public Const NAM_CSVDELIMITER As Integer = 346
    Public Const NAM_CSVTERMINATOR As Integer = 347
    Public Const NAM_HMS As Integer = 348
    Public Const NAM_SUPERVISORONLY As Integer = 349
    ''' <summary>
    ''' NAM_LIMSOUTPUT = 350 and NAM_OUTPUTDEST = 351 are adjacent. NAM_CSVLIMS = 214 and
    ''' VAL_CSVLIMS = 120 are separate entries.
    ''' </summary>
    Public Const NAM_LIMSOUTPUT As Integer = 350
    Public Const NAM_OUTPUTDEST As Integer = 351
    ''' <summary>
    ''' The twelve month abbreviations run from 352 to 363 in calendar order. NAM_MONTHABBR_JAN +
    ''' (month − 1) therefore gives the entry, e.g. month 3 gives 354 = NAM_MONTHABBR_MAR. Keeping
    ''' the block whole and in order keeps that sum valid.
    ''' </summary>
    Public Const NAM_MONTHABBR_JAN As Integer = 352
    Public Const NAM_MONTHABBR_FEB As Integer = 353
    Public Const NAM_MONTHABBR_MAR As Integer = 354
    Public Const NAM_MONTHABBR_APR As Integer = 355
    Public Const NAM_MONTHABBR_MAY As Integer = 356
    Public Const NAM_MONTHABBR_JUN As Integer = 357
    Public Const NAM_MONTHABBR_JUL As Integer = 358
    Public Const NAM_MONTHABBR_AUG As Integer = 359
    Public Const NAM_MONTHABBR_SEP As Integer = 360
    Public Const NAM_MONTHABBR_OCT As Integer = 361
    Public Const NAM_MONTHABBR_NOV As Integer = 362
    Public Const NAM_MONTHABBR_DEC As Integer = 363
    Public Const NAM_USBSERIALADAPTOR As Integer = 364
    Public Const NAM_BACKUPREMINDER As Integer = 365
    Public Const NAM_SAVEDRESULTPRINTER As Integer = 366
    Public Const NAM_EXPORTDATA As Integer = 367
    Public Const NAM_EXPORTSETTINGS As Integer = 368
    ''' <summary>
    ''' NAM_FORMAT, NAM_DESTINATION and NAM_FTPSCHEDULED run from 369 to 371. The format and
    ''' destination choices VAL_XML, VAL_CSV, VAL_FTPFILE and VAL_FTP are at 172 to 175 in the value
    ''' series.
    ''' </summary>
    Public Const NAM_FORMAT As Integer = 369
    Public Const NAM_DESTINATION As Integer = 370
    Public Const NAM_FTPSCHEDULED As Integer = 371
    ''' <summary>
    ''' NAM_CLEARAFTERSCHED = 372 differs from NAM_CLEARRESULTS = 233.
    ''' </summary>
    Public Const NAM_CLEARAFTERSCHED As Integer = 372
    ''' <summary>
    ''' NAM_LASTEXPORT = 373 differs from NAM_LASTCHANGED = 270 and NAM_LASTBACKUP = 425.
    ''' </summary>
    Public Const NAM_LASTEXPORT As Integer = 373
    ''' <summary>
    ''' NAM_STARTDATE = 374 and NAM_ENDDATE = 375 are adjacent texts.
    ''' </summary>
    Public Const NAM_STARTDATE As Integer = 374
    Public Const NAM_ENDDATE As Integer = 375
    Public Const NAM_EXPORTED As Integer = 376
    ''' <summary>
    ''' NAM_SIGNED = 377 is a name text. VAL_NOTSIGNED = 181 is a setting value, and
    ''' MES_RESULTSIGNEDAS_0 = 613 is a message.
    ''' </summary>
    Public Const NAM_SIGNED As Integer = 377
    Public Const NAM_FILTERING As Integer = 378
    Public Const NAM_COMMENT As Integer = 379
    ''' <summary>
    ''' The four texts from NAM_SIGNATURES = 380 to NAM_APPROVER = 383 run in one block, followed by
    ''' NAM_SIGNRESULT = 384. NAM_SIGNATURE = 396 is a separate text.
    ''' </summary>
    Public Const NAM_SIGNATURES As Integer = 380
    Public Const NAM_SUBMITTER As Integer = 381
    Public Const NAM_REVIEWER As Integer = 382
    Public Const NAM_APPROVER As Integer = 383
    Public Const NAM_SIGNRESULT As Integer = 384
    ''' <summary>
    ''' NAM_STATUS, NAM_SIGN, NAM_EVENT, NAM_MODEL and NAM_LOCATION run from 385 to 389.
    ''' </summary>
    Public Const NAM_STATUS As Integer = 385
    Public Const NAM_SIGN As Integer = 386
    Public Const NAM_EVENT As Integer = 387
    Public Const NAM_MODEL As Integer = 388
    Public Const NAM_LOCATION As Integer = 389
    ''' <summary>
    ''' Twelve texts from NAM_USERLIST = 390 to NAM_PINRESET = 401 run consecutively. NAM_PINRESET
    ''' differs from the message parts MES_PINRESET_0 and _1 at 147 and 148.
    ''' </summary>
    Public Const NAM_USERLIST As Integer = 390
    Public Const NAM_ACTIVE As Integer = 391
    Public Const NAM_CREATED As Integer = 392
    Public Const NAM_LOCKED As Integer = 393
    Public Const NAM_PINCHANGED As Integer = 394
    ''' <summary>
    ''' NAM_USERTYPE = 395, NAM_USERTYPELIST = 399 and NAM_USERTYPES = 421 are three separate texts.
    ''' </summary>
    Public Const NAM_USERTYPE As Integer = 395
    Public Const NAM_SIGNATURE As Integer = 396
    Public Const NAM_PIN As Integer = 397
    Public Const NAM_IDTAG As Integer = 398
    Public Const NAM_USERTYPELIST As Integer = 399
    Public Const NAM_PINHIDDEN As Integer = 400
    Public Const NAM_PINRESET As Integer = 401
    Public Const NAM_APPROVAL As Integer = 402
    ''' <summary>
    ''' NAM_METHODSELECT = 403 and NAM_METHODEDIT = 404 differ from NAM_SELECTMETH = 94.
    ''' </summary>
    Public Const NAM_METHODSELECT As Integer = 403
    Public Const NAM_METHODEDIT As Integer = 404
    Public Const NAM_INSTRUMENT As Integer = 405
    Public Const NAM_SOFTWARE As Integer = 406
    ''' <summary>
    ''' NAM_FIELDS, NAM_OUTPUTFIELDS and NAM_SELECTFIELDS run from 407 to 409.
    ''' </summary>
    Public Const NAM_FIELDS As Integer = 407
    Public Const NAM_OUTPUTFIELDS As Integer = 408
    Public Const NAM_SELECTFIELDS As Integer = 409
    ''' <summary>
    ''' NAM_TIMESERVER, NAM_UTCOFFSET and NAM_IPADDORURL run from 410 to 412. The clock messages
    ''' MES_CLOCKADJUSTEDBY_0 and _1 sit at 629 and 630.
    ''' </summary>
    Public Const NAM_TIMESERVER As Integer = 410
    Public Const NAM_UTCOFFSET As Integer = 411
    Public Const NAM_IPADDORURL As Integer = 412
    Public Const NAM_LOCKEDOUT As Integer = 413
    Public Const NAM_CHANGEPASSWORD As Integer = 414
    ''' <summary>
    ''' NAM_PASSWORD = 415 differs from NAM_PASSWORDS = 15 and from NAM_PIN = 397.
    ''' </summary>
    Public Const NAM_PASSWORD As Integer = 415
    ''' <summary>
    ''' NAM_ENTERPASSWORD = 416 and NAM_CONFIRMPASSWORD = 417 differ from NAM_CONFIRMPIN = 84 and
    ''' the message MES_ENTERPIN = 1.
    ''' </summary>
    Public Const NAM_ENTERPASSWORD As Integer = 416
    Public Const NAM_CONFIRMPASSWORD As Integer = 417
    Public Const NAM_DELETINGITEM As Integer = 418
    Public Const NAM_INDEX As Integer = 419
    ''' <summary>
    ''' NAM_USERSETTINGS = 420 differs from the message MES_SETUSERSETTINGSDOTS = 465.
    ''' </summary>
    Public Const NAM_USERSETTINGS As Integer = 420
    Public Const NAM_USERTYPES As Integer = 421
    ''' <summary>
    ''' NAM_NEW = 422 is a single word, separate from NAM_NEWUSER = 165, NAM_NEWSCALE = 75 and the
    ''' other NEW texts.
    ''' </summary>
    Public Const NAM_NEW As Integer = 422
    Public Const NAM_COPYFILESUSB As Integer = 423
    Public Const NAM_MOVEFILESUSB As Integer = 424
    ''' <summary>
    ''' NAM_LASTBACKUP = 425 and NAM_REMINDER = 426 are adjacent. NAM_BACKUPREMINDER = 365 is a
    ''' separate text.
    ''' </summary>
    Public Const NAM_LASTBACKUP As Integer = 425
    Public Const NAM_REMINDER As Integer = 426
    Public Const NAM_VIEWRESULT As Integer = 427
    Public Const NAM_SCREENSAVER As Integer = 428
    ''' <summary>
    ''' NAM_SERVERDOMAIN, NAM_SERVERIPADD and NAM_SHAREDPASSWORD run from 429 to 431. The setting
    ''' value VAL_NETWORKAUTH = 186 and the messages MES_CHECKDOMAIN_0 and _1 belong to other
    ''' series.
    ''' </summary>
    Public Const NAM_SERVERDOMAIN As Integer = 429
    Public Const NAM_SERVERIPADD As Integer = 430
    Public Const NAM_SHAREDPASSWORD As Integer = 431
    ''' <summary>
    ''' NAM_BACKUPSYSTEM = 432 is a name text. The message MES_BACKINGUPSYSTEM = 682 is separate.
    ''' </summary>
    Public Const NAM_BACKUPSYSTEM As Integer = 432
    Public Const NAM_BACKUPNOW As Integer = 433
    ''' <summary>
    ''' This is the last name number. The next new name text takes 435.
    ''' </summary>
    Public Const NAM_SCHEDULED As Integer = 434
#End Region

#Region "Values"

    'These constants are used in .SETTING fields of selection menus 
    'i.e. all those defined in the .DATA fields of methods
    Public Const VAL_OFFON As Byte = 0
    ''' <summary>
    ''' VAL_FREE1 and VAL_FREE3 lie between VAL_OFFON = 0 and VAL_NOYES = 2 and keep their numbers.
    ''' A .SETTING row still holding one of them takes on any meaning later given to it.
    ''' </summary>
    Public Const VAL_FREE1 As Byte = 1
    ''' <summary>
    ''' The value series starts with a real entry, VAL_OFFON = 0, rather than a Blank. A .SETTING
    ''' holding 0 therefore names VAL_OFFON. VAL_NOYES = 2 is the other two-way choice at the start
    ''' of the series.
    ''' </summary>
    Public Const VAL_NOYES As Byte = 2
    Public Const VAL_FREE3 As Byte = 3
    ''' <summary>
    ''' VAL_READRECURRANCE = 4, VAL_CONTINUOUS = 5 and VAL_AUTOSINGLE = 6 run consecutively.
    ''' </summary>
    Public Const VAL_READRECURRANCE As Byte = 4
    Public Const VAL_CONTINUOUS As Byte = 5
    Public Const VAL_AUTOSINGLE As Byte = 6
    Public Const VAL_STDTEMPCOMP As Byte = 7
    Public Const VAL_FREE8 As Byte = 8
    ''' <summary>
    ''' VAL_STDUSERS = 9 is a setting value, apart from NAM_USERS = 167 and MENU_USERS = 25.
    ''' </summary>
    Public Const VAL_STDUSERS As Byte = 9
    Public Const VAL_FREE10 As Byte = 10
    Public Const VAL_FREE11 As Byte = 11
    Public Const VAL_FREE12 As Byte = 12
    ''' <summary>
    ''' VAL_LANGUAGES = 13 is surrounded by free numbers: 10 to 12 before it and nine free numbers,
    ''' 14 to 22, after it.
    ''' </summary>
    Public Const VAL_LANGUAGES As Byte = 13
    Public Const VAL_FREE14 As Byte = 14
    Public Const VAL_FREE15 As Byte = 15
    Public Const VAL_FREE16 As Byte = 16
    Public Const VAL_FREE17 As Byte = 17
    Public Const VAL_FREE18 As Byte = 18
    Public Const VAL_FREE19 As Byte = 19
    Public Const VAL_FREE20 As Byte = 20
    Public Const VAL_FREE21 As Byte = 21
    Public Const VAL_FREE22 As Byte = 22
    ''' <summary>
    ''' VAL_RESOL = 23 is close to NAM_RESOL = 27 but belongs to another series. VAL_MEDIUM and
    ''' VAL_HIGH follow it at 24 and 25.
    ''' </summary>
    Public Const VAL_RESOL As Byte = 23
    ''' <summary>
    ''' VAL_MEDIUM = 24 and VAL_HIGH = 25 follow VAL_RESOL = 23. VAL_FREE26 comes next.
    ''' </summary>
    Public Const VAL_MEDIUM As Byte = 24
    Public Const VAL_HIGH As Byte = 25
    Public Const VAL_FREE26 As Byte = 26
    Public Const VAL_DATEFORMAT As Byte = 27
    Public Const VAL_FREE28 As Byte = 28
    ''' <summary>
    ''' VAL_DATEFORMAT = 27, VAL_BAUDRATE = 29 and VAL_WORDLEN = 33 each have a NAM counterpart, at
    ''' 36, 41 and 42. The VAL number goes in .SETTING and the NAM number in .MNAME_IDENT.
    ''' </summary>
    Public Const VAL_BAUDRATE As Byte = 29
    Public Const VAL_FREE30 As Byte = 30
    Public Const VAL_FREE31 As Byte = 31
    Public Const VAL_FREE32 As Byte = 32
    Public Const VAL_WORDLEN As Byte = 33
    Public Const VAL_FREE34 As Byte = 34
    ''' <summary>
    ''' VAL_ADDNEW = 35 sits between VAL_FREE34 and VAL_LIMITPAR = 36.
    ''' </summary>
    Public Const VAL_ADDNEW As Byte = 35
    ' VAL_LIMITPAR changed to match 672
    Public Const VAL_LIMITPAR As Byte = 36
    Public Const VAL_FREE37 As Byte = 37
    Public Const VAL_FREE38 As Byte = 38
    Public Const VAL_FREE39 As Byte = 39
    Public Const VAL_FREE40 As Byte = 40
    ''' <summary>
    ''' VAL_STABPAR, VAL_DELAY, VAL_REPEATABILITY and VAL_SMART run from 41 to 44. The messages
    ''' MES_STABSUMREPEAT_0 and MES_STABSUMSMART sit at 378 and 380.
    ''' </summary>
    Public Const VAL_STABPAR As Byte = 41
    Public Const VAL_DELAY As Byte = 42
    Public Const VAL_REPEATABILITY As Byte = 43
    Public Const VAL_SMART As Byte = 44
    Public Const VAL_FREE45 As Byte = 45
    ''' <summary>
    ''' The printer setting values are not adjacent: VAL_PRINTERPORT = 46, VAL_PRINTERFORMAT = 48,
    ''' VAL_PRINTERMODE = 58 and VAL_PRINTER = 115, with free numbers between them.
    ''' </summary>
    Public Const VAL_PRINTERPORT As Byte = 46
    Public Const VAL_FREE47 As Byte = 47
    Public Const VAL_PRINTERFORMAT As Byte = 48
    Public Const VAL_FREE49 As Byte = 49
    Public Const VAL_FREE50 As Byte = 50
    ''' <summary>
    ''' VAL_TEMPMODE = 51 differs from NAM_TEMPCONTROL = 35 and TITLE_Temp_Control = 29.
    ''' </summary>
    Public Const VAL_TEMPMODE As Byte = 51
    Public Const VAL_FREE52 As Byte = 52
    ''' <summary>
    ''' VAL_BATCHFORMAT = 53 differs from NAM_BATCH = 70 and NAM_BATCHCODE = 43.
    ''' </summary>
    Public Const VAL_BATCHFORMAT As Byte = 53
    Public Const VAL_FREE54 As Byte = 54
    Public Const VAL_FREE55 As Byte = 55
    Public Const VAL_FREE56 As Byte = 56
    Public Const VAL_FREE57 As Byte = 57
    Public Const VAL_PRINTERMODE As Byte = 58
    Public Const VAL_FREE59 As Byte = 59
    Public Const VAL_FREE60 As Byte = 60
    Public Const VAL_FREE61 As Byte = 61
    Public Const VAL_FREE62 As Byte = 62
    Public Const VAL_FREE63 As Byte = 63
    Public Const VAL_SELECTMETH As Byte = 64
    Public Const VAL_FREE65 As Byte = 65
    ''' <summary>
    ''' VAL_LOGUSER = 66 and VAL_SELECTMETH = 64 have name counterparts at NAM_LOGUSER = 45 and
    ''' NAM_SELECTMETH = 94.
    ''' </summary>
    Public Const VAL_LOGUSER As Byte = 66
    Public Const VAL_FREE67 As Byte = 67
    Public Const VAL_FREE68 As Byte = 68
    Public Const VAL_FREE69 As Byte = 69
    Public Const VAL_APPLCORRECTIONS300 As Byte = 70
    Public Const VAL_FREE71 As Byte = 71
    Public Const VAL_FREE72 As Byte = 72
    ''' <summary>
    ''' VAL_PROTECTIONLEVEL = 73 is a setting value. NAM_PROTECTION = 150 is the name text with the
    ''' same stem.
    ''' </summary>
    Public Const VAL_PROTECTIONLEVEL As Byte = 73
    Public Const VAL_FREE74 As Byte = 74
    Public Const VAL_FREE75 As Byte = 75
    Public Const VAL_FREE76 As Byte = 76
    ''' <summary>
    ''' VAL_USERSELECTTYPE = 77 differs from NAM_USERSELECTION = 151.
    ''' </summary>
    Public Const VAL_USERSELECTTYPE As Byte = 77
    Public Const VAL_FREE78 As Byte = 78
    ''' <summary>
    ''' VAL_PAIRIDTAG = 79, VAL_SET = 80 and VAL_SECMODE = 81 run consecutively. VAL_PAIRIDTAG
    ''' differs from NAM_PAIRRFID = 168.
    ''' </summary>
    Public Const VAL_PAIRIDTAG As Byte = 79
    Public Const VAL_SET As Byte = 80
    Public Const VAL_SECMODE As Byte = 81
    Public Const VAL_FREE82 As Byte = 82
    Public Const VAL_FREE83 As Byte = 83
    ''' <summary>
    ''' VAL_HIDESHOW = 84 and VAL_SHOWHIGHLIGHT = 85 are adjacent, and VAL_SHOWALL = 179 is a
    ''' separate setting value.
    ''' </summary>
    Public Const VAL_HIDESHOW As Byte = 84
    Public Const VAL_SHOWHIGHLIGHT As Byte = 85
    Public Const VAL_FREE86 As Byte = 86
    ''' <summary>
    ''' VAL_ADPLIMITPAR = 87 is a different value from VAL_LIMITPAR = 36. Likewise VAL_ADP6_STABPAR
    ''' = 127 differs from VAL_STABPAR = 41, so the prefix alone decides which setting is meant.
    ''' </summary>
    Public Const VAL_ADPLIMITPAR As Byte = 87
    Public Const VAL_FREE88 As Byte = 88
    Public Const VAL_FREE89 As Byte = 89
    ''' <summary>
    ''' VAL_RANGES = 90 differs from NAM_RANGE = 176.
    ''' </summary>
    Public Const VAL_RANGES As Byte = 90
    Public Const VAL_FREE91 As Byte = 91
    Public Const VAL_FREE92 As Byte = 92
    Public Const VAL_FREE93 As Byte = 93
    Public Const VAL_FREE94 As Byte = 94
    Public Const VAL_FREE95 As Byte = 95
    Public Const VAL_FREE96 As Byte = 96
    ''' <summary>
    ''' VAL_READRESPONSE = 97 differs from NAM_RESPONSE = 213.
    ''' </summary>
    Public Const VAL_READRESPONSE As Byte = 97
    Public Const VAL_FREE98 As Byte = 98
    Public Const VAL_FREE99 As Byte = 99
    ''' <summary>
    ''' VAL_PURITYREFRACT = 100 differs from NAM_REFRACTOMETER = 195 and MENU_PURITYSETTINGS = 52.
    ''' </summary>
    Public Const VAL_PURITYREFRACT As Byte = 100
    Public Const VAL_FREE101 As Byte = 101
    ''' <summary>
    ''' The values with a NO or NOT prefix are spread out: VAL_NOYES = 2, VAL_NOFORMAT = 102,
    ''' VAL_NOFILTERING = 130, VAL_NOTCONNECTED = 152, VAL_NOTSET = 171 and VAL_NOTSIGNED = 181.
    ''' </summary>
    Public Const VAL_NOFORMAT As Byte = 102
    Public Const VAL_FREE103 As Byte = 103
    Public Const VAL_FREE104 As Byte = 104
    Public Const VAL_FREE105 As Byte = 105
    Public Const VAL_FREE106 As Byte = 106
    Public Const VAL_FREE107 As Byte = 107
    ''' <summary>
    ''' VAL_FIXED = 108 lies between VAL_FREE107 and VAL_FREE109.
    ''' </summary>
    Public Const VAL_FIXED As Byte = 108
    Public Const VAL_FREE109 As Byte = 109
    ''' <summary>
    ''' VAL_SORTORDER = 110 differs from NAM_SORTORDER = 203.
    ''' </summary>
    Public Const VAL_SORTORDER As Byte = 110
    Public Const VAL_FREE111 As Byte = 111
    ''' <summary>
    ''' Three numbers share this stem: VAL_APPLCORRECTIONS300 = 70, VAL_APPLCORRECTIONS900 = 112,
    ''' and the name text NAM_APPLCORRECTIONS = 28.
    ''' </summary>
    Public Const VAL_APPLCORRECTIONS900 As Byte = 112
    Public Const VAL_FREE113 As Byte = 113
    Public Const VAL_FREE114 As Byte = 114
    ''' <summary>
    ''' VAL_PRINTER = 115 differs from VAL_PRINTERPORT = 46, VAL_PRINTERFORMAT = 48 and
    ''' VAL_PRINTERMODE = 58.
    ''' </summary>
    Public Const VAL_PRINTER As Byte = 115
    Public Const VAL_SERIAL As Byte = 116
    ''' <summary>
    ''' VAL_USB = 117 sits in the run VAL_PRINTER = 115 to VAL_CSVLIMS = 120. It differs from
    ''' NAM_USB = 215 and NAM_CSVLIMS = 214, which belong to the name series.
    ''' </summary>
    Public Const VAL_USB As Byte = 117
    Public Const VAL_PDF As Byte = 118
    Public Const VAL_NETWORK As Byte = 119
    Public Const VAL_CSVLIMS As Byte = 120
    Public Const VAL_FREE121 As Byte = 121
    Public Const VAL_FREE122 As Byte = 122
    ''' <summary>
    ''' VAL_SOFTKEYS = 123 differs from VAL_SOFTKEYTYPE = 150 and from NAM_SOFTKEYS = 230.
    ''' </summary>
    Public Const VAL_SOFTKEYS As Byte = 123
    Public Const VAL_FREE124 As Byte = 124
    Public Const VAL_FREE125 As Byte = 125
    Public Const VAL_FREE126 As Byte = 126
    Public Const VAL_ADP6_STABPAR As Byte = 127
    Public Const VAL_FREE128 As Byte = 128
    Public Const VAL_FREE129 As Byte = 129
    ''' <summary>
    ''' The filtering values are VAL_NOFILTERING = 130, VAL_SHOWALL = 179 and VAL_FILTERED = 180.
    ''' Only the last two are adjacent.
    ''' </summary>
    Public Const VAL_NOFILTERING As Byte = 130
    ''' <summary>
    ''' VAL_FILTERREMINDER = 131 differs from both VAL_FILTERREMINDERSTRING = 139 and
    ''' NAM_FILTERREMINDER = 268.
    ''' </summary>
    Public Const VAL_FILTERREMINDER As Byte = 131
    Public Const VAL_FREE132 As Byte = 132
    Public Const VAL_FREE133 As Byte = 133
    Public Const VAL_FREE134 As Byte = 134
    Public Const VAL_FREE135 As Byte = 135
    Public Const VAL_FREE136 As Byte = 136
    Public Const VAL_FREE137 As Byte = 137
    Public Const VAL_FREE138 As Byte = 138
    Public Const VAL_FILTERREMINDERSTRING As Byte = 139
    Public Const VAL_FREE140 As Byte = 140
    Public Const VAL_FREE141 As Byte = 141
    Public Const VAL_FREE142 As Byte = 142
    Public Const VAL_FREE143 As Byte = 143
    Public Const VAL_FREE144 As Byte = 144
    Public Const VAL_FREE145 As Byte = 145
    Public Const VAL_FREE146 As Byte = 146
    ''' <summary>
    ''' VAL_READFONT = 147 lies between free numbers at 140 to 146 and 148 to 149.
    ''' </summary>
    Public Const VAL_READFONT As Byte = 147
    Public Const VAL_FREE148 As Byte = 148
    Public Const VAL_FREE149 As Byte = 149
    Public Const VAL_SOFTKEYTYPE As Byte = 150
    Public Const VAL_FREE151 As Byte = 151
    ''' <summary>
    ''' VAL_NOTCONNECTED = 152 lies between VAL_FREE151 and VAL_REMEMBERLAST = 153.
    ''' </summary>
    Public Const VAL_NOTCONNECTED As Byte = 152
    ''' <summary>
    ''' VAL_REMEMBERLAST = 153 and NAM_REMEMBERLAST = 327 share a word but not a series.
    ''' </summary>
    Public Const VAL_REMEMBERLAST As Byte = 153
    ''' <summary>
    ''' The free value numbers end at VAL_FREE156. From 157 to 186 every number has a named value.
    ''' </summary>
    Public Const VAL_FREE154 As Byte = 154
    Public Const VAL_FREE155 As Byte = 155
    Public Const VAL_FREE156 As Byte = 156
    ''' <summary>
    ''' VAL_NA = 157, VAL_USBFILE = 158 and VAL_HHMM = 159 are consecutive. VAL_USBFILE differs from
    ''' VAL_USB = 117.
    ''' </summary>
    Public Const VAL_NA As Byte = 157
    Public Const VAL_USBFILE As Byte = 158
    Public Const VAL_HHMM As Byte = 159
    Public Const VAL_STANDARD As Byte = 160
    Public Const VAL_SOUTHAMERICAN As Byte = 161
    ''' <summary>
    ''' VAL_STANDARD, VAL_SOUTHAMERICAN, VAL_USERDEFINED and VAL_POLYNOMIAL run from 160 to 163.
    ''' VAL_USERDEFINED differs from NAM_USERDEFINED = 339.
    ''' </summary>
    Public Const VAL_USERDEFINED As Byte = 162
    Public Const VAL_POLYNOMIAL As Byte = 163
    ''' <summary>
    ''' The delimiter choices run VAL_COMMA, VAL_TAB, VAL_SEMICOLON, VAL_SPACE and VAL_OTHER from
    ''' 164 to 168. The terminators VAL_CR and VAL_LF follow at 169 and 170.
    ''' </summary>
    Public Const VAL_COMMA As Byte = 164
    Public Const VAL_TAB As Byte = 165
    Public Const VAL_SEMICOLON As Byte = 166
    Public Const VAL_SPACE As Byte = 167
    Public Const VAL_OTHER As Byte = 168
    Public Const VAL_CR As Byte = 169
    Public Const VAL_LF As Byte = 170
    ''' <summary>
    ''' VAL_NOTSET = 171 follows the terminators VAL_CR and VAL_LF at 169 and 170.
    ''' </summary>
    Public Const VAL_NOTSET As Byte = 171
    ''' <summary>
    ''' VAL_XML = 172 and VAL_CSV = 173 are adjacent format values. The FTP values VAL_FTPFILE and
    ''' VAL_FTP follow at 174 and 175.
    ''' </summary>
    Public Const VAL_XML As Byte = 172
    Public Const VAL_CSV As Byte = 173
    Public Const VAL_FTPFILE As Byte = 174
    Public Const VAL_FTP As Byte = 175
    ''' <summary>
    ''' VAL_DAILY, VAL_WEEKLY and VAL_MONTHLY run from 176 to 178, directly after the FTP entries at
    ''' 174 and 175.
    ''' </summary>
    Public Const VAL_DAILY As Byte = 176
    Public Const VAL_WEEKLY As Byte = 177
    Public Const VAL_MONTHLY As Byte = 178
    ''' <summary>
    ''' VAL_SHOWALL = 179 directly precedes VAL_FILTERED = 180.
    ''' </summary>
    Public Const VAL_SHOWALL As Byte = 179
    ''' <summary>
    ''' VAL_FILTERED = 180 is a setting choice and NAM_FILTERED = 204 is a name text. A .SETTING
    ''' field takes the VAL number and a .MNAME_IDENT field takes the NAM number, so the two are not
    ''' interchangeable.
    ''' </summary>
    Public Const VAL_FILTERED As Byte = 180
    ''' <summary>
    ''' VAL_NOTSIGNED = 181 differs from NAM_SIGNED = 377.
    ''' </summary>
    Public Const VAL_NOTSIGNED As Byte = 181
    ''' <summary>
    ''' VAL_BASIC = 182 and VAL_CFR = 183 are adjacent values. MENU_SETUPDEFAULTCFR = 31 is a menu
    ''' with a related stem.
    ''' </summary>
    Public Const VAL_BASIC As Byte = 182
    Public Const VAL_CFR As Byte = 183
    ''' <summary>
    ''' VAL_USERANDPASS = 184 and VAL_USERANDCOMPPASS = 185 are adjacent, directly before
    ''' VAL_NETWORKAUTH = 186.
    ''' </summary>
    Public Const VAL_USERANDPASS As Byte = 184
    Public Const VAL_USERANDCOMPPASS As Byte = 185
    ''' <summary>
    ''' This is the last value number, so the next new setting choice takes 187. As a Byte series it
    ''' has room for 69 more, up to 255.
    ''' </summary>
    Public Const VAL_NETWORKAUTH As Byte = 186
#End Region

#Region "COMMAND"

    'These constants are used in .COMMAND_CODE fields to link keys to methods
    Public Const COMMAND_Blank As Byte = 0
    ''' <summary>
    ''' COMMAND_Blank holds 0, so the first named key command is COMMAND_Quit = 1.
    ''' </summary>
    Public Const COMMAND_Quit As Byte = 1
    ''' <summary>
    ''' COMMAND_Menu = 2 is a key code, separate from MENU_MAIN = 0 and TITLE_Main_Menu = 1.
    ''' </summary>
    Public Const COMMAND_Menu As Byte = 2
    Public Const COMMAND_Methods As Byte = 3
    ''' <summary>
    ''' COMMAND_Read = 4 differs from COMMAND_Autoread = 46.
    ''' </summary>
    Public Const COMMAND_Read As Byte = 4
    Public Const COMMAND_Print As Byte = 5
    ''' <summary>
    ''' COMMAND_Up = 6, COMMAND_Down = 7 and COMMAND_Select = 8 run consecutively.
    ''' </summary>
    Public Const COMMAND_Up As Byte = 6
    Public Const COMMAND_Down As Byte = 7
    Public Const COMMAND_Select As Byte = 8
    ''' <summary>
    ''' COMMAND_Clear = 9 and COMMAND_Enter = 10 are adjacent. COMMAND_Backspace = 15 is separate.
    ''' </summary>
    Public Const COMMAND_Clear As Byte = 9
    Public Const COMMAND_Enter As Byte = 10
    ''' <summary>
    ''' COMMAND_N1, COMMAND_N2, COMMAND_E, COMMAND_Case and COMMAND_Backspace fill 11 to 15 in one
    ''' run.
    ''' </summary>
    Public Const COMMAND_N1 As Byte = 11
    Public Const COMMAND_N2 As Byte = 12
    Public Const COMMAND_E As Byte = 13
    Public Const COMMAND_Case As Byte = 14
    Public Const COMMAND_Backspace As Byte = 15
    Public Const COMMAND_OK As Byte = 16
    Public Const COMMAND_Cancel As Byte = 17
    ''' <summary>
    ''' COMMAND_Yes = 18 and COMMAND_No = 19 are separate codes from COMMAND_OK = 16 and
    ''' COMMAND_Cancel = 17. A .COMMAND_CODE field holds one of them.
    ''' </summary>
    Public Const COMMAND_Yes As Byte = 18
    Public Const COMMAND_No As Byte = 19
    ''' <summary>
    ''' COMMAND_Save = 20, COMMAND_Ignore = 21 and COMMAND_Next = 22 run consecutively.
    ''' </summary>
    Public Const COMMAND_Save As Byte = 20
    Public Const COMMAND_Ignore As Byte = 21
    Public Const COMMAND_Next As Byte = 22
    ''' <summary>
    ''' COMMAND_Unlock = 23 stands alone between COMMAND_Next = 22 and COMMAND_Retry = 24.
    ''' </summary>
    Public Const COMMAND_Unlock As Byte = 23
    ''' <summary>
    ''' COMMAND_Retry = 24 and COMMAND_Stop = 25 are adjacent. COMMAND_Start = 49 is apart from
    ''' COMMAND_Stop.
    ''' </summary>
    Public Const COMMAND_Retry As Byte = 24
    Public Const COMMAND_Stop As Byte = 25
    ''' <summary>
    ''' The movement codes are spread out: COMMAND_Back = 26, COMMAND_Home = 35, COMMAND_End = 40
    ''' and COMMAND_Forward = 41.
    ''' </summary>
    Public Const COMMAND_Back As Byte = 26
    ''' <summary>
    ''' COMMAND_Change = 27, COMMAND_Skip = 28 and COMMAND_Manual = 29 run consecutively.
    ''' </summary>
    Public Const COMMAND_Change As Byte = 27
    Public Const COMMAND_Skip As Byte = 28
    Public Const COMMAND_Manual As Byte = 29
    Public Const COMMAND_Review As Byte = 30
    ''' <summary>
    ''' COMMAND_Const = 31 is a key code, separate from NAM_CONSTANT = 77 and NAM_CONSTANTS = 103.
    ''' </summary>
    Public Const COMMAND_Const As Byte = 31
    ''' <summary>
    ''' COMMAND_Mode = 32 differs from NAM_MODE = 46.
    ''' </summary>
    Public Const COMMAND_Mode As Byte = 32
    Public Const COMMAND_Record As Byte = 33
    ''' <summary>
    ''' COMMAND_Option = 34 lies between COMMAND_Record = 33 and COMMAND_Home = 35.
    ''' </summary>
    Public Const COMMAND_Option As Byte = 34
    Public Const COMMAND_Home As Byte = 35
    ''' <summary>
    ''' COMMAND_Record = 33, COMMAND_Recorded = 36 and COMMAND_Recording = 37 are three different
    ''' codes.
    ''' </summary>
    Public Const COMMAND_Recorded As Byte = 36
    Public Const COMMAND_Recording As Byte = 37
    Public Const COMMAND_Zeroing As Byte = 38
    ''' <summary>
    ''' COMMAND_Info = 39 differs from NAM_INFORMATION = 4.
    ''' </summary>
    Public Const COMMAND_Info As Byte = 39
    Public Const COMMAND_End As Byte = 40
    Public Const COMMAND_Forward As Byte = 41
    ''' <summary>
    ''' COMMAND_Restore = 42, COMMAND_Default = 43 and COMMAND_Settings = 44 run consecutively.
    ''' </summary>
    Public Const COMMAND_Restore As Byte = 42
    Public Const COMMAND_Default As Byte = 43
    Public Const COMMAND_Settings As Byte = 44
    ''' <summary>
    ''' COMMAND_Copy = 45, COMMAND_Export = 47 and COMMAND_Move = 48 are separated by
    ''' COMMAND_Autoread = 46.
    ''' </summary>
    Public Const COMMAND_Copy As Byte = 45
    Public Const COMMAND_Autoread As Byte = 46
    Public Const COMMAND_Export As Byte = 47
    Public Const COMMAND_Move As Byte = 48
    Public Const COMMAND_Start As Byte = 49
    ''' <summary>
    ''' COMMAND_Pass = 50 and COMMAND_Fail = 51 are adjacent codes, directly before COMMAND_More =
    ''' 52.
    ''' </summary>
    Public Const COMMAND_Pass As Byte = 50
    Public Const COMMAND_Fail As Byte = 51
    ''' <summary>
    ''' This is the last command code, so the next key command takes 53. Command codes are Byte and
    ''' stop at 255.
    ''' </summary>
    Public Const COMMAND_More As Byte = 52
#End Region

#Region "TITLES"

    ''' <summary>
    ''' Title numbers form their own series and do not line up with the MENU series. The main menu
    ''' is MENU_MAIN = 0 but TITLE_Main_Menu = 1, and the calibration menu is MENU_CALIB = 1 but
    ''' TITLE_Calib_Menu = 2. A menu number used as a title number therefore names a different
    ''' title.
    ''' </summary>
    Public Const TITLE_Blank As Byte = 0
    Public Const TITLE_Main_Menu As Byte = 1
    Public Const TITLE_Calib_Menu As Byte = 2
    ''' <summary>
    ''' TITLE_Tools = 3 differs from MENU_TOOLS = 2 and NAM_TOOLS = 2.
    ''' </summary>
    Public Const TITLE_Tools As Byte = 3
    ''' <summary>
    ''' TITLE_Setup = 4 differs from NAM_SETUP = 3.
    ''' </summary>
    Public Const TITLE_Setup As Byte = 4
    ''' <summary>
    ''' TITLE_Method_Settings = 5 and TITLE_Method_Colon = 6 are adjacent. NAM_METHODCOLON = 138 is
    ''' a name text.
    ''' </summary>
    Public Const TITLE_Method_Settings As Byte = 5
    Public Const TITLE_Method_Colon As Byte = 6
    ''' <summary>
    ''' The scale titles are spread out: TITLE_Scale = 7, TITLE_Scales_List = 16,
    ''' TITLE_Add_new_scale = 19 and TITLE_Selected_Scale = 20.
    ''' </summary>
    Public Const TITLE_Scale As Byte = 7
    ''' <summary>
    ''' TITLE_Temp_Comp = 8 and TITLE_Ref_Temp = 9 are adjacent titles.
    ''' </summary>
    Public Const TITLE_Temp_Comp As Byte = 8
    Public Const TITLE_Ref_Temp As Byte = 9
    Public Const TITLE_Stability As Byte = 10
    Public Const TITLE_Limits As Byte = 11
    ''' <summary>
    ''' TITLE_Set_Users_Rights = 12 differs from MENU_USERRIGHTS = 26 and MENU_ADP_USERRIGHTS = 45.
    ''' </summary>
    Public Const TITLE_Set_Users_Rights As Byte = 12
    ''' <summary>
    ''' TITLE_Meas_Display = 13 differs from the message MES_MEASDISPLAY = 10.
    ''' </summary>
    Public Const TITLE_Meas_Display As Byte = 13
    ''' <summary>
    ''' TITLE_Reading_Resol = 14 differs from NAM_RESOL = 27 and VAL_RESOL = 23.
    ''' </summary>
    Public Const TITLE_Reading_Resol As Byte = 14
    Public Const TITLE_Recurrance As Byte = 15
    Public Const TITLE_Scales_List As Byte = 16
    ''' <summary>
    ''' TITLE_FREE_17 holds 17 between TITLE_Scales_List = 16 and TITLE_Reading_Menu = 18.
    ''' </summary>
    Public Const TITLE_FREE_17 As Byte = 17
    ''' <summary>
    ''' TITLE_Reading_Menu = 18 is the single reading title in this series, while the menu series
    ''' has five reading menus.
    ''' </summary>
    Public Const TITLE_Reading_Menu As Byte = 18
    Public Const TITLE_Add_new_scale As Byte = 19
    Public Const TITLE_Selected_Scale As Byte = 20
    ''' <summary>
    ''' TITLE_Limits_Data = 21 differs from NAM_LIMITDATA = 139.
    ''' </summary>
    Public Const TITLE_Limits_Data As Byte = 21
    ''' <summary>
    ''' Six titles from TITLE_Display_Menu = 22 to TITLE_Serial_Menu = 27 run consecutively, and
    ''' none equals its MENU counterpart.
    ''' </summary>
    Public Const TITLE_Display_Menu As Byte = 22
    Public Const TITLE_System_Menu As Byte = 23
    Public Const TITLE_Time_Date As Byte = 24
    Public Const TITLE_Comms_Menu As Byte = 25
    Public Const TITLE_Printer_Menu As Byte = 26
    Public Const TITLE_Serial_Menu As Byte = 27
    Public Const TITLE_Traceability As Byte = 28
    Public Const TITLE_Temp_Control As Byte = 29
    Public Const TITLE_Help_Menu As Byte = 30
    ''' <summary>
    ''' TITLE_Drift_Run = 31 has no entry with the same stem in the MENU or NAM series.
    ''' </summary>
    Public Const TITLE_Drift_Run As Byte = 31
    Public Const TITLE_Setup_Wizard As Byte = 32
    Public Const TITLE_Offsets As Byte = 33
    ''' <summary>
    ''' TITLE_Passwords = 34 differs from MENU_PASSWORDS = 6 and NAM_PASSWORDS = 15.
    ''' </summary>
    Public Const TITLE_Passwords As Byte = 34
    Public Const TITLE_Mode_Config As Byte = 35
    ''' <summary>
    ''' TITLE_Default_Menu = 36 and TITLE_Default_Setup = 37 are adjacent. MENU_DEFAULT is 23.
    ''' </summary>
    Public Const TITLE_Default_Menu As Byte = 36
    Public Const TITLE_Default_Setup As Byte = 37
    ''' <summary>
    ''' TITLE_Selected_User = 38 and TITLE_Custom_Settings = 39 are adjacent. MENU_CUSTSECURITY = 29
    ''' is a menu.
    ''' </summary>
    Public Const TITLE_Selected_User As Byte = 38
    Public Const TITLE_Custom_Settings As Byte = 39
    ''' <summary>
    ''' TITLE_Users = 40 and TITLE_User_List = 41 are adjacent. NAM_USERLIST = 390 is a name text.
    ''' </summary>
    Public Const TITLE_Users As Byte = 40
    Public Const TITLE_User_List As Byte = 41
    ''' <summary>
    ''' TITLE_Advanced_Config = 42 and TITLE_Correction_Offsets = 43 are adjacent titles.
    ''' </summary>
    Public Const TITLE_Advanced_Config As Byte = 42
    Public Const TITLE_Correction_Offsets As Byte = 43
    Public Const TITLE_Secondary_Reading As Byte = 44
    Public Const TITLE_AUS32_Settings As Byte = 45
    Public Const TITLE_Purity_Settings As Byte = 46
    Public Const TITLE_Spec_Rot_Settings As Byte = 47
    Public Const TITLE_Conc_Settings As Byte = 48
    Public Const TITLE_Inv_Suc_Settings As Byte = 49
    Public Const TITLE_Per_Change_Settings As Byte = 50
    Public Const TITLE_Record_Menu As Byte = 51
    ''' <summary>
    ''' TITLE_USB_Menu = 52 and TITLE_Network_Menu = 53 are adjacent. The menus MENU_USB = 59 and
    ''' MENU_NETWORKSETTINGS = 62 are not.
    ''' </summary>
    Public Const TITLE_USB_Menu As Byte = 52
    Public Const TITLE_Network_Menu As Byte = 53
    ''' <summary>
    ''' TITLE_Resolutions = 54 differs from MENU_ADP6_RESOLUTIONS = 72 and from NAM_RESOLUTIONS =
    ''' 236.
    ''' </summary>
    Public Const TITLE_Resolutions As Byte = 54
    ''' <summary>
    ''' TITLE_Data_Menu = 55 and TITLE_Maintenance_Menu = 56 directly precede TITLE_Recording_Menu =
    ''' 57.
    ''' </summary>
    Public Const TITLE_Data_Menu As Byte = 55
    Public Const TITLE_Maintenance_Menu As Byte = 56
    ''' <summary>
    ''' This is the last title number, so the next new screen title takes 58.
    ''' </summary>
    Public Const TITLE_Recording_Menu As Byte = 57

#End Region

#Region "MESSAGES"

    'These constant values are used in .MESSAGE fields of MESSAGE_MATRIX tables.
    Public Const MES_BLANK As Integer = 0
    ''' <summary>
    ''' Parts of one message take consecutive numbers in suffix order, e.g. MES_DELETEGENERAL_0 = 2
    ''' and _1 = 3. The MES_PINDISABLE parts are the exception to this layout.
    ''' </summary>
    Public Const MES_ENTERPIN As Integer = 1
    Public Const MES_DELETEGENERAL_0 As Integer = 2
    Public Const MES_DELETEGENERAL_1 As Integer = 3
    ''' <summary>
    ''' MES_NOTUNIQUEGENERAL, MES_NOTUNIQUEPIN and MES_PINNOTMATCH run from 4 to 6 as three single
    ''' messages. MES_TAGNOTUNIQUE = 165 is separate.
    ''' </summary>
    Public Const MES_NOTUNIQUEGENERAL As Integer = 4
    Public Const MES_NOTUNIQUEPIN As Integer = 5
    Public Const MES_PINNOTMATCH As Integer = 6
    ''' <summary>
    ''' MES_CHANGELANG has two parts at 7 and 8.
    ''' </summary>
    Public Const MES_CHANGELANG_0 As Integer = 7
    Public Const MES_CHANGELANG_1 As Integer = 8
    Public Const MES_SYSMESSAGE As Integer = 9
    Public Const MES_MEASDISPLAY As Integer = 10
    Public Const MES_RESULTINFO As Integer = 11
    ''' <summary>
    ''' MES_AIMPOINT = 12 is one single message. MES_AIMVALUE = 412, MES_AIMPOINTOUTRANGE_0 and _1
    ''' at 528 and 529, and MES_CHECKAIMPOINT = 530 are separate.
    ''' </summary>
    Public Const MES_AIMPOINT As Integer = 12
    Public Const MES_CALIBCOMPLETE As Integer = 13
    ''' <summary>
    ''' MES_PREVCALIB1 = 14 and MES_PREVCALIB2 = 15 end in a digit without an underscore. They do
    ''' not follow the _0, _1 part naming used elsewhere in this series.
    ''' </summary>
    Public Const MES_PREVCALIB1 As Integer = 14
    Public Const MES_PREVCALIB2 As Integer = 15
    ''' <summary>
    ''' MES_ENTERTIME has two parts at 16 and 17.
    ''' </summary>
    Public Const MES_ENTERTIME_0 As Integer = 16
    Public Const MES_ENTERTIME_1 As Integer = 17
    Public Const MES_CLOCKSET As Integer = 18
    ''' <summary>
    ''' MES_CLOCKERROR_0 and _1 at 19 and 20 follow the single MES_CLOCKSET = 18.
    ''' </summary>
    Public Const MES_CLOCKERROR_0 As Integer = 19
    Public Const MES_CLOCKERROR_1 As Integer = 20
    Public Const MES_DEFAULTSURE_0 As Integer = 21
    Public Const MES_DEFAULTSURE_1 As Integer = 22
    ''' <summary>
    ''' MES_RESULTPRINTED, MES_RESULTSAVED and MES_RESULTPRTSAVE run from 23 to 25 as three single
    ''' messages.
    ''' </summary>
    Public Const MES_RESULTPRINTED As Integer = 23
    Public Const MES_RESULTSAVED As Integer = 24
    Public Const MES_RESULTPRTSAVE As Integer = 25
    Public Const MES_PRINTPROB_0 As Integer = 26
    Public Const MES_PRINTPROB_1 As Integer = 27
    ''' <summary>
    ''' MES_TEMPERR has three parts at 28 to 30.
    ''' </summary>
    Public Const MES_TEMPERR_0 As Integer = 28
    Public Const MES_TEMPERR_1 As Integer = 29
    Public Const MES_TEMPERR_2 As Integer = 30
    Public Const MES_SWITCHOFF_0 As Integer = 31
    Public Const MES_SWITCHOFF_1 As Integer = 32
    ''' <summary>
    ''' MES_CONFIGDISPGB has four parts at 33 to 36. MES_CONFIGDISPBWA, at 170 to 172, has three.
    ''' </summary>
    Public Const MES_CONFIGDISPGB_0 As Integer = 33
    Public Const MES_CONFIGDISPGB_1 As Integer = 34
    Public Const MES_CONFIGDISPGB_2 As Integer = 35
    Public Const MES_CONFIGDISPGB_3 As Integer = 36
    ''' <summary>
    ''' MES_CLEARRES_0 and _1 at 37 and 38 differ from MES_WANTTOCLEARRESULTS_0 and _1 at 250 and
    ''' 251.
    ''' </summary>
    Public Const MES_CLEARRES_0 As Integer = 37
    Public Const MES_CLEARRES_1 As Integer = 38
    ''' <summary>
    ''' Many messages share the clean prism stem: MES_CLEANPRISM at 39 and 40, MES_CHECKCLEANPRISM
    ''' at 41 and 42, MES_CLEANPRISMSAMFOUND at 117 to 119, MES_MEASCLEANPRISM = 402,
    ''' MES_CLEANPRISMTHROUGHLY at 403 and 404, MES_CLEANINGTHEPRISM = 410, MES_RECCLEANPRISM = 435
    ''' and MES_CLEANPRISMOK at 511 and 512.
    ''' </summary>
    Public Const MES_CLEANPRISM_0 As Integer = 39
    Public Const MES_CLEANPRISM_1 As Integer = 40
    Public Const MES_CHECKCLEANPRISM_0 As Integer = 41
    Public Const MES_CHECKCLEANPRISM_1 As Integer = 42
    Public Const MES_APPLYSPAN As Integer = 43
    Public Const MES_APPLYZERO As Integer = 44
    Public Const MES_WAITSTAB As Integer = 45
    Public Const MES_HELPCONT_0 As Integer = 46
    Public Const MES_HELPCONT_1 As Integer = 47
    Public Const MES_HELPCONT_2 As Integer = 48
    Public Const MES_HELPCONT_3 As Integer = 49
    ''' <summary>
    ''' The WEB, TEL and FAX parts follow MES_HELPCONT_3 = 49 at 50 to 52. The contact help message
    ''' therefore spans 46 to 52, with named rather than numbered tail parts.
    ''' </summary>
    Public Const MES_HELPCONT_WEB As Integer = 50
    Public Const MES_HELPCONT_TEL As Integer = 51
    Public Const MES_HELPCONT_FAX As Integer = 52
    ''' <summary>
    ''' Wizard steps 1 to 3 each take four numbers in the order title _0, title _1, text _0, text
    ''' _1. Step 1 has 53 to 56, step 2 has 57 to 60 and step 3 has 61 to 64.
    ''' </summary>
    Public Const MES_SETWIZ1TITLE_0 As Integer = 53
    Public Const MES_SETWIZ1TITLE_1 As Integer = 54
    Public Const MES_SETWIZ1TEXT_0 As Integer = 55
    Public Const MES_SETWIZ1TEXT_1 As Integer = 56
    Public Const MES_SETWIZ2TITLE_0 As Integer = 57
    Public Const MES_SETWIZ2TITLE_1 As Integer = 58
    Public Const MES_SETWIZ2TEXT_0 As Integer = 59
    Public Const MES_SETWIZ2TEXT_1 As Integer = 60
    Public Const MES_SETWIZ3TITLE_0 As Integer = 61
    Public Const MES_SETWIZ3TITLE_1 As Integer = 62
    Public Const MES_SETWIZ3TEXT_0 As Integer = 63
    Public Const MES_SETWIZ3TEXT_1 As Integer = 64
    Public Const MES_SETWIZ4TITLE_0 As Integer = 65
    ''' <summary>
    ''' Wizard step 4 has a single title part, MES_SETWIZ4TITLE_0. Steps 1 to 3 each have _0 and _1,
    ''' while steps 4 to 7 each have only a _0 title.
    ''' </summary>
    Public Const MES_SETWIZ4TEXT_0 As Integer = 66
    Public Const MES_SETWIZ4TEXT_1 As Integer = 67
    ''' <summary>
    ''' Steps 5 and 6 each have a title and three text parts: 68 to 71 and 72 to 75. Step 4 has only
    ''' two text parts, at 66 and 67.
    ''' </summary>
    Public Const MES_SETWIZ5TITLE_0 As Integer = 68
    Public Const MES_SETWIZ5TEXT_0 As Integer = 69
    Public Const MES_SETWIZ5TEXT_1 As Integer = 70
    Public Const MES_SETWIZ5TEXT_2 As Integer = 71
    Public Const MES_SETWIZ6TITLE_0 As Integer = 72
    Public Const MES_SETWIZ6TEXT_0 As Integer = 73
    Public Const MES_SETWIZ6TEXT_1 As Integer = 74
    Public Const MES_SETWIZ6TEXT_2 As Integer = 75
    ''' <summary>
    ''' MES_SCALEUSED has three parts at 76 to 78.
    ''' </summary>
    Public Const MES_SCALEUSED_0 As Integer = 76
    Public Const MES_SCALEUSED_1 As Integer = 77
    Public Const MES_SCALEUSED_2 As Integer = 78
    ''' <summary>
    ''' MES_SELECTPROFILE, MES_PROFILENO, MES_PROFILENAME and MES_NOPROFILE run from 79 to 82 as
    ''' four single messages.
    ''' </summary>
    Public Const MES_SELECTPROFILE As Integer = 79
    Public Const MES_PROFILENO As Integer = 80
    Public Const MES_PROFILENAME As Integer = 81
    Public Const MES_NOPROFILE As Integer = 82
    ''' <summary>
    ''' MES_TCDELETE has three parts at 83 to 85. MES_TCINUSECANTDEL_0 to _2 at 520 to 522 are
    ''' separate.
    ''' </summary>
    Public Const MES_TCDELETE_0 As Integer = 83
    Public Const MES_TCDELETE_1 As Integer = 84
    Public Const MES_TCDELETE_2 As Integer = 85
    ''' <summary>
    ''' The ten calibration report parts run from _0 = 86 to _9 = 95. The four PDF parts follow
    ''' straight on at 96 to 99.
    ''' </summary>
    Public Const MES_CALIBREP_0 As Integer = 86
    Public Const MES_CALIBREP_1 As Integer = 87
    Public Const MES_CALIBREP_2 As Integer = 88
    Public Const MES_CALIBREP_3 As Integer = 89
    Public Const MES_CALIBREP_4 As Integer = 90
    Public Const MES_CALIBREP_5 As Integer = 91
    Public Const MES_CALIBREP_6 As Integer = 92
    Public Const MES_CALIBREP_7 As Integer = 93
    Public Const MES_CALIBREP_8 As Integer = 94
    Public Const MES_CALIBREP_9 As Integer = 95
    Public Const MES_CALIBREP_PDF_0 As Integer = 96
    Public Const MES_CALIBREP_PDF_1 As Integer = 97
    Public Const MES_CALIBREP_PDF_2 As Integer = 98
    Public Const MES_CALIBREP_PDF_3 As Integer = 99
    ''' <summary>
    ''' MES_PROFLIST has two parts at 100 and 101. MES_PROFDELNUM_0 to _2 follow later, at 114 to
    ''' 116.
    ''' </summary>
    Public Const MES_PROFLIST_0 As Integer = 100
    Public Const MES_PROFLIST_1 As Integer = 101
    ''' <summary>
    ''' The presser messages are spread out: MES_LOWERPRESS at 102 and 103, MES_WAITPRESSERLOWERED
    ''' at 399 and 400, MES_LOWERPRESSEROK at 405 and 406, and MES_LOWERPRESSER at 407 and 408.
    ''' </summary>
    Public Const MES_LOWERPRESS_0 As Integer = 102
    Public Const MES_LOWERPRESS_1 As Integer = 103
    ''' <summary>
    ''' MES_ALLOWTOSTAB_0 and _1 at 104 and 105 differ from MES_WAITINSTSTAB_0 and _1 at 112 and 113
    ''' and from MES_WAITSTAB = 45.
    ''' </summary>
    Public Const MES_ALLOWTOSTAB_0 As Integer = 104
    Public Const MES_ALLOWTOSTAB_1 As Integer = 105
    Public Const MES_PRESSON_0 As Integer = 106
    Public Const MES_PRESSON_1 As Integer = 107
    Public Const MES_MOVEPRESSER_0 As Integer = 108
    Public Const MES_MOVEPRESSER_1 As Integer = 109
    ''' <summary>
    ''' MES_CALIBREPORT = 110 is one single message, separate from the ten MES_CALIBREP parts at 86
    ''' to 95.
    ''' </summary>
    Public Const MES_CALIBREPORT As Integer = 110
    Public Const MES_SAMPLEOPTICS As Integer = 111
    Public Const MES_WAITINSTSTAB_0 As Integer = 112
    Public Const MES_WAITINSTSTAB_1 As Integer = 113
    Public Const MES_PROFDELNUM_0 As Integer = 114
    Public Const MES_PROFDELNUM_1 As Integer = 115
    Public Const MES_PROFDELNUM_2 As Integer = 116
    Public Const MES_CLEANPRISMSAMFOUND_0 As Integer = 117
    Public Const MES_CLEANPRISMSAMFOUND_1 As Integer = 118
    Public Const MES_CLEANPRISMSAMFOUND_2 As Integer = 119
    Public Const MES_CALIBFAILED_0 As Integer = 120
    Public Const MES_CALIBFAILED_1 As Integer = 121
    Public Const MES_CALIBFAILED_2 As Integer = 122
    ''' <summary>
    ''' MES_ENTERNEWPIN = 123 differs from MES_ENTERPIN = 1.
    ''' </summary>
    Public Const MES_ENTERNEWPIN As Integer = 123
    Public Const MES_PINDISABLE_0 As Integer = 124
    ''' <summary>
    ''' The parts after MES_PINDISABLE_0 are lettered, not numbered. _A = 125 and _B = 126 follow _0
    ''' directly, while _C = 297 and _D = 564 come much later in the series.
    ''' </summary>
    Public Const MES_PINDISABLE_A As Integer = 125
    Public Const MES_PINDISABLE_B As Integer = 126
    Public Const MES_APPLYMIDPOINT As Integer = 127
    ''' <summary>
    ''' MES_NOTSUFFRIGHTS has two parts at 128 and 129.
    ''' </summary>
    Public Const MES_NOTSUFFRIGHTS_0 As Integer = 128
    Public Const MES_NOTSUFFRIGHTS_1 As Integer = 129
    Public Const MES_AUTOCALLOGIN_0 As Integer = 130
    Public Const MES_AUTOCALLOGIN_1 As Integer = 131
    Public Const MES_AUTOCALLOGIN_2 As Integer = 132
    Public Const MES_NOOFRESULTS As Integer = 133
    ''' <summary>
    ''' MES_AREYOUSURE = 134 is one generic single message. The confirmation messages such as
    ''' MES_DEFAULTSURE and MES_CLONESURE have their own parts.
    ''' </summary>
    Public Const MES_AREYOUSURE As Integer = 134
    ''' <summary>
    ''' MES_PINLENCHLEVEL has five parts at 135 to 139. MES_PINLENCHCUST follows with four parts at
    ''' 140 to 143.
    ''' </summary>
    Public Const MES_PINLENCHLEVEL_0 As Integer = 135
    Public Const MES_PINLENCHLEVEL_1 As Integer = 136
    Public Const MES_PINLENCHLEVEL_2 As Integer = 137
    Public Const MES_PINLENCHLEVEL_3 As Integer = 138
    Public Const MES_PINLENCHLEVEL_4 As Integer = 139
    Public Const MES_PINLENCHCUST_0 As Integer = 140
    Public Const MES_PINLENCHCUST_1 As Integer = 141
    Public Const MES_PINLENCHCUST_2 As Integer = 142
    Public Const MES_PINLENCHCUST_3 As Integer = 143
    Public Const MES_LOGINFAILED_0 As Integer = 144
    Public Const MES_LOGINFAILED_1 As Integer = 145
    Public Const MES_LOGINFAILED_2 As Integer = 146
    Public Const MES_PINRESET_0 As Integer = 147
    Public Const MES_PINRESET_1 As Integer = 148
    ''' <summary>
    ''' MES_NEWUSERSURE has three parts at 149 to 151.
    ''' </summary>
    Public Const MES_NEWUSERSURE_0 As Integer = 149
    Public Const MES_NEWUSERSURE_1 As Integer = 150
    Public Const MES_NEWUSERSURE_2 As Integer = 151
    Public Const MES_ACCOUNTLOCKED_0 As Integer = 152
    Public Const MES_ACCOUNTLOCKED_1 As Integer = 153
    ''' <summary>
    ''' MES_RESETPIN = 154 differs from NAM_RESETPIN = 159 and from the two parts MES_PINRESET_0 and
    ''' _1 at 147 and 148.
    ''' </summary>
    Public Const MES_RESETPIN As Integer = 154
    ''' <summary>
    ''' MES_PROCESSDATA = 155 differs from MES_SENDINGDATA = 473.
    ''' </summary>
    Public Const MES_PROCESSDATA As Integer = 155
    ''' <summary>
    ''' This stem has three numbers in three series: MES_MODECONFIG = 156, NAM_MODECONFIG = 245 and
    ''' TITLE_Mode_Config = 35.
    ''' </summary>
    Public Const MES_MODECONFIG As Integer = 156
    ''' <summary>
    ''' The tag messages are MES_PLACETAGREAD at 157 and 158, MES_TAGNOTRECOG = 159, MES_TAGSUCCESS
    ''' = 164 and MES_TAGNOTUNIQUE = 165. Other entries lie between them.
    ''' </summary>
    Public Const MES_PLACETAGREAD_0 As Integer = 157
    Public Const MES_PLACETAGREAD_1 As Integer = 158
    Public Const MES_TAGNOTRECOG As Integer = 159
    ''' <summary>
    ''' MES_ALLRESULTS = 160 and MES_RESULTBYONLY = 161 are adjacent single messages.
    ''' </summary>
    Public Const MES_ALLRESULTS As Integer = 160
    Public Const MES_RESULTBYONLY As Integer = 161
    ''' <summary>
    ''' MES_LOGGEDOUT = 162 and MES_LOGGEDIN = 163 are adjacent single messages.
    ''' </summary>
    Public Const MES_LOGGEDOUT As Integer = 162
    Public Const MES_LOGGEDIN As Integer = 163
    Public Const MES_TAGSUCCESS As Integer = 164
    Public Const MES_TAGNOTUNIQUE As Integer = 165
    ''' <summary>
    ''' Wizard step 7 sits at 166 to 169, after the tag messages, not beside step 6 at 72 to 75.
    ''' </summary>
    Public Const MES_SETWIZ7TITLE_0 As Integer = 166
    Public Const MES_SETWIZ7TEXT_0 As Integer = 167
    Public Const MES_SETWIZ7TEXT_1 As Integer = 168
    Public Const MES_SETWIZ7TEXT_2 As Integer = 169
    Public Const MES_CONFIGDISPBWA_0 As Integer = 170
    Public Const MES_CONFIGDISPBWA_1 As Integer = 171
    Public Const MES_CONFIGDISPBWA_2 As Integer = 172
    ''' <summary>
    ''' MES_CONFIGDISPPRESS0_0 and _1 are two parts at 173 and 174. MES_CONFIGDISPPRESSOK = 175
    ''' follows as its own entry.
    ''' </summary>
    Public Const MES_CONFIGDISPPRESS0_0 As Integer = 173
    Public Const MES_CONFIGDISPPRESS0_1 As Integer = 174
    Public Const MES_CONFIGDISPPRESSOK As Integer = 175
    ''' <summary>
    ''' MES_APPLYOFFSETMETH at 176 and 177 and MES_APPLYOFFSETMEAS at 178 and 179 are two two-part
    ''' messages, back to back.
    ''' </summary>
    Public Const MES_APPLYOFFSETMETH_0 As Integer = 176
    Public Const MES_APPLYOFFSETMETH_1 As Integer = 177
    Public Const MES_APPLYOFFSETMEAS_0 As Integer = 178
    Public Const MES_APPLYOFFSETMEAS_1 As Integer = 179
    ''' <summary>
    ''' MES_RESETTHECONSTANTS has two parts at 180 and 181.
    ''' </summary>
    Public Const MES_RESETTHECONSTANTS_0 As Integer = 180
    Public Const MES_RESETTHECONSTANTS_1 As Integer = 181
    ''' <summary>
    ''' MES_APPLYCANT has four parts at 182 to 185.
    ''' </summary>
    Public Const MES_APPLYCANT_0 As Integer = 182
    Public Const MES_APPLYCANT_1 As Integer = 183
    Public Const MES_APPLYCANT_2 As Integer = 184
    Public Const MES_APPLYCANT_3 As Integer = 185
    Public Const MES_LASTMEASREAD As Integer = 186
    ''' <summary>
    ''' MES_DUPLICATEPINS has four parts at 187 to 190. MES_PINRESETERR follows with three parts at
    ''' 191 to 193.
    ''' </summary>
    Public Const MES_DUPLICATEPINS_0 As Integer = 187
    Public Const MES_DUPLICATEPINS_1 As Integer = 188
    Public Const MES_DUPLICATEPINS_2 As Integer = 189
    Public Const MES_DUPLICATEPINS_3 As Integer = 190
    Public Const MES_PINRESETERR_0 As Integer = 191
    Public Const MES_PINRESETERR_1 As Integer = 192
    Public Const MES_PINRESETERR_2 As Integer = 193
    ''' <summary>
    ''' MES_ACCOUNTLOCKED = 194 is a message of its own. It is separate from the two parts
    ''' MES_ACCOUNTLOCKED_0 and _1 at 152 and 153, and from MES_ACCOUNTLOCKEDSEEADMIN_0 and _1 at
    ''' 195 and 196.
    ''' </summary>
    Public Const MES_ACCOUNTLOCKED As Integer = 194
    Public Const MES_ACCOUNTLOCKEDSEEADMIN_0 As Integer = 195
    Public Const MES_ACCOUNTLOCKEDSEEADMIN_1 As Integer = 196
    ''' <summary>
    ''' MES_PINTOOOLD has two parts at 197 and 198, and MES_PINPREVUSED has three at 199 to 201.
    ''' </summary>
    Public Const MES_PINTOOOLD_0 As Integer = 197
    Public Const MES_PINTOOOLD_1 As Integer = 198
    Public Const MES_PINPREVUSED_0 As Integer = 199
    Public Const MES_PINPREVUSED_1 As Integer = 200
    Public Const MES_PINPREVUSED_2 As Integer = 201
    ''' <summary>
    ''' Four single messages run from 202 to 205 in two pairs: selected result and no result
    ''' selected, then selected event and no event selected.
    ''' </summary>
    Public Const MES_SELECTEDRESULT As Integer = 202
    Public Const MES_NORESULTSELECTED As Integer = 203
    Public Const MES_SELECTEDEVENT As Integer = 204
    Public Const MES_NOEVENTSELECTED As Integer = 205
    ''' <summary>
    ''' MES_XOFX = 206 is one of several separate entries with this ending: MES_STARTINGUPXOFX =
    ''' 273, MES_STEPXOFX = 409, MES_PAGEXOFX = 423 and MES_COPYINGFILEXOFX = 477.
    ''' </summary>
    Public Const MES_XOFX As Integer = 206
    ''' <summary>
    ''' MES_ITEMPRECONFIG = 207 and MES_STARTINGMEASUREMENT = 208 are single messages.
    ''' </summary>
    Public Const MES_ITEMPRECONFIG As Integer = 207
    Public Const MES_STARTINGMEASUREMENT As Integer = 208
    ''' <summary>
    ''' MES_CHAMBEREMPTY has two parts at 209 and 210. MES_CHAMBEREMPTYTUBE has three parts at 274
    ''' to 276.
    ''' </summary>
    Public Const MES_CHAMBEREMPTY_0 As Integer = 209
    Public Const MES_CHAMBEREMPTY_1 As Integer = 210
    ''' <summary>
    ''' MES_CALIBWARNING has three parts at 211 to 213.
    ''' </summary>
    Public Const MES_CALIBWARNING_0 As Integer = 211
    Public Const MES_CALIBWARNING_1 As Integer = 212
    Public Const MES_CALIBWARNING_2 As Integer = 213
    Public Const MES_ATLEASTONEEVENT_0 As Integer = 214
    Public Const MES_ATLEASTONEEVENT_1 As Integer = 215
    ''' <summary>
    ''' MES_USBDETECTED at 216 and 217 and MES_USBNOTDETECTED at 218 and 219 are two two-part
    ''' messages, back to back.
    ''' </summary>
    Public Const MES_USBDETECTED_0 As Integer = 216
    Public Const MES_USBDETECTED_1 As Integer = 217
    Public Const MES_USBNOTDETECTED_0 As Integer = 218
    Public Const MES_USBNOTDETECTED_1 As Integer = 219
    ''' <summary>
    ''' MES_NETWORKCHANGED has four parts at 220 to 223.
    ''' </summary>
    Public Const MES_NETWORKCHANGED_0 As Integer = 220
    Public Const MES_NETWORKCHANGED_1 As Integer = 221
    Public Const MES_NETWORKCHANGED_2 As Integer = 222
    Public Const MES_NETWORKCHANGED_3 As Integer = 223
    ''' <summary>
    ''' MES_USBTOMANYSTORAGE has three parts at 224 to 226. MES_USBERROR follows with two parts at
    ''' 227 and 228.
    ''' </summary>
    Public Const MES_USBTOMANYSTORAGE_0 As Integer = 224
    Public Const MES_USBTOMANYSTORAGE_1 As Integer = 225
    Public Const MES_USBTOMANYSTORAGE_2 As Integer = 226
    Public Const MES_USBERROR_0 As Integer = 227
    Public Const MES_USBERROR_1 As Integer = 228
    ''' <summary>
    ''' MES_CLONESURE has three parts at 229 to 231.
    ''' </summary>
    Public Const MES_CLONESURE_0 As Integer = 229
    Public Const MES_CLONESURE_1 As Integer = 230
    Public Const MES_CLONESURE_2 As Integer = 231
    ''' <summary>
    ''' MES_COPYINGPDFS = 232 and MES_MOVINGPDFS = 233 differ from MES_COPYINGFILES = 661 and
    ''' MES_MOVINGFILES = 662.
    ''' </summary>
    Public Const MES_COPYINGPDFS As Integer = 232
    Public Const MES_MOVINGPDFS As Integer = 233
    ''' <summary>
    ''' MES_BACKINGUPCONFIG = 234 differs from MES_BACKINGUPSYSTEM = 682.
    ''' </summary>
    Public Const MES_BACKINGUPCONFIG As Integer = 234
    ''' <summary>
    ''' MES_CLONEFROM = 235 and MES_CLONINGFROM = 238 are messages. The name text with the same stem
    ''' is NAM_CLONEFROM = 219.
    ''' </summary>
    Public Const MES_CLONEFROM As Integer = 235
    ''' <summary>
    ''' MES_AUTOBACKUP has two parts at 236 and 237.
    ''' </summary>
    Public Const MES_AUTOBACKUP_0 As Integer = 236
    Public Const MES_AUTOBACKUP_1 As Integer = 237
    Public Const MES_CLONINGFROM As Integer = 238
    ''' <summary>
    ''' MES_SUREUPDATE has two parts at 239 and 240. The single messages MES_UPDATESTARTED = 241 and
    ''' MES_PREPARINGUPDATE = 242 follow.
    ''' </summary>
    Public Const MES_SUREUPDATE_0 As Integer = 239
    Public Const MES_SUREUPDATE_1 As Integer = 240
    Public Const MES_UPDATESTARTED As Integer = 241
    Public Const MES_PREPARINGUPDATE As Integer = 242
    ''' <summary>
    ''' MES_OUTPUTCALIBREP has two parts at 243 and 244. MES_OUTPUTMETHODLIST = 245 and
    ''' MES_OUTPUTRECORD = 382 are single messages.
    ''' </summary>
    Public Const MES_OUTPUTCALIBREP_0 As Integer = 243
    Public Const MES_OUTPUTCALIBREP_1 As Integer = 244
    Public Const MES_OUTPUTMETHODLIST As Integer = 245
    ''' <summary>
    ''' MES_UNABLEPDFMETHODLIST has four parts at 246 to 249.
    ''' </summary>
    Public Const MES_UNABLEPDFMETHODLIST_0 As Integer = 246
    Public Const MES_UNABLEPDFMETHODLIST_1 As Integer = 247
    Public Const MES_UNABLEPDFMETHODLIST_2 As Integer = 248
    Public Const MES_UNABLEPDFMETHODLIST_3 As Integer = 249
    Public Const MES_WANTTOCLEARRESULTS_0 As Integer = 250
    Public Const MES_WANTTOCLEARRESULTS_1 As Integer = 251
    ''' <summary>
    ''' MES_CONFIRMNEWLAMP has two parts at 252 and 253. MES_LAMPCHANGEDETAILS follows with five
    ''' parts at 254 to 258.
    ''' </summary>
    Public Const MES_CONFIRMNEWLAMP_0 As Integer = 252
    Public Const MES_CONFIRMNEWLAMP_1 As Integer = 253
    Public Const MES_LAMPCHANGEDETAILS_0 As Integer = 254
    Public Const MES_LAMPCHANGEDETAILS_1 As Integer = 255
    Public Const MES_LAMPCHANGEDETAILS_2 As Integer = 256
    Public Const MES_LAMPCHANGEDETAILS_3 As Integer = 257
    Public Const MES_LAMPCHANGEDETAILS_4 As Integer = 258
    ''' <summary>
    ''' MES_TOUCHDISABLED has two parts at 259 and 260.
    ''' </summary>
    Public Const MES_TOUCHDISABLED_0 As Integer = 259
    Public Const MES_TOUCHDISABLED_1 As Integer = 260
    ''' <summary>
    ''' Five single status messages run from 261 to 265: changing wavelength, stabilising, zeroing,
    ''' spanning and temperature stabilising.
    ''' </summary>
    Public Const MES_CHANGINGWAVELEN As Integer = 261
    Public Const MES_STABILISING As Integer = 262
    Public Const MES_ZEROING As Integer = 263
    Public Const MES_SPANNING As Integer = 264
    Public Const MES_TEMPSTABILISING As Integer = 265
    ''' <summary>
    ''' MES_ZEROING = 263 differs from COMMAND_Zeroing = 38 and from NAM_ZERO = 6.
    ''' </summary>
    Public Const MES_ZEROONCESTAB As Integer = 266
    Public Const MES_ZEROREQUIRED As Integer = 267
    ''' <summary>
    ''' MES_STARTUPCOMP has two parts at 268 and 269.
    ''' </summary>
    Public Const MES_STARTUPCOMP_0 As Integer = 268
    Public Const MES_STARTUPCOMP_1 As Integer = 269
    ''' <summary>
    ''' MES_TEMPANDWAVE, MES_TEMPCHANGED and MES_WAVELENCHANGED run from 270 to 272 as three single
    ''' messages.
    ''' </summary>
    Public Const MES_TEMPANDWAVE As Integer = 270
    Public Const MES_TEMPCHANGED As Integer = 271
    Public Const MES_WAVELENCHANGED As Integer = 272
    Public Const MES_STARTINGUPXOFX As Integer = 273
    Public Const MES_CHAMBEREMPTYTUBE_0 As Integer = 274
    Public Const MES_CHAMBEREMPTYTUBE_1 As Integer = 275
    Public Const MES_CHAMBEREMPTYTUBE_2 As Integer = 276
    ''' <summary>
    ''' MES_UNDOCALIBNM has three parts at 277 to 279.
    ''' </summary>
    Public Const MES_UNDOCALIBNM_0 As Integer = 277
    Public Const MES_UNDOCALIBNM_1 As Integer = 278
    Public Const MES_UNDOCALIBNM_2 As Integer = 279
    ''' <summary>
    ''' MES_ERRORDATEFORMAT_0 and _1 at 280 and 281 differ from MES_DATETIMEFORMATERR_0 and _1 at
    ''' 568 and 569.
    ''' </summary>
    Public Const MES_ERRORDATEFORMAT_0 As Integer = 280
    Public Const MES_ERRORDATEFORMAT_1 As Integer = 281
    Public Const MES_OPERATIONFAILED As Integer = 282
    ''' <summary>
    ''' Six single DOTS messages run from MES_RECORDDOTS = 283 to MES_SETRFIDDOTS = 288.
    ''' MES_SETUSERSETTINGSDOTS = 465 stands apart.
    ''' </summary>
    Public Const MES_RECORDDOTS As Integer = 283
    Public Const MES_SETLANGDOTS As Integer = 284
    Public Const MES_SETCLOCKDOTS As Integer = 285
    Public Const MES_SETREADDOTS As Integer = 286
    Public Const MES_SETRECORDDOTS As Integer = 287
    Public Const MES_SETRFIDDOTS As Integer = 288
    ''' <summary>
    ''' MES_SETUPTASKS has three parts at 289 to 291.
    ''' </summary>
    Public Const MES_SETUPTASKS_0 As Integer = 289
    Public Const MES_SETUPTASKS_1 As Integer = 290
    Public Const MES_SETUPTASKS_2 As Integer = 291
    ''' <summary>
    ''' MES_LIMITERROR has two parts at 292 and 293.
    ''' </summary>
    Public Const MES_LIMITERROR_0 As Integer = 292
    Public Const MES_LIMITERROR_1 As Integer = 293
    ''' <summary>
    ''' MES_DELAYSECLEFT = 294 and MES_PREPAIRSECLEFT = 295 are adjacent single messages.
    ''' </summary>
    Public Const MES_DELAYSECLEFT As Integer = 294
    Public Const MES_PREPAIRSECLEFT As Integer = 295
    Public Const MES_TEMPSPREADAIM As Integer = 296
    ''' <summary>
    ''' MES_PINDISABLE_C stands at 297, far from MES_PINDISABLE_0, _A and _B at 124 to 126. Counting
    ''' on from 126 reaches MES_APPLYMIDPOINT at 127, not this part, so each part of this message is
    ''' reached only through its own constant.
    ''' </summary>
    Public Const MES_PINDISABLE_C As Integer = 297
    Public Const MES_ACCEPTABLERANGE As Integer = 298
    ''' <summary>
    ''' MES_FILENOTCOMPATIBLE = 299 differs from MES_FILESNOTCOMPAT = 474 and MES_CHECKINGCOMPAT =
    ''' 470.
    ''' </summary>
    Public Const MES_FILENOTCOMPATIBLE As Integer = 299
    ''' <summary>
    ''' MES_FILEADDFROMUSB at 300 and 301 and MES_FILEADDFROMNET at 302 and 303 are two two-part
    ''' messages, back to back.
    ''' </summary>
    Public Const MES_FILEADDFROMUSB_0 As Integer = 300
    Public Const MES_FILEADDFROMUSB_1 As Integer = 301
    Public Const MES_FILEADDFROMNET_0 As Integer = 302
    Public Const MES_FILEADDFROMNET_1 As Integer = 303
    ''' <summary>
    ''' MES_FILEEXISTOVERWR has two parts at 304 and 305. The single messages MES_FILESAVEDTO = 306
    ''' and MES_FILESSTOREDTO = 307 follow.
    ''' </summary>
    Public Const MES_FILEEXISTOVERWR_0 As Integer = 304
    Public Const MES_FILEEXISTOVERWR_1 As Integer = 305
    Public Const MES_FILESAVEDTO As Integer = 306
    Public Const MES_FILESSTOREDTO As Integer = 307
    Public Const MES_FILTEREDBYDATE As Integer = 308
    ''' <summary>
    ''' MES_PRINTHEADER has ten parts, _0 = 309 to _9 = 318.
    ''' </summary>
    Public Const MES_PRINTHEADER_0 As Integer = 309
    Public Const MES_PRINTHEADER_1 As Integer = 310
    Public Const MES_PRINTHEADER_2 As Integer = 311
    Public Const MES_PRINTHEADER_3 As Integer = 312
    Public Const MES_PRINTHEADER_4 As Integer = 313
    Public Const MES_PRINTHEADER_5 As Integer = 314
    Public Const MES_PRINTHEADER_6 As Integer = 315
    Public Const MES_PRINTHEADER_7 As Integer = 316
    Public Const MES_PRINTHEADER_8 As Integer = 317
    Public Const MES_PRINTHEADER_9 As Integer = 318
    ''' <summary>
    ''' MES_PRINTCOMPDATA has three parts at 319 to 321, and MES_PRINTADDDATA has four at 322 to
    ''' 325.
    ''' </summary>
    Public Const MES_PRINTCOMPDATA_0 As Integer = 319
    Public Const MES_PRINTCOMPDATA_1 As Integer = 320
    Public Const MES_PRINTCOMPDATA_2 As Integer = 321
    Public Const MES_PRINTADDDATA_0 As Integer = 322
    Public Const MES_PRINTADDDATA_1 As Integer = 323
    Public Const MES_PRINTADDDATA_2 As Integer = 324
    Public Const MES_PRINTADDDATA_3 As Integer = 325
    Public Const MES_PRINTSTATS_0 As Integer = 326
    Public Const MES_PRINTSTATS_1 As Integer = 327
    Public Const MES_PRINTSTATS_2 As Integer = 328
    Public Const MES_PRINTSTATS_3 As Integer = 329
    Public Const MES_PRINTSTATS_4 As Integer = 330
    Public Const MES_PRINTSTATS_5 As Integer = 331
    Public Const MES_PRINTSTATS_6 As Integer = 332
    Public Const MES_PRINTSTATS_7 As Integer = 333
    ''' <summary>
    ''' This message has eleven parts, _0 = 334 to _10 = 344. Numbers follow the numeric value of
    ''' the suffix, so _10 comes after _9 at 343, not after _1.
    ''' </summary>
    Public Const MES_PRINT24DATA_0 As Integer = 334
    Public Const MES_PRINT24DATA_1 As Integer = 335
    Public Const MES_PRINT24DATA_2 As Integer = 336
    Public Const MES_PRINT24DATA_3 As Integer = 337
    Public Const MES_PRINT24DATA_4 As Integer = 338
    Public Const MES_PRINT24DATA_5 As Integer = 339
    Public Const MES_PRINT24DATA_6 As Integer = 340
    Public Const MES_PRINT24DATA_7 As Integer = 341
    Public Const MES_PRINT24DATA_8 As Integer = 342
    Public Const MES_PRINT24DATA_9 As Integer = 343
    Public Const MES_PRINT24DATA_10 As Integer = 344
    ''' <summary>
    ''' MES_PDFUNABLETOCREATEA has two parts at 345 and 346. MES_PDFUNABLETOCREATEB has four at 347
    ''' to 350.
    ''' </summary>
    Public Const MES_PDFUNABLETOCREATEA_0 As Integer = 345
    Public Const MES_PDFUNABLETOCREATEA_1 As Integer = 346
    Public Const MES_PDFUNABLETOCREATEB_0 As Integer = 347
    Public Const MES_PDFUNABLETOCREATEB_1 As Integer = 348
    Public Const MES_PDFUNABLETOCREATEB_2 As Integer = 349
    Public Const MES_PDFUNABLETOCREATEB_3 As Integer = 350
    ''' <summary>
    ''' MES_PDFHEADER has three parts at 351 to 353, MES_PDFREADINFO has five at 354 to 358, and
    ''' MES_PDFSINGREAD has two at 359 and 360.
    ''' </summary>
    Public Const MES_PDFHEADER_0 As Integer = 351
    Public Const MES_PDFHEADER_1 As Integer = 352
    Public Const MES_PDFHEADER_2 As Integer = 353
    Public Const MES_PDFREADINFO_0 As Integer = 354
    Public Const MES_PDFREADINFO_1 As Integer = 355
    Public Const MES_PDFREADINFO_2 As Integer = 356
    Public Const MES_PDFREADINFO_3 As Integer = 357
    Public Const MES_PDFREADINFO_4 As Integer = 358
    Public Const MES_PDFSINGREAD_0 As Integer = 359
    Public Const MES_PDFSINGREAD_1 As Integer = 360
    ''' <summary>
    ''' The filter change messages fill 361 to 377, seventeen numbers in all. CON and REP have three
    ''' parts each, DAT and PAR have two each, STD and EPP are single, and WARN has five.
    ''' </summary>
    Public Const MES_FILTCHANGECON_0 As Integer = 361
    Public Const MES_FILTCHANGECON_1 As Integer = 362
    Public Const MES_FILTCHANGECON_2 As Integer = 363
    Public Const MES_FILTCHANGEREP_0 As Integer = 364
    Public Const MES_FILTCHANGEREP_1 As Integer = 365
    Public Const MES_FILTCHANGEREP_2 As Integer = 366
    Public Const MES_FILTCHANGEDAT_0 As Integer = 367
    Public Const MES_FILTCHANGEDAT_1 As Integer = 368
    Public Const MES_FILTCHANGEPAR_0 As Integer = 369
    Public Const MES_FILTCHANGEPAR_1 As Integer = 370
    Public Const MES_FILTCHANGESTD As Integer = 371
    Public Const MES_FILTCHANGEEPP As Integer = 372
    Public Const MES_FILTCHANGEWARN_0 As Integer = 373
    Public Const MES_FILTCHANGEWARN_1 As Integer = 374
    Public Const MES_FILTCHANGEWARN_2 As Integer = 375
    Public Const MES_FILTCHANGEWARN_3 As Integer = 376
    Public Const MES_FILTCHANGEWARN_4 As Integer = 377
    ''' <summary>
    ''' MES_STABSUMREPEAT has two parts at 378 and 379. MES_STABSUMSMART = 380 is single.
    ''' </summary>
    Public Const MES_STABSUMREPEAT_0 As Integer = 378
    Public Const MES_STABSUMREPEAT_1 As Integer = 379
    Public Const MES_STABSUMSMART As Integer = 380
    Public Const MES_NOPRINTSELECTED As Integer = 381
    Public Const MES_OUTPUTRECORD As Integer = 382
    ''' <summary>
    ''' MES_SWIPETOSTART = 383 differs from MES_PRESSTOSTART = 549 and MES_TAPTOCONTINUE = 667.
    ''' </summary>
    Public Const MES_SWIPETOSTART As Integer = 383
    ''' <summary>
    ''' MES_AIRFILTERSCHEDREPLACED at 384 and 385 and MES_FILTERLASTCHANGEDON at 386 and 387 are two
    ''' two-part messages. MES_INSTRFILTERCONFIG has three parts at 388 to 390.
    ''' </summary>
    Public Const MES_AIRFILTERSCHEDREPLACED_0 As Integer = 384
    Public Const MES_AIRFILTERSCHEDREPLACED_1 As Integer = 385
    Public Const MES_FILTERLASTCHANGEDON_0 As Integer = 386
    Public Const MES_FILTERLASTCHANGEDON_1 As Integer = 387
    Public Const MES_INSTRFILTERCONFIG_0 As Integer = 388
    Public Const MES_INSTRFILTERCONFIG_1 As Integer = 389
    Public Const MES_INSTRFILTERCONFIG_2 As Integer = 390
    Public Const MES_FILTERCODE22482_0 As Integer = 391
    Public Const MES_FILTERCODE22482_1 As Integer = 392
    ''' <summary>
    ''' MES_PRESSZERO has two parts at 393 and 394. The single messages MES_CAUTION = 395 and
    ''' MES_PRISMISHOT = 396 follow.
    ''' </summary>
    Public Const MES_PRESSZERO_0 As Integer = 393
    Public Const MES_PRESSZERO_1 As Integer = 394
    Public Const MES_CAUTION As Integer = 395
    Public Const MES_PRISMISHOT As Integer = 396
    ''' <summary>
    ''' MES_APPLYSPANB = 397 and MES_APPLYZEROB = 398 are separate from MES_APPLYSPAN = 43 and
    ''' MES_APPLYZERO = 44.
    ''' </summary>
    Public Const MES_APPLYSPANB As Integer = 397
    Public Const MES_APPLYZEROB As Integer = 398
    Public Const MES_WAITPRESSERLOWERED_0 As Integer = 399
    Public Const MES_WAITPRESSERLOWERED_1 As Integer = 400
    ''' <summary>
    ''' MES_ADJUSTINGLIGHT = 401 differs from MES_PREPARINGLIGHTSOURCE = 592.
    ''' </summary>
    Public Const MES_ADJUSTINGLIGHT As Integer = 401
    Public Const MES_MEASCLEANPRISM As Integer = 402
    Public Const MES_CLEANPRISMTHROUGHLY_0 As Integer = 403
    Public Const MES_CLEANPRISMTHROUGHLY_1 As Integer = 404
    Public Const MES_LOWERPRESSEROK_0 As Integer = 405
    Public Const MES_LOWERPRESSEROK_1 As Integer = 406
    Public Const MES_LOWERPRESSER_0 As Integer = 407
    Public Const MES_LOWERPRESSER_1 As Integer = 408
    Public Const MES_STEPXOFX As Integer = 409
    Public Const MES_CLEANINGTHEPRISM As Integer = 410
    Public Const MES_SETTINGTHEZERO As Integer = 411
    Public Const MES_AIMVALUE As Integer = 412
    ''' <summary>
    ''' MES_NOSAMPLEDETECT has two parts at 413 and 414. The single messages MES_CHECKINGSAMPLE =
    ''' 415 and MES_MEASURINGSAMPLE = 416 follow.
    ''' </summary>
    Public Const MES_NOSAMPLEDETECT_0 As Integer = 413
    Public Const MES_NOSAMPLEDETECT_1 As Integer = 414
    Public Const MES_CHECKINGSAMPLE As Integer = 415
    ''' <summary>
    ''' MES_MEASURINGSAMPLE = 416 and NAM_MEASURINGSAMPLE = 318 are different series. A .MESSAGE
    ''' field takes 416 and a .MNAME_IDENT field takes 318.
    ''' </summary>
    Public Const MES_MEASURINGSAMPLE As Integer = 416
    Public Const MES_STABILITYINFO As Integer = 417
    Public Const MES_SELECTUSERGUIDE As Integer = 418
    Public Const MES_NOUSERGUIDES As Integer = 419
    ''' <summary>
    ''' MES_COPYPDFUSB = 420 is a message. NAM_COPYPDFTOUSB = 283 is a name text.
    ''' </summary>
    Public Const MES_COPYPDFUSB As Integer = 420
    Public Const MES_VIEWONSCREEN As Integer = 421
    Public Const MES_TRANSFERCOMPLETE As Integer = 422
    Public Const MES_PAGEXOFX As Integer = 423
    ''' <summary>
    ''' MES_TOUCHFORINSTRUCT at 424 and 425 and MES_TOUCHHIDEINSTRUCT at 426 and 427 are two
    ''' two-part messages, back to back.
    ''' </summary>
    Public Const MES_TOUCHFORINSTRUCT_0 As Integer = 424
    Public Const MES_TOUCHFORINSTRUCT_1 As Integer = 425
    Public Const MES_TOUCHHIDEINSTRUCT_0 As Integer = 426
    Public Const MES_TOUCHHIDEINSTRUCT_1 As Integer = 427
    ''' <summary>
    ''' MES_LASTSERVICEINSP, MES_LASTAIRCHANGE and MES_LASTUSBBACKUP run from 428 to 430 as three
    ''' single messages.
    ''' </summary>
    Public Const MES_LASTSERVICEINSP As Integer = 428
    Public Const MES_LASTAIRCHANGE As Integer = 429
    Public Const MES_LASTUSBBACKUP As Integer = 430
    Public Const MES_REPORTPRINTED As Integer = 431
    ''' <summary>
    ''' MES_TOUCHFORDETAILS has two parts at 432 and 433.
    ''' </summary>
    Public Const MES_TOUCHFORDETAILS_0 As Integer = 432
    Public Const MES_TOUCHFORDETAILS_1 As Integer = 433
    Public Const MES_COLLECTINGMEASUREMENT As Integer = 434
    Public Const MES_RECCLEANPRISM As Integer = 435
    ''' <summary>
    ''' MES_QUITNOTSAVED has three parts at 436 to 438, and MES_NAMEIDNOTVALID has two at 439 and
    ''' 440.
    ''' </summary>
    Public Const MES_QUITNOTSAVED_0 As Integer = 436
    Public Const MES_QUITNOTSAVED_1 As Integer = 437
    Public Const MES_QUITNOTSAVED_2 As Integer = 438
    Public Const MES_NAMEIDNOTVALID_0 As Integer = 439
    Public Const MES_NAMEIDNOTVALID_1 As Integer = 440
    ''' <summary>
    ''' The service inspection messages alternate between single and multi-part entries:
    ''' MES_DAYSOVERDUE = 441, MES_SERVINSPDAYOVER at 442 and 443, MES_DUEINXDAYS = 444, then
    ''' MES_SERVINSPDUEINXDAYS at 445 to 447.
    ''' </summary>
    Public Const MES_DAYSOVERDUE As Integer = 441
    Public Const MES_SERVINSPDAYOVER_0 As Integer = 442
    Public Const MES_SERVINSPDAYOVER_1 As Integer = 443
    Public Const MES_DUEINXDAYS As Integer = 444
    Public Const MES_SERVINSPDUEINXDAYS_0 As Integer = 445
    Public Const MES_SERVINSPDUEINXDAYS_1 As Integer = 446
    Public Const MES_SERVINSPDUEINXDAYS_2 As Integer = 447
    ''' <summary>
    ''' MES_NEXTSERVINSPNOTSCHED has two parts at 448 and 449.
    ''' </summary>
    Public Const MES_NEXTSERVINSPNOTSCHED_0 As Integer = 448
    Public Const MES_NEXTSERVINSPNOTSCHED_1 As Integer = 449
    ''' <summary>
    ''' The filter day messages fill 450 to 455. MES_XDAYSSINCEFILTERREQ and MES_FILTERLASTCHANGEDX
    ''' have two parts each, between the single messages at 450 and 455.
    ''' </summary>
    Public Const MES_REPLACEFILTERTODAY As Integer = 450
    Public Const MES_XDAYSSINCEFILTERREQ_0 As Integer = 451
    Public Const MES_XDAYSSINCEFILTERREQ_1 As Integer = 452
    Public Const MES_FILTERLASTCHANGEDX_0 As Integer = 453
    Public Const MES_FILTERLASTCHANGEDX_1 As Integer = 454
    Public Const MES_FILTERCHANGEDTODAY As Integer = 455
    ''' <summary>
    ''' The seven interval texts run from 456 to 462 in order of increasing interval, from once a
    ''' month to once every two years.
    ''' </summary>
    Public Const MES_ONCEAMONTH As Integer = 456
    Public Const MES_ONCE2MONTHS As Integer = 457
    Public Const MES_QUARTERLY As Integer = 458
    Public Const MES_ONCE6MONTHS As Integer = 459
    Public Const MES_ANNUALLY As Integer = 460
    Public Const MES_ONCE18MONTHS As Integer = 461
    Public Const MES_ONCE2YEARS As Integer = 462
    ''' <summary>
    ''' MES_XDAYSLEFT = 463 and MES_CHANGEDXDAYSAGO = 464 are single messages, directly after the
    ''' interval texts.
    ''' </summary>
    Public Const MES_XDAYSLEFT As Integer = 463
    Public Const MES_CHANGEDXDAYSAGO As Integer = 464
    Public Const MES_SETUSERSETTINGSDOTS As Integer = 465
    Public Const MES_ADVREADCONFIGSUM As Integer = 466
    Public Const MES_AVERAGEDRESULT As Integer = 467
    ''' <summary>
    ''' MES_BIURETCONTENT has two parts at 468 and 469.
    ''' </summary>
    Public Const MES_BIURETCONTENT_0 As Integer = 468
    Public Const MES_BIURETCONTENT_1 As Integer = 469
    Public Const MES_CHECKINGCOMPAT As Integer = 470
    ''' <summary>
    ''' MES_FILTERBYUSER = 471 and MES_FILTERBY = 472 differ from MES_FILTEREDBYDATE = 308 and
    ''' NAM_FILTERBYDATE = 256.
    ''' </summary>
    Public Const MES_FILTERBYUSER As Integer = 471
    Public Const MES_FILTERBY As Integer = 472
    Public Const MES_SENDINGDATA As Integer = 473
    Public Const MES_FILESNOTCOMPAT As Integer = 474
    ''' <summary>
    ''' MES_COPYUSERSWTOUSB has two parts at 475 and 476.
    ''' </summary>
    Public Const MES_COPYUSERSWTOUSB_0 As Integer = 475
    Public Const MES_COPYUSERSWTOUSB_1 As Integer = 476
    Public Const MES_COPYINGFILEXOFX As Integer = 477
    ''' <summary>
    ''' MES_DOWNLOADLATEST has three parts at 478 to 480.
    ''' </summary>
    Public Const MES_DOWNLOADLATEST_0 As Integer = 478
    Public Const MES_DOWNLOADLATEST_1 As Integer = 479
    Public Const MES_DOWNLOADLATEST_2 As Integer = 480
    ''' <summary>
    ''' The six parts of this message run from _0 = 481 to _5 = 486.
    ''' </summary>
    Public Const MES_RESTOREORDEFAULT_0 As Integer = 481
    Public Const MES_RESTOREORDEFAULT_1 As Integer = 482
    Public Const MES_RESTOREORDEFAULT_2 As Integer = 483
    Public Const MES_RESTOREORDEFAULT_3 As Integer = 484
    Public Const MES_RESTOREORDEFAULT_4 As Integer = 485
    Public Const MES_RESTOREORDEFAULT_5 As Integer = 486
    ''' <summary>
    ''' MES_USBWITHBACKUPFILE has four parts at 487 to 490.
    ''' </summary>
    Public Const MES_USBWITHBACKUPFILE_0 As Integer = 487
    Public Const MES_USBWITHBACKUPFILE_1 As Integer = 488
    Public Const MES_USBWITHBACKUPFILE_2 As Integer = 489
    Public Const MES_USBWITHBACKUPFILE_3 As Integer = 490
    ''' <summary>
    ''' MES_RESTFROMINSTR = 491 and MES_INSTRSHUTTINGDOWN = 492 are single messages.
    ''' </summary>
    Public Const MES_RESTFROMINSTR As Integer = 491
    Public Const MES_INSTRSHUTTINGDOWN As Integer = 492
    ''' <summary>
    ''' MES_MEMORYFULL = 493 differs from the name text NAM_MEMFULL = 99.
    ''' </summary>
    Public Const MES_MEMORYFULL As Integer = 493
    ''' <summary>
    ''' The zero and span failure messages alternate: ZEROFAILSTAB at 494 and 495, SPANFAILSTAB at
    ''' 496 and 497, ZEROFAILREZERO at 498 to 500, then SPANFAILRESPAN at 501 to 503.
    ''' </summary>
    Public Const MES_ZEROFAILSTAB_0 As Integer = 494
    Public Const MES_ZEROFAILSTAB_1 As Integer = 495
    Public Const MES_SPANFAILSTAB_0 As Integer = 496
    Public Const MES_SPANFAILSTAB_1 As Integer = 497
    Public Const MES_ZEROFAILREZERO_0 As Integer = 498
    Public Const MES_ZEROFAILREZERO_1 As Integer = 499
    Public Const MES_ZEROFAILREZERO_2 As Integer = 500
    Public Const MES_SPANFAILRESPAN_0 As Integer = 501
    Public Const MES_SPANFAILRESPAN_1 As Integer = 502
    Public Const MES_SPANFAILRESPAN_2 As Integer = 503
    ''' <summary>
    ''' MES_ZEROAPPLYWATER has four parts at 504 to 507.
    ''' </summary>
    Public Const MES_ZEROAPPLYWATER_0 As Integer = 504
    Public Const MES_ZEROAPPLYWATER_1 As Integer = 505
    Public Const MES_ZEROAPPLYWATER_2 As Integer = 506
    Public Const MES_ZEROAPPLYWATER_3 As Integer = 507
    ''' <summary>
    ''' A second set of step 6 texts sits at 508 to 510. It is apart from the first set,
    ''' MES_SETWIZ6TEXT_0 to _2 at 73 to 75, and from the third set at 565 to 567.
    ''' </summary>
    Public Const MES_SETWIZ6BTEXT_0 As Integer = 508
    Public Const MES_SETWIZ6BTEXT_1 As Integer = 509
    Public Const MES_SETWIZ6BTEXT_2 As Integer = 510
    Public Const MES_CLEANPRISMOK_0 As Integer = 511
    Public Const MES_CLEANPRISMOK_1 As Integer = 512
    ''' <summary>
    ''' MES_LOGINFAILED = 513 is separate from the three parts MES_LOGINFAILED_0 to _2 at 144 to
    ''' 146.
    ''' </summary>
    Public Const MES_LOGINFAILED As Integer = 513
    ''' <summary>
    ''' MES_PLEASEINSERTUSB has two parts at 514 and 515. The single MES_SPANSETTINGS = 516 follows.
    ''' </summary>
    Public Const MES_PLEASEINSERTUSB_0 As Integer = 514
    Public Const MES_PLEASEINSERTUSB_1 As Integer = 515
    Public Const MES_SPANSETTINGS As Integer = 516
    ''' <summary>
    ''' MES_SCALEINUSECANTDEL at 517 to 519 and MES_TCINUSECANTDEL at 520 to 522 have three parts
    ''' each, back to back. MES_UNABLEDELASINUSE at 658 to 660 is separate.
    ''' </summary>
    Public Const MES_SCALEINUSECANTDEL_0 As Integer = 517
    Public Const MES_SCALEINUSECANTDEL_1 As Integer = 518
    Public Const MES_SCALEINUSECANTDEL_2 As Integer = 519
    Public Const MES_TCINUSECANTDEL_0 As Integer = 520
    Public Const MES_TCINUSECANTDEL_1 As Integer = 521
    Public Const MES_TCINUSECANTDEL_2 As Integer = 522
    ''' <summary>
    ''' The restore results are MES_RESTORECOMPLETE = 523, MES_RESTOREFAILCOMP with two parts at 524
    ''' and 525, and MES_RESTOREFAIL = 526.
    ''' </summary>
    Public Const MES_RESTORECOMPLETE As Integer = 523
    Public Const MES_RESTOREFAILCOMP_0 As Integer = 524
    Public Const MES_RESTOREFAILCOMP_1 As Integer = 525
    Public Const MES_RESTOREFAIL As Integer = 526
    Public Const MES_CALIBERROR As Integer = 527
    Public Const MES_AIMPOINTOUTRANGE_0 As Integer = 528
    Public Const MES_AIMPOINTOUTRANGE_1 As Integer = 529
    Public Const MES_CHECKAIMPOINT As Integer = 530
    ''' <summary>
    ''' MES_IFPROBPERSISDEF has three parts at 531 to 533.
    ''' </summary>
    Public Const MES_IFPROBPERSISDEF_0 As Integer = 531
    Public Const MES_IFPROBPERSISDEF_1 As Integer = 532
    Public Const MES_IFPROBPERSISDEF_2 As Integer = 533
    ''' <summary>
    ''' The calibration default messages run from 534 to 543: SUREDEFCALIB and ZEROSPANAFTERDEF with
    ''' three parts each, then CALIBHASDEFAULTED and PLEASEZEROSPAN with two each.
    ''' </summary>
    Public Const MES_SUREDEFCALIB_0 As Integer = 534
    Public Const MES_SUREDEFCALIB_1 As Integer = 535
    Public Const MES_SUREDEFCALIB_2 As Integer = 536
    Public Const MES_ZEROSPANAFTERDEF_0 As Integer = 537
    Public Const MES_ZEROSPANAFTERDEF_1 As Integer = 538
    Public Const MES_ZEROSPANAFTERDEF_2 As Integer = 539
    Public Const MES_CALIBHASDEFAULTED_0 As Integer = 540
    Public Const MES_CALIBHASDEFAULTED_1 As Integer = 541
    Public Const MES_PLEASEZEROSPAN_0 As Integer = 542
    Public Const MES_PLEASEZEROSPAN_1 As Integer = 543
    ''' <summary>
    ''' MES_CALIBFAILED = 544 is separate from the three parts MES_CALIBFAILED_0 to _2 at 120 to
    ''' 122, and from MES_CALIBERROR at 527.
    ''' </summary>
    Public Const MES_CALIBFAILED As Integer = 544
    ''' <summary>
    ''' MES_ENSURECALIBOK has three parts at 545 to 547.
    ''' </summary>
    Public Const MES_ENSURECALIBOK_0 As Integer = 545
    Public Const MES_ENSURECALIBOK_1 As Integer = 546
    Public Const MES_ENSURECALIBOK_2 As Integer = 547
    ''' <summary>
    ''' MES_ERRORCODE = 548 differs from NAM_ERROR = 322.
    ''' </summary>
    Public Const MES_ERRORCODE As Integer = 548
    Public Const MES_PRESSTOSTART As Integer = 549
    ''' <summary>
    ''' The long forms MES_REMALLUSBSERADAPT at 550 to 552 and MES_CONNUSBSERADAPT at 553 to 555
    ''' have three parts each. Their SHORT forms at 586 to 589 have two parts each.
    ''' </summary>
    Public Const MES_REMALLUSBSERADAPT_0 As Integer = 550
    Public Const MES_REMALLUSBSERADAPT_1 As Integer = 551
    Public Const MES_REMALLUSBSERADAPT_2 As Integer = 552
    Public Const MES_CONNUSBSERADAPT_0 As Integer = 553
    Public Const MES_CONNUSBSERADAPT_1 As Integer = 554
    Public Const MES_CONNUSBSERADAPT_2 As Integer = 555
    ''' <summary>
    ''' MES_USBSERADAPTFOUND at 556 and 557 and MES_USBSERADAPTNOTFOUND at 558 and 559 are two
    ''' two-part messages, back to back.
    ''' </summary>
    Public Const MES_USBSERADAPTFOUND_0 As Integer = 556
    Public Const MES_USBSERADAPTFOUND_1 As Integer = 557
    Public Const MES_USBSERADAPTNOTFOUND_0 As Integer = 558
    Public Const MES_USBSERADAPTNOTFOUND_1 As Integer = 559
    ''' <summary>
    ''' These two parts at 560 and 561 are separate from the single MES_NOOFRESULTS = 133.
    ''' </summary>
    Public Const MES_NOOFRESULTSSAVED_0 As Integer = 560
    Public Const MES_NOOFRESULTSSAVED_1 As Integer = 561
    ''' <summary>
    ''' MES_NOOFPDFSTORED has two parts at 562 and 563, directly after MES_NOOFRESULTSSAVED.
    ''' </summary>
    Public Const MES_NOOFPDFSTORED_0 As Integer = 562
    Public Const MES_NOOFPDFSTORED_1 As Integer = 563
    ''' <summary>
    ''' MES_PINDISABLE_D = 564 is the last lettered part of the message begun at MES_PINDISABLE_0 =
    ''' 124. It is not next to _C = 297, so the four parts after _0 form no single run.
    ''' </summary>
    Public Const MES_PINDISABLE_D As Integer = 564
    ''' <summary>
    ''' A third set of step 6 texts sits at 565 to 567, apart from the sets at 73 to 75 and 508 to
    ''' 510.
    ''' </summary>
    Public Const MES_SETWIZ6CTEXT_0 As Integer = 565
    Public Const MES_SETWIZ6CTEXT_1 As Integer = 566
    Public Const MES_SETWIZ6CTEXT_2 As Integer = 567
    ''' <summary>
    ''' MES_DATETIMEFORMATERR has two parts at 568 and 569.
    ''' </summary>
    Public Const MES_DATETIMEFORMATERR_0 As Integer = 568
    Public Const MES_DATETIMEFORMATERR_1 As Integer = 569
    ''' <summary>
    ''' MES_ENSURELIGHTPATHCLEAR has two parts at 570 and 571.
    ''' </summary>
    Public Const MES_ENSURELIGHTPATHCLEAR_0 As Integer = 570
    Public Const MES_ENSURELIGHTPATHCLEAR_1 As Integer = 571
    ''' <summary>
    ''' MES_USBPRINTERNOTFOUND = 572 is a single message.
    ''' </summary>
    Public Const MES_USBPRINTERNOTFOUND As Integer = 572
    ''' <summary>
    ''' MES_TUBELENSETTONA has three parts at 573 to 575.
    ''' </summary>
    Public Const MES_TUBELENSETTONA_0 As Integer = 573
    Public Const MES_TUBELENSETTONA_1 As Integer = 574
    Public Const MES_TUBELENSETTONA_2 As Integer = 575
    ''' <summary>
    ''' MES_FORCONTENTER0_0 and _1 at 576 and 577 differ from the single MES_ENTER0TURNOFF = 665.
    ''' </summary>
    Public Const MES_FORCONTENTER0_0 As Integer = 576
    Public Const MES_FORCONTENTER0_1 As Integer = 577
    ''' <summary>
    ''' MES_NEXTREADINGINMINS has two parts at 578 and 579.
    ''' </summary>
    Public Const MES_NEXTREADINGINMINS_0 As Integer = 578
    Public Const MES_NEXTREADINGINMINS_1 As Integer = 579
    Public Const MES_PDFLIMITREACHED As Integer = 580
    ''' <summary>
    ''' MES_WAITINGCSVDATA has two parts at 581 and 582. The single MES_NODATARECEIVED = 583
    ''' follows.
    ''' </summary>
    Public Const MES_WAITINGCSVDATA_0 As Integer = 581
    Public Const MES_WAITINGCSVDATA_1 As Integer = 582
    Public Const MES_NODATARECEIVED As Integer = 583
    Public Const MES_SEEUSERGUIDE_0 As Integer = 584
    Public Const MES_SEEUSERGUIDE_1 As Integer = 585
    Public Const MES_REMALLUSBSERADAPTSHORT_0 As Integer = 586
    Public Const MES_REMALLUSBSERADAPTSHORT_1 As Integer = 587
    Public Const MES_CONNUSBSERADAPTSHORT_0 As Integer = 588
    Public Const MES_CONNUSBSERADAPTSHORT_1 As Integer = 589
    ''' <summary>
    ''' MES_USBALREADYASSIGNED has two parts at 590 and 591.
    ''' </summary>
    Public Const MES_USBALREADYASSIGNED_0 As Integer = 590
    Public Const MES_USBALREADYASSIGNED_1 As Integer = 591
    Public Const MES_PREPARINGLIGHTSOURCE As Integer = 592
    ''' <summary>
    ''' MES_DOYOULOGINAS has two parts at 593 and 594.
    ''' </summary>
    Public Const MES_DOYOULOGINAS_0 As Integer = 593
    Public Const MES_DOYOULOGINAS_1 As Integer = 594
    ''' <summary>
    ''' MES_CHANGEUSERSRESET has five parts at 595 to 599.
    ''' </summary>
    Public Const MES_CHANGEUSERSRESET_0 As Integer = 595
    Public Const MES_CHANGEUSERSRESET_1 As Integer = 596
    Public Const MES_CHANGEUSERSRESET_2 As Integer = 597
    Public Const MES_CHANGEUSERSRESET_3 As Integer = 598
    Public Const MES_CHANGEUSERSRESET_4 As Integer = 599
    ''' <summary>
    ''' MES_BACKUPUSBOVERDUE has two parts at 600 and 601, and MES_INSTRUMENTLASTBACKUP has three at
    ''' 602 to 604.
    ''' </summary>
    Public Const MES_BACKUPUSBOVERDUE_0 As Integer = 600
    Public Const MES_BACKUPUSBOVERDUE_1 As Integer = 601
    Public Const MES_INSTRUMENTLASTBACKUP_0 As Integer = 602
    Public Const MES_INSTRUMENTLASTBACKUP_1 As Integer = 603
    Public Const MES_INSTRUMENTLASTBACKUP_2 As Integer = 604
    ''' <summary>
    ''' MES_ARESUREEXPORTDATA at 605 to 607 and MES_ARESUREDELETEDATA at 608 to 610 have three parts
    ''' each. The single messages MES_DATACLEARED = 611 and MES_FILTEREDDATACLEARED = 612 follow.
    ''' </summary>
    Public Const MES_ARESUREEXPORTDATA_0 As Integer = 605
    Public Const MES_ARESUREEXPORTDATA_1 As Integer = 606
    Public Const MES_ARESUREEXPORTDATA_2 As Integer = 607
    Public Const MES_ARESUREDELETEDATA_0 As Integer = 608
    Public Const MES_ARESUREDELETEDATA_1 As Integer = 609
    Public Const MES_ARESUREDELETEDATA_2 As Integer = 610
    Public Const MES_DATACLEARED As Integer = 611
    Public Const MES_FILTEREDDATACLEARED As Integer = 612
    ''' <summary>
    ''' MES_RESULTSIGNEDAS has two parts at 613 and 614, MES_UNABLETOSIGNINCON has four at 615 to
    ''' 618, and MES_CONFIRMCOMMENT has five at 619 to 623.
    ''' </summary>
    Public Const MES_RESULTSIGNEDAS_0 As Integer = 613
    Public Const MES_RESULTSIGNEDAS_1 As Integer = 614
    Public Const MES_UNABLETOSIGNINCON_0 As Integer = 615
    Public Const MES_UNABLETOSIGNINCON_1 As Integer = 616
    Public Const MES_UNABLETOSIGNINCON_2 As Integer = 617
    Public Const MES_UNABLETOSIGNINCON_3 As Integer = 618
    Public Const MES_CONFIRMCOMMENT_0 As Integer = 619
    Public Const MES_CONFIRMCOMMENT_1 As Integer = 620
    Public Const MES_CONFIRMCOMMENT_2 As Integer = 621
    Public Const MES_CONFIRMCOMMENT_3 As Integer = 622
    Public Const MES_CONFIRMCOMMENT_4 As Integer = 623
    ''' <summary>
    ''' The single MES_CONNECTINGTOSERVER = 624 is followed by MES_UNABLECONNSERVER at 625 and 626
    ''' and MES_SUCCESSCONNSERVER at 627 and 628.
    ''' </summary>
    Public Const MES_CONNECTINGTOSERVER As Integer = 624
    Public Const MES_UNABLECONNSERVER_0 As Integer = 625
    Public Const MES_UNABLECONNSERVER_1 As Integer = 626
    Public Const MES_SUCCESSCONNSERVER_0 As Integer = 627
    Public Const MES_SUCCESSCONNSERVER_1 As Integer = 628
    ''' <summary>
    ''' MES_CLOCKADJUSTEDBY has two parts at 629 and 630.
    ''' </summary>
    Public Const MES_CLOCKADJUSTEDBY_0 As Integer = 629
    Public Const MES_CLOCKADJUSTEDBY_1 As Integer = 630
    ''' <summary>
    ''' MES_PASSTOSHORT has two parts at 631 and 632, then the single MES_PINCHANGESUCCESSFUL = 633,
    ''' then MES_PASSNOTCOMPLEX with three parts at 634 to 636.
    ''' </summary>
    Public Const MES_PASSTOSHORT_0 As Integer = 631
    Public Const MES_PASSTOSHORT_1 As Integer = 632
    Public Const MES_PINCHANGESUCCESSFUL As Integer = 633
    Public Const MES_PASSNOTCOMPLEX_0 As Integer = 634
    Public Const MES_PASSNOTCOMPLEX_1 As Integer = 635
    Public Const MES_PASSNOTCOMPLEX_2 As Integer = 636
    ''' <summary>
    ''' MES_SYSLOGFULL has five parts at 637 to 641. MES_SYSLOG_NEARFULL, at 645 to 648, has four.
    ''' </summary>
    Public Const MES_SYSLOGFULL_0 As Integer = 637
    Public Const MES_SYSLOGFULL_1 As Integer = 638
    Public Const MES_SYSLOGFULL_2 As Integer = 639
    Public Const MES_SYSLOGFULL_3 As Integer = 640
    Public Const MES_SYSLOGFULL_4 As Integer = 641
    ''' <summary>
    ''' MES_DATAEXPORTEDMENU has three parts at 642 to 644. It splits MES_SYSLOGFULL from
    ''' MES_SYSLOG_NEARFULL.
    ''' </summary>
    Public Const MES_DATAEXPORTEDMENU_0 As Integer = 642
    Public Const MES_DATAEXPORTEDMENU_1 As Integer = 643
    Public Const MES_DATAEXPORTEDMENU_2 As Integer = 644
    Public Const MES_SYSLOG_NEARFULL_0 As Integer = 645
    Public Const MES_SYSLOG_NEARFULL_1 As Integer = 646
    Public Const MES_SYSLOG_NEARFULL_2 As Integer = 647
    Public Const MES_SYSLOG_NEARFULL_3 As Integer = 648
    ''' <summary>
    ''' MES_SAVEDRESFULL has five parts at 649 to 653. MES_SAVEDRESNEARFULL follows with four at 654
    ''' to 657.
    ''' </summary>
    Public Const MES_SAVEDRESFULL_0 As Integer = 649
    Public Const MES_SAVEDRESFULL_1 As Integer = 650
    Public Const MES_SAVEDRESFULL_2 As Integer = 651
    Public Const MES_SAVEDRESFULL_3 As Integer = 652
    Public Const MES_SAVEDRESFULL_4 As Integer = 653
    Public Const MES_SAVEDRESNEARFULL_0 As Integer = 654
    Public Const MES_SAVEDRESNEARFULL_1 As Integer = 655
    Public Const MES_SAVEDRESNEARFULL_2 As Integer = 656
    Public Const MES_SAVEDRESNEARFULL_3 As Integer = 657
    ''' <summary>
    ''' MES_UNABLEDELASINUSE has three parts at 658 to 660.
    ''' </summary>
    Public Const MES_UNABLEDELASINUSE_0 As Integer = 658
    Public Const MES_UNABLEDELASINUSE_1 As Integer = 659
    Public Const MES_UNABLEDELASINUSE_2 As Integer = 660
    Public Const MES_COPYINGFILES As Integer = 661
    Public Const MES_MOVINGFILES As Integer = 662
    ''' <summary>
    ''' MES_CLEAREXPORTEDRES has two parts at 663 and 664.
    ''' </summary>
    Public Const MES_CLEAREXPORTEDRES_0 As Integer = 663
    Public Const MES_CLEAREXPORTEDRES_1 As Integer = 664
    Public Const MES_ENTER0TURNOFF As Integer = 665
    ''' <summary>
    ''' MES_TEXTTOOSHORT = 666 differs from MES_PASSTOSHORT_0 and _1 at 631 and 632.
    ''' </summary>
    Public Const MES_TEXTTOOSHORT As Integer = 666
    Public Const MES_TAPTOCONTINUE As Integer = 667
    ''' <summary>
    ''' MES_CREATEADMINUSER has three parts at 668 to 670, and MES_USERSIGNEXISTS has two at 671 and
    ''' 672.
    ''' </summary>
    Public Const MES_CREATEADMINUSER_0 As Integer = 668
    Public Const MES_CREATEADMINUSER_1 As Integer = 669
    Public Const MES_CREATEADMINUSER_2 As Integer = 670
    Public Const MES_USERSIGNEXISTS_0 As Integer = 671
    Public Const MES_USERSIGNEXISTS_1 As Integer = 672
    ''' <summary>
    ''' The network sign-in messages run from 673 to 680: MES_FAILEDTOAUTH single, then
    ''' MES_USERSUCCAUTH and MES_CHECKDOMAIN with two parts each, then MES_CANTCOMNETAUTH with
    ''' three.
    ''' </summary>
    Public Const MES_FAILEDTOAUTH As Integer = 673
    Public Const MES_USERSUCCAUTH_0 As Integer = 674
    Public Const MES_USERSUCCAUTH_1 As Integer = 675
    Public Const MES_CHECKDOMAIN_0 As Integer = 676
    Public Const MES_CHECKDOMAIN_1 As Integer = 677
    Public Const MES_CANTCOMNETAUTH_0 As Integer = 678
    Public Const MES_CANTCOMNETAUTH_1 As Integer = 679
    Public Const MES_CANTCOMNETAUTH_2 As Integer = 680
    ''' <summary>
    ''' MES_RECORDINGEXPORTS = 681 is a single message directly before the last message number.
    ''' </summary>
    Public Const MES_RECORDINGEXPORTS As Integer = 681
    ''' <summary>
    ''' This is the last message number. The next new message takes 683, and the series stays
    ''' Integer because it is far past the Byte limit of 255.
    ''' </summary>
    Public Const MES_BACKINGUPSYSTEM As Integer = 682

#End Region

End Module
