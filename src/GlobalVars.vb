' Holds the state, folder paths, database connections, colors and enumerations that the rest of
' the program reads as globals, and moves a few user settings between these globals and the
' Messages table of the final database. InitGlobalVars runs at startup: it resets the session
' state, builds the paths from the launch folder and configuration, opens the working and final
' databases, then creates the final one from the blank template or upgrades it, and finally loads
' the stored defaults. SaveGlobalVars writes those settings back to the same Messages rows. The
' main window placement is stored as Base64 BinaryFormatter text and read back through a binder
' limited to the three placement structures.
Imports System.Runtime.InteropServices
Imports System.IO
Imports System.Text
Imports System.Runtime.Serialization.Formatters.Soap
Imports System.Runtime.Serialization.Formatters.Binary
Imports Microsoft.VisualBasic.Compatibility.VB6
Imports ADODB

Public Module GlobalVars

    Public Splash As SplashScreen

    Public bIsClosed As Boolean

    Public Const IS_BETA As Boolean = False

    Public Const MAX_CUST As Short = 50
    Public Const MAX_SITE As Short = 50
    Public Const MAX_MEAS As Short = 50

    ''' <summary>
    ''' Numbering starts at 1, so iAppState holds 0, which is no member, until InitGlobalVars sets
    ''' APP_NEW.
    ''' </summary>
    Public Enum ApplicationState
        APP_NEW = 1
        APP_EDIT
        APP_CALC
    End Enum

    Public iAppState As ApplicationState

    ''' <summary>
    ''' Members are numbered from 0 implicitly, so PROJECT_NONE is also the value of an unset
    ''' iProjType.
    ''' </summary>
    Enum ProjectType
        PROJECT_NONE
        PROJECT_SMALL
        PROJECT_LARGE
    End Enum

    Public iProjType As ProjectType

    ''' <summary>
    ''' SUBMIT_NONE is 0 and matches an unset iSubmitLevel; the levels follow in the listed order as
    ''' 1 through 4.
    ''' </summary>
    Enum SubmittalLevel
        SUBMIT_NONE
        SUBMIT_PRELIM
        SUBMIT_APP
        SUBMIT_INSTALL
        SUBMIT_1YEAR
    End Enum

    Public iSubmitLevel As SubmittalLevel

    ''' <summary>
    ''' Starts at 1 like ApplicationState; InitGlobalVars picks MODE_PAGE, not the first member.
    ''' </summary>
    Enum DataEntryMode
        MODE_STEP = 1
        MODE_PAGE
        MODE_BELRAVEL_HYBRID
    End Enum

    Public iEntryMode As DataEntryMode
    Public bExpressEntry As Boolean

    ''' <summary>
    ''' Explicit numbers 1 to 6, so a FormType variable left unset holds 0, which matches none of
    ''' them.
    ''' </summary>
    Public Enum FormType
        FORM_PROJECT = 1
        FORM_SPONSOR = 2
        FORM_CUSTOMER = 3
        FORM_SITE = 4
        FORM_MEASURE = 5
        FORM_PAYEE = 6
    End Enum

    ' Measure in energy calculator
    Public Const CALC_METHOD_ID As Short = 0
    ''' <summary>
    ''' Like CALC_METHOD_ID above, each of these IDs is 0, so the calculator constants differ only
    ''' in name, not in value.
    ''' </summary>
    Public Const CALC_SPONSOR_ID As Short = 0
    Public Const CALC_PROJECT_ID As Short = 0
    Public Const CALC_SITE_ID As Short = 0
    Public Const CALC_MEASURE_ID As Short = 0
    Public Const CALC_PROJECT_NAME As String = "Energy Savings Calculator"

    ' In some modes, global variable must reference "active measure" in EndUse
    Public iCurCalcMeasure As Short
    Public bCreateCalcMeasure As Boolean

    ' Global settings for new measures
    Public iDefaultUtility As Utility
    ''' <summary>
    ''' Together with iDefaultUtility, these are loaded in InitGlobalVars from the DefaultUtility,
    ''' DefaultProgramType and DefaultIncentiveProgram message rows, with 0 passed as the lookup
    ''' default, and SaveGlobalVars writes them back.
    ''' </summary>
    Public iDefaultProgramType As ProgramType
    Public iDefaultIncentiveProgram As IncentiveProgram

    ''' <summary>
    ''' Implicit numbering from 0; InitGlobalVars resets iApplicationType to NORMAL_SPC on every
    ''' start.
    ''' </summary>
    Enum ApplicationType
        NORMAL_SPC
        ENERGY_CALCULATOR
        BELRAVEL_PEAK_LIGHTING
        JALNORIA_DR
    End Enum

    Public iApplicationType As ApplicationType
    ''' <summary>
    ''' Set in InitGlobalVars from the AllowEngageMeasures configuration value, with True passed as
    ''' the default.
    ''' </summary>
    Public bAllowEngage As Boolean

    ' For main screen placement
    Public Declare Function GetWindowPlacement Lib "user32.dll" (ByVal hWnd As IntPtr, ByRef lpwndpl As APIWINDOWPLACEMENT) As Boolean
    ''' <summary>
    ''' Both Win32 placement calls expect lpwndpl.length to equal the structure size, which
    ''' InitGlobalVars sets after loading iMainPlacement.
    ''' </summary>
    Public Declare Function SetWindowPlacement Lib "user32.dll" (ByVal hWnd As IntPtr, ByRef lpwndpl As APIWINDOWPLACEMENT) As Boolean
    ''' <summary>
    ''' Sequential layout keeps the field order of the Win32 POINT; Serializable lets
    ''' BinaryFormatter store it inside a saved placement. ToString gives x 10, y 20 as "10|20".
    ''' </summary>
    <Serializable(), StructLayout(LayoutKind.Sequential)> Structure APIPOINT
        Public x As Integer
        Public y As Integer
        Public Overrides Function ToString() As String
            Return x & "|" & y
        End Function
    End Structure
    ''' <summary>
    ''' Matches the Win32 RECT field order; ToString joins the four edges with "|", such as
    ''' "10|20|810|620".
    ''' </summary>
    <Serializable(), StructLayout(LayoutKind.Sequential)> Structure APIRECT
        Public left As Integer
        Public top As Integer
        Public right As Integer
        Public bottom As Integer
        Public Overrides Function ToString() As String
            Return left & "|" & top & "|" & right & "|" & bottom
        End Function
    End Structure
    ''' <summary>
    ''' Mirrors the Win32 WINDOWPLACEMENT layout: three Integers, two points and a rectangle make 11
    ''' Integers, 44 bytes, which is what Marshal.SizeOf returns for the length field.
    ''' </summary>
    <Serializable(), StructLayout(LayoutKind.Sequential)> Structure APIWINDOWPLACEMENT
        Public length As Integer
        Public flags As Integer
        Public showCmd As Integer
        Public ptMinPosition As APIPOINT
        Public ptMaxPosition As APIPOINT
        Public rcNormalPosition As APIRECT
        ''' <summary>
        ''' length is left out, so flags 0, showCmd 1, both points at -1,-1 and rectangle
        ''' 10,20,810,620 print as "0|1|-1|-1|-1|-1|10|20|810|620".
        ''' </summary>
        Public Overrides Function ToString() As String
            Return flags & "|" & showCmd & "|" & ptMinPosition.ToString() & _
                   "|" & ptMaxPosition.ToString() & "|" & rcNormalPosition.ToString()
        End Function
    End Structure
    ''' <summary>
    ''' Loaded from the ScreenPlacement message row in InitGlobalVars; showCmd -1 marks that no
    ''' stored placement could be read.
    ''' </summary>
    Public iMainPlacement As APIWINDOWPLACEMENT
    ''' <summary>
    ''' Half the primary screen width and height, set in InitGlobalVars.
    ''' </summary>
    Public iPromptCenterX As Short
    Public iPromptCenterY As Short
    ''' <summary>
    ''' Standard Win32 codes for the close message and for the close system command.
    ''' </summary>
    Public Const WM_CLOSE As Integer = &H10
    Public Const WM_SYSCOMMAND As Integer = &H112
    Public Const SC_CLOSE As Integer = &HF060

    ''' <summary>
    ''' Backing field for bModified; only the property setter below changes it.
    ''' </summary>
    Private m_Modified As Boolean = False
    ''' <summary>
    ''' Writes are dropped while bModifiedInit is True, so filling forms during initialization
    ''' leaves the flag alone. Each accepted write ORs into bModifiedRatchet, so setting True and
    ''' then False leaves bModified False but bModifiedRatchet True.
    ''' </summary>
    Public Property bModified() As Boolean
        Get
            Return m_Modified
        End Get
        Set(ByVal value As Boolean)
            If Not bModifiedInit Then
                m_Modified = value
                bModifiedRatchet = bModifiedRatchet Or value
            End If
        End Set
    End Property
    ''' <summary>
    ''' The bModified setter only ORs into this flag, so within this module it can rise but never
    ''' fall back.
    ''' </summary>
    Public bModifiedRatchet As Boolean = False
    Public bModifiedInit As Boolean = False ' set for initialization, to stop setting bModified flag

    ''' <summary>
    ''' Folder paths filled by InitGlobalVars; all of them end in a backslash so file names can be
    ''' appended directly, except sEngageDir, which has none.
    ''' </summary>
    Public sDBDir As String
    Public sTemplateDir As String
    Public sManualDir As String
    Public sEngageDir As String
    Public sEngageProcDir As String
    Public sDocDir As String
    Public sUpdateDir As String
    Public sBaseDir As String
    Public sReportDir As String
    ''' <summary>
    ''' WorkingDatabase and FinalDatabase are aliases that InitGlobalVars points at Working2009 and
    ''' Final2009; the connections for the other years are declared here but not opened by this
    ''' module.
    ''' </summary>
    Public WorkingDatabase As ADODB.Connection
    Public FinalDatabase As ADODB.Connection
    Public sCurrentDatabaseFile As String
    Public Working2001 As ADODB.Connection
    Public Final2001 As ADODB.Connection
    Public Working2002 As ADODB.Connection
    Public Final2002 As ADODB.Connection
    Public Working2003 As ADODB.Connection
    Public Final2003 As ADODB.Connection
    Public Working2004 As ADODB.Connection
    Public Final2004 As ADODB.Connection
    Public Working2005 As ADODB.Connection
    Public Final2005 As ADODB.Connection
    Public Working2006 As ADODB.Connection
    Public Final2006 As ADODB.Connection
    Public Working2007 As ADODB.Connection
    Public Final2007 As ADODB.Connection
    Public Working2008 As ADODB.Connection
    Public Final2008 As ADODB.Connection
    Public Working2009 As ADODB.Connection
    Public Final2009 As ADODB.Connection
    Public iProjectYear As Short
    ''' <summary>
    ''' Set to "Blank2009.MDB" by InitGlobalVars rather than declared as a constant.
    ''' </summary>
    Public DEFAULT_SUBMITTAL_FILE As String
    Public uExDir As String

    Public bHelpViewerVisible As Boolean = False

    ''' <summary>
    ''' Builds the year-specific folder names, so sBaseDir &amp; "Template" &amp; c_SPC_YEAR gives a
    ''' folder ending in "Template2009\".
    ''' </summary>
    Public Const c_SPC_YEAR As Short = 2009
    Public Const DEFAULT_FORM_CAPTION As String = "SPC2009"
    Public Const DEFAULT_INCENTIVE As Double = 0
    Public Const DEFAULT_IMG_LOGO_FILE As String = "SpcLogo.gif"

    ' Define colors
    Public FormBackColor() As System.Drawing.Color = _
    {System.Drawing.Color.FromArgb(255, 192, 255, 255), _
     System.Drawing.Color.FromArgb(255, 7, 121, 141), _
     System.Drawing.Color.FromArgb(255, 192, 255, 255), _
     System.Drawing.Color.FromArgb(255, 238, 225, 193)}
    ''' <summary>
    ''' Each color array in this group has four entries, so an index valid for one is valid for all
    ''' of them; alpha is 255 in every entry, so all colors are opaque.
    ''' </summary>
    Public LabelBackColor() As System.Drawing.Color = _
    {System.Drawing.Color.FromArgb(255, 192, 255, 255), _
     System.Drawing.Color.FromArgb(255, 7, 121, 141), _
     System.Drawing.Color.FromArgb(255, 192, 255, 255), _
     System.Drawing.Color.FromArgb(255, 238, 225, 193)}
    Public LabelForeColor() As System.Drawing.Color = _
    {System.Drawing.Color.FromArgb(255, 0, 0, 0), _
     System.Drawing.Color.FromArgb(255, 255, 255, 255), _
     System.Drawing.Color.FromArgb(255, 0, 0, 0), _
     System.Drawing.Color.FromArgb(255, 0, 0, 0)}
    Public LabelResultBackColor() As System.Drawing.Color = _
    {System.Drawing.Color.FromArgb(255, 224, 224, 224), _
     System.Drawing.Color.FromArgb(255, 224, 224, 224), _
     System.Drawing.Color.FromArgb(255, 224, 224, 224), _
     System.Drawing.Color.FromArgb(255, 189, 187, 133)}
    Public HeaderFooterBackColor() As System.Drawing.Color = _
    {System.Drawing.Color.FromArgb(255, 0, 192, 192), _
     System.Drawing.Color.FromArgb(255, 255, 182, 25), _
     System.Drawing.Color.FromArgb(255, 0, 192, 192), _
     System.Drawing.Color.FromArgb(255, 173, 149, 0)}
    ''' <summary>
    ''' Six entries, unlike the four in the color arrays and in UtilityLogoResourceName, and the
    ''' last two name the same resource. Each name has the embedded resource form: the root
    ''' namespace, a dot, then the file name.
    ''' </summary>
    Public LogoResourceName() As String = _
    {"SPC2009.SpcLogo DEFAULT.png", _
     "SPC2009.SpcLogo JALNORIA.png", _
     "SPC2009.SpcLogo ALMELOR.png", _
     "SPC2009.SpcLogo BELRAVEL.png", _
     "SPC2009.BELRAVELLogo EEP.png", _
     "SPC2009.BELRAVELLogo EEP.png"}
    ''' <summary>
    ''' Four entries; the first two name the same file.
    ''' </summary>
    Public UtilityLogoResourceName() As String = _
    {"SPC2009.JALNORIA Logo.gif", _
     "SPC2009.JALNORIA Logo.gif", _
     "SPC2009.ALMELOR Logo.gif", _
     "SPC2009.BELRAVEL Logo.png"}
    Public ButtonBackColor() As System.Drawing.Color = _
    {System.Drawing.Color.FromArgb(255, 192, 192, 192), _
     System.Drawing.Color.FromArgb(255, 255, 182, 25), _
     System.Drawing.Color.FromArgb(255, 192, 192, 192), _
     System.Drawing.Color.FromArgb(255, 173, 149, 0)}
    Public ButtonHoverColor() As System.Drawing.Color = _
    {System.Drawing.Color.FromArgb(255, 224, 224, 224), _
     System.Drawing.Color.FromArgb(255, 253, 207, 107), _
     System.Drawing.Color.FromArgb(255, 224, 224, 224), _
     System.Drawing.Color.FromArgb(255, 216, 188, 0)}

    ' Only the window placement types may be read back from the database
    Private NotInheritable Class PlacementBinder
        Inherits System.Runtime.Serialization.SerializationBinder
        ''' <summary>
        ''' Looks up typeName only inside the assembly that defines APIWINDOWPLACEMENT, ignoring
        ''' assemblyName, and returns a type only when it is one of the three placement structures.
        ''' Any other name, or one not found (GetType with False returns Nothing), throws
        ''' SerializationException, which Base64ToObject catches and turns into Nothing.
        ''' </summary>
        Public Overrides Function BindToType(ByVal assemblyName As String, ByVal typeName As String) As Type
            Dim t As Type = GetType(APIWINDOWPLACEMENT).Assembly.GetType(typeName, False)
            If t Is GetType(APIWINDOWPLACEMENT) OrElse t Is GetType(APIPOINT) OrElse t Is GetType(APIRECT) Then Return t
            Throw New System.Runtime.Serialization.SerializationException("Unexpected type in stored data.")
        End Function
    End Class

    ''' <summary>
    ''' Serializes with BinaryFormatter, which needs the Serializable attribute on the placement
    ''' structures, and returns the bytes as Base64 text. Any exception is swallowed and the empty
    ''' initial text is returned instead.
    ''' </summary>
    Private Function ObjectToBase64(ByVal o As Object) As String
        Dim stream As New MemoryStream()
        Dim formatter As New BinaryFormatter
        Dim tmp As String = ""
        Try
            formatter.Serialize(stream, o)
            tmp = Convert.ToBase64String(stream.ToArray)
        Catch ex As Exception
        End Try
        ObjectToBase64 = tmp
    End Function

    ''' <summary>
    ''' Same pattern as ObjectToBase64 but with SoapFormatter; the XML bytes become a string through
    ''' ASCIIEncoding, and failures return the empty initial text.
    ''' </summary>
    Private Function ObjectToXML(ByVal o As Object) As String
        Dim stream As New MemoryStream()
        Dim formatter As New SoapFormatter()
        Dim converter As New ASCIIEncoding()
        Dim tmp As String = ""
        Try
            formatter.Serialize(stream, o)
            tmp = converter.GetString(stream.ToArray)
        Catch ex As Exception
        End Try
        ObjectToXML = tmp
    End Function

    ''' <summary>
    ''' Decodes the Base64 text into a memory stream and deserializes it through PlacementBinder, so
    ''' only the placement structures can come out. Invalid Base64, an empty stream or a rejected
    ''' type all raise exceptions that are caught here, and the result is then Nothing, which
    ''' InitGlobalVars treats as no saved placement.
    ''' </summary>
    Private Function Base64ToObject(ByVal x As String) As Object
        Dim stream As New MemoryStream()
        Dim formatter As New BinaryFormatter()
        Dim writer As New BinaryWriter(stream)
        Dim o As Object = Nothing
        formatter.Binder = New PlacementBinder()
        Try
            stream.SetLength(0)
            writer.Write(Convert.FromBase64String(x))
            writer.Flush()
            ' Writing left the position at the end of the stream; without this rewind Deserialize
            ' would start at the end and fail.
            stream.Seek(0, SeekOrigin.Begin)
            o = formatter.Deserialize(stream)
        Catch ex As Exception
        End Try
        Base64ToObject = o
    End Function

    ''' <summary>
    ''' Reverse of ObjectToXML: the text is written through a StreamWriter, flushed so the bytes
    ''' reach the stream, rewound and read by SoapFormatter, and any failure leaves the result
    ''' Nothing.
    ''' </summary>
    Private Function XMLToObject(ByVal x As String) As Object
        Dim stream As New MemoryStream()
        Dim formatter As New SoapFormatter()
        Dim writer As TextWriter = New StreamWriter(stream)
        XMLToObject = Nothing

        Try
            stream.SetLength(0)
            writer.Write(x)
            writer.Flush()
            stream.Seek(0, SeekOrigin.Begin)
            XMLToObject = formatter.Deserialize(stream)
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Sets up paths, connections and stored defaults that the rest of the module reads. Because of
    ''' On Error Resume Next a failing statement is skipped rather than thrown, so the steps below
    ''' test Err.Number after each Open and check the connection states at the end.
    ''' </summary>
    Public Sub InitGlobalVars()
        On Error Resume Next
        Dim dbConnBlank As ADODB.Connection
        Dim bCreatedDB As Boolean
        Dim sTempMsg As String
        Dim appConfig As AppConfig

        appConfig = New AppConfig

        ' Each start resets the session to a new, unclassified project in page entry mode.
        iAppState = ApplicationState.APP_NEW
        iProjType = ProjectType.PROJECT_NONE
        iSubmitLevel = SubmittalLevel.SUBMIT_NONE
        iEntryMode = DataEntryMode.MODE_PAGE
        iApplicationType = ApplicationType.NORMAL_SPC
        ' Allow the user to override engage measure list
        bAllowEngage = CType(appConfig.GetValue("AllowEngageMeasures", GetType(Boolean), True), Boolean)
        ' Both configuration reads pass False as the default value.
        bBELRAVELSuper = CType(appConfig.GetValue("BELRAVELSuperUser", GetType(Boolean), False), Boolean)
        bShowAllResults = CType(appConfig.GetValue("ShowAllResults", GetType(Boolean), False), Boolean)

        ' Goes through the property, so it is ignored if bModifiedInit is already True, and
        ' bModifiedRatchet keeps its value.
        bModified = False

        ' Init for center pint
        iPromptCenterX = CType(System.Windows.Forms.Screen.PrimaryScreen.Bounds.Width / 2, Short)
        ' Width and Height divided by 2 give Doubles that CType rounds to Short: a 1920 by 1080
        ' screen gives 960 and 540, and an odd width of 1365 gives 682.5, which rounds to the even
        ' 682.
        iPromptCenterY = CType(System.Windows.Forms.Screen.PrimaryScreen.Bounds.Height / 2, Short)

        iProjectYear = 0

        DEFAULT_SUBMITTAL_FILE = "Blank2009.MDB"

        ChDrive(GetPath) ' In case user launched app from network drive
        ChDir(GetPath)
        ' The base path is read back from CurDir after the change; a backslash is added only when
        ' missing, so "C:\App" becomes "C:\App\" and "C:\" stays as it is.
        sBaseDir = CurDir()
        If Right(sBaseDir, 1) <> "\" Then sBaseDir = sBaseDir & "\"
        ' With sBaseDir "C:\App\" this gives "C:\App\Template2009\"; sEngageDir, a few lines
        ' below, is built without a trailing backslash.
        sTemplateDir = sBaseDir & "Template" & GlobalVars.c_SPC_YEAR & "\"
        sManualDir = sBaseDir & "Manual" & GlobalVars.c_SPC_YEAR & "\"
        sEngageDir = sBaseDir & "Engage_SPC"
        sReportDir = sBaseDir & "Reports" & GlobalVars.c_SPC_YEAR & "\"

        ' The DocumentDirectory setting is trimmed; a blank value or "default" in any letter case
        ' selects the shared Documents folder plus SPC\SPC2009\, and the check on the last
        ' character keeps the backslash from being doubled.
        sDocDir = Trim(appConfig.GetValue("DocumentDirectory", GetType(String), "default"))
        If sDocDir = "" OrElse sDocDir.ToLower = "default" Then
            sDocDir = SpecialFolders.GetFolderPath(SpecialFolders.SpecialFolderEx.CommonDocuments)
            If Right(sDocDir, 1) <> "\" Then
                sDocDir &= "\SPC\SPC" & GlobalVars.c_SPC_YEAR & "\"
            Else
                sDocDir &= "SPC\SPC" & GlobalVars.c_SPC_YEAR & "\"
            End If
        End If
        ' A leading ".\" is resolved against the working folder by replacing only the first "."
        ' (start 1, count 1): ".\Docs" with CurDir "C:\App" becomes "C:\App\Docs", and the next
        ' line adds the backslash.
        If Left(sDocDir, 2) = ".\" Then sDocDir = Replace(sDocDir, ".", CurDir(), 1, 1)
        If Right(sDocDir, 1) <> "\" Then sDocDir &= "\"
        ' The database files and the EngageProc, Updates and uExDir paths all hang off the
        ' document folder, not the install folder.
        sDBDir = sDocDir & "DB\"
        sEngageProcDir = sDocDir & "EngageProc\"
        sUpdateDir = sDocDir & "Updates\"
        uExDir = sDocDir

        ' Clears errors left by the path steps so the Err.Number test after the first Open
        ' reflects only that Open.
        Err.Clear()


        ' The working database is opened with the Jet 4.0 provider first; if that sets an error,
        ' the same file is tried with the Jet 3.51 provider.
        Working2009 = New ADODB.Connection
        Working2009.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & sDBDir & "working2009.mdb;Persist Security Info=False")
        If Err.Number Then
            ' Opening MDB File using OLEDB4 Failed, Use the older driver
            Working2009.Open("Provider=Microsoft.Jet.OLEDB.3.51;Data Source=" & sDBDir & "working2009.mdb;Persist Security Info=False")
        End If

        'First check to see if the mdb file currently exists.  If so
        'then there is no need to initalize.  Otherwise copy the blank database.
        bCreatedDB = False
        ' spc2009.mdb is copied from blank2009.mdb only when it is missing, without overwriting,
        ' and bCreatedDB then selects the first-run branch below instead of the version check.
        If Not File.Exists(sDBDir & "spc2009.mdb") Then
            File.Copy(sDBDir & "blank2009.mdb", sDBDir & "spc2009.mdb", False)
            bCreatedDB = True
        End If

        ' Cleared again so an error from the copy or the working open does not push the final
        ' database straight to the fallback provider.
        Err.Clear()

        Final2009 = New ADODB.Connection
        ' Share Deny Read and Share Deny Write keep other processes from opening spc2009.mdb for
        ' reading or writing while this connection is open.
        Final2009.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & sDBDir & "spc2009.mdb;Mode=Share Deny Read|Share Deny Write;Persist Security Info=False")
        If Err.Number Then
            ' Opening MDB File using OLEDB4 Failed, Use the older driver
            Final2009.Open("Provider=Microsoft.Jet.OLEDB.3.51;Data Source=" & sDBDir & "spc2009.mdb;Mode=Share Deny Read|Share Deny Write;Persist Security Info=False")
        End If

        ' Cleared so the fallback test on the blank template connection sees only its own error.
        Err.Clear()

        sCurrentDatabaseFile = "Default"

        ' Later code reads these aliases, while SaveGlobalVars and UpdateDB use Final2009 by name.
        WorkingDatabase = Working2009
        FinalDatabase = Final2009

        ''Add unique instance ID for future use (replaces machine id saltings)
        If bCreatedDB Then Call SetStringField("Message", "Messages", "Code='InstanceId'", System.Guid.NewGuid.ToString, Final2009)

        ' A freshly copied database gets a new GUID in its InstanceId message row (just above) and
        ' a calculator project; an existing one is compared with the blank template and upgraded
        ' when its version text differs.
        If bCreatedDB Then
            CreateESCProject()
        Else
            ' On subsequent run, check to see if database needs to be updated
            dbConnBlank = New ADODB.Connection
            ' The blank template is opened only for the comparison and upgrade, uses the same
            ' provider fallback, and is closed again afterward.
            dbConnBlank.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & sDBDir & "Blank2009.mdb;Mode=Share Deny Read|Share Deny Write;Persist Security Info=False")
            If Err.Number Then
                ' Opening MDB File using OLEDB4 Failed, Use the older driver
                dbConnBlank.Open("Provider=Microsoft.Jet.OLEDB.3.51;Data Source=" & sDBDir & "Blank2009.mdb;Mode=Share Deny Read|Share Deny Write;Persist Security Info=False")
            End If

            ' The upgrade runs on any difference in major, minor or build, whichever side is
            ' higher.
            If IsDBDiff(Final2009, dbConnBlank) Then
                UpdateDB(dbConnBlank)
            End If


            dbConnBlank.Close()
            dbConnBlank = Nothing
        End If

        'Get Messages
        iDefaultUtility = CType(LookupStringField("Message", "Messages", "Code='DefaultUtility'", 0, FinalDatabase), GlobalVars.Utility)
        ' Stored values come back as text and CType turns them into enum members by number, so a
        ' row holding "2" gives member 2.
        iDefaultProgramType = CType(LookupStringField("Message", "Messages", "Code='DefaultProgramType'", 0, FinalDatabase), ProgramType)
        iDefaultIncentiveProgram = CType(LookupStringField("Message", "Messages", "Code='DefaultIncentiveProgram'", 0, FinalDatabase), IncentiveProgram)
        ' An empty default is passed for ScreenPlacement; if the stored text cannot be turned back
        ' into a placement, Base64ToObject returns Nothing and showCmd is set to -1.
        Dim o As Object = Base64ToObject(LookupStringField("Message", "Messages", "Code='ScreenPlacement'", "", FinalDatabase))
        If Not o Is Nothing Then
            iMainPlacement = CType(o, APIWINDOWPLACEMENT)
        Else
            iMainPlacement.showCmd = -1
        End If
        ' Set in both cases because the Win32 placement calls require length to equal the
        ' structure size, 44 bytes for this layout.
        iMainPlacement.length = Marshal.SizeOf(iMainPlacement)
        ' SaveGlobalVars stores these as "True"/"False" text; False is the lookup default for both
        ' rows.
        bDoNotAskStartupQuestions = CType(LookupStringField("Message", "Messages", "Code='DoNotAskStartupQuestions'", False, FinalDatabase), Boolean)
        bRestarting = CType(LookupStringField("Message", "Messages", "Code='Restarting'", False, FinalDatabase), Boolean)

        ' If either connection is still not open after the fallbacks, the user sees the latest
        ' Err.Description and End stops the whole application at once.
        If (Final2009.State <> ADODB.ObjectStateEnum.adStateOpen) Or (Working2009.State <> ADODB.ObjectStateEnum.adStateOpen) Then
            sTempMsg = "There was a problem accessing the database.  Please try again."
            sTempMsg &= vbCrLf + "If problems persist, contact Pat Sample at VELTEZA."
            sTempMsg &= vbCrLf & "(555) 555-0100 Ext 100" & vbCrLf & "support@mail.example"
            sTempMsg &= vbCrLf & vbCrLf & Err.Description
            MsgBox(sTempMsg, MsgBoxStyle.Critical)
            End
        End If

    End Sub

    ''' <summary>
    ''' Compares the DatabaseVersion messages of the two connections part by part, so "3.2.10"
    ''' against "3.2.11" differs in build and returns True. GetDBVersion resets each part to 0
    ''' first, so a version with no build part compares as build 0.
    ''' </summary>
    Private Function IsDBDiff(ByRef DbConnWorking As _
        ADODB.Connection, _
        ByVal dbConnBlank As ADODB.Connection) _
        As Boolean
        On Error Resume Next
        'Determine if the version of the working
        '.MDB differs from the version of the Blank.MDB.
        Dim iMajor1 As Short
        Dim iMinor1 As Short
        Dim iBuild1 As Short
        Dim iMajor2 As Short
        Dim iMinor2 As Short
        Dim iBuild2 As Short

        IsDBDiff = False

        'Get the major, minor and build versions of each database
        GetDBVersion(DbConnWorking, iMajor1, iMinor1, iBuild1)

        GetDBVersion(dbConnBlank, iMajor2, iMinor2, iBuild2)

        'If the versions differ then update the database.
        If iMajor1 <> iMajor2 Or _
        iMinor1 <> iMinor2 Or _
        iBuild1 <> iBuild2 Then
            IsDBDiff = True
        End If

    End Function

    ''' <summary>
    ''' Splits the DatabaseVersion text on "." and converts at most three parts with Utils.SafeCInt;
    ''' the nested UBound checks fill only the parts present, so "3.2" sets major and minor and
    ''' leaves build at 0, and any parts after the third are ignored.
    ''' </summary>
    Private Sub GetDBVersion(ByRef DbConn As _
        ADODB.Connection, ByRef iMajor As Short, _
        ByRef iMinor As Short, ByRef iBuild As Short)
        On Error Resume Next

        iMajor = 0
        iMinor = 0
        iBuild = 0

        Dim sVersionArray() As String
        Dim sVersion As String

        sVersion = LookupStringField("Message", "Messages", "Code='DatabaseVersion'", "", DbConn)
        sVersionArray = Split(sVersion, ".")
        If UBound(sVersionArray) >= 0 Then
            iMajor = Utils.SafeCInt(sVersionArray(0))
            If UBound(sVersionArray) >= 1 Then
                iMinor = Utils.SafeCInt(sVersionArray(1))
                If UBound(sVersionArray) >= 2 Then iBuild = Utils.SafeCInt(sVersionArray(2))
            End If

        End If

    End Sub

    ''' <summary>
    ''' Brings Final2009 up to the blank template's schema in order: tables and fields, then
    ''' Messages rows, then SQL that fills the listed columns in existing rows. The UPDATE
    ''' statements name IncentiveProgramID and SepProject, so they rely on UpdateTables running
    ''' first. With no handler here, an error returns to InitGlobalVars, whose Resume Next continues
    ''' after the UpdateDB call and skips the rest of this method.
    ''' </summary>
    Private Sub UpdateDB(ByVal a_BlankDB As ADODB.Connection)
        Dim iTempMajor As Short
        Dim iTempMinor As Short
        Dim iTempBuild As Short
        Dim sTempMsg As String

        ' When either connection is closed, only the message is shown, nothing is changed, and
        ' startup continues.
        If (Final2009.State <> ADODB.ObjectStateEnum.adStateOpen) Or (a_BlankDB.State <> ADODB.ObjectStateEnum.adStateOpen) Then
            sTempMsg = "There was a problem updating the database version.  Please try again."
            sTempMsg &= vbCrLf + "If problems persist, contact Pat Sample at VELTEZA."
            sTempMsg &= vbCrLf & "(555) 555-0100 Ext 100" & vbCrLf & "support@mail.example"
            sTempMsg &= vbCrLf & vbCrLf & Err.Description
            MsgBox(sTempMsg, MsgBoxStyle.Critical)
        Else
            'Update the database version and add any missing tables and fields
            GetDBVersion(Final2009, iTempMajor, iTempMinor, iTempBuild)

            ADOXWrapper.UpdateTables(Final2009, a_BlankDB)

            'Delete Existing Messages And Repopulate
            UpdateMessages(a_BlankDB, Final2009)

            ' Rows with no incentive program take their program type number in both tables, and
            ' SepProject NULLs become empty text.
            Final2009.Execute("UPDATE Measure SET IncentiveProgramID = ProgramTypeID WHERE IncentiveProgramID IS NULL")
            Final2009.Execute("UPDATE Project SET IncentiveProgramID = ProgramTypeID WHERE IncentiveProgramID IS NULL")
            Final2009.Execute("UPDATE Project SET SepProject = '' WHERE SepProject IS NULL")

        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the Messages rows of DestConn from SrcConn: the delete removes destination rows
    ''' with ID up to 4, DoEvents lets pending window messages run, then each source row with ID
    ''' above 0 is copied one at a time through ImpCopyTable in ID order.
    ''' </summary>
    Public Sub UpdateMessages(ByRef SrcConn As ADODB.Connection, ByRef DestConn As ADODB.Connection)
        On Error Resume Next
        Dim rsMessageList As ADODB.Recordset
        Dim iMessageID As Integer

        'DELETE Existing, then Copy over from source
        DestConn.Execute("DELETE * FROM Messages WHERE ID <= 4")
        System.Windows.Forms.Application.DoEvents()
        rsMessageList = SrcConn.Execute("SELECT ID FROM Messages WHERE ID > 0 ORDER BY ID")

        'Walk through list of messages and copy...
        Do While Not rsMessageList.EOF
            iMessageID = CInt(rsMessageList("ID").Value)
            Call ImpCopyTable("Messages", iMessageID, SrcConn, DestConn, 0, False, "", "ID", False)
            rsMessageList("ID").Value = iMessageID
            rsMessageList.MoveNext()
        Loop

        rsMessageList.Close()
    End Sub

    ''' <summary>
    ''' Writes to Final2009 directly rather than through FinalDatabase. Enums are stored as their
    ''' numbers (Utility.ALMELOR becomes "2") and Booleans as "True"/"False", which InitGlobalVars
    ''' converts back with CType.
    ''' </summary>
    Public Sub SaveGlobalVars()

        SetStringField("Message", "Messages", "Code='DefaultUtility'", CType(iDefaultUtility, String), Final2009)
        SetStringField("Message", "Messages", "Code='DefaultProgramType'", CType(iDefaultProgramType, String), Final2009)
        SetStringField("Message", "Messages", "Code='DefaultIncentiveProgram'", CType(iDefaultIncentiveProgram, String), Final2009)
        ' ObjectToBase64 returns empty text when serialization fails; that text is stored as it
        ' is, cannot be read back on the next start, and so leads to showCmd -1.
        SetStringField("Message", "Messages", "Code='ScreenPlacement'", ObjectToBase64(iMainPlacement), Final2009)
        SetStringField("Message", "Messages", "Code='DoNotAskStartupQuestions'", CType(bDoNotAskStartupQuestions, String), Final2009)
        SetStringField("Message", "Messages", "Code='Restarting'", CType(bRestarting, String), Final2009)
    End Sub

    ''' <summary>
    ''' Loaded from and saved to the DoNotAskStartupQuestions and Restarting message rows.
    ''' </summary>
    Public bDoNotAskStartupQuestions As Boolean = False
    Public bRestarting As Boolean = False
    ''' <summary>
    ''' Both are read from configuration in InitGlobalVars with False as the default, and this
    ''' module never saves them back.
    ''' </summary>
    Public bBELRAVELSuper As Boolean
    Public bShowAllResults As Boolean

    ''' <summary>
    ''' UpdateUtil.dll exports are reached by their decorated stdcall names, and the string argument
    ''' is passed ByRef.
    ''' </summary>
    Public Declare Function RegisterDLLServer Lib "UpdateUtil.dll" Alias "_RegisterDLLServer@4" (ByRef lpDllName As String) As Integer
    Public Declare Function UnRegisterDLLServer Lib "UpdateUtil.dll" Alias "_UnregisterDLLServer@4" (ByRef lpDllName As String) As Integer
    ''' <summary>
    ''' The alias selects the ANSI variant of the shell's ShellExecute.
    ''' </summary>
    Public Declare Function ShellExecute Lib "shell32.dll" Alias "ShellExecuteA" (ByVal hwnd As Integer, ByRef lpOperation As String, ByRef lpFile As String, ByRef lpParameters As String, ByRef lpDirectory As String, ByVal nShowCmd As Integer) As Integer

    Public Structure CustomFixture
        Public LampType As String
        Public TubeLength As String
        Public BallastType As String
        Public LampsPerFix As Short
        Public WattsPerLamp As Double
    End Structure

    ''' <summary>
    ''' VBFixedArray(2) gives each array an upper bound of 2, three elements, for VB file I/O, but
    ''' the arrays of a new instance stay Nothing until Initialize runs.
    ''' </summary>
    Public Structure LightingInfo
        Public MeasureType As Short
        Public ControlType As Short
        Public AreaDesc As String
        Public UsageGroup As String
        <VBFixedArray(2)> Public NumFixtures() As Short
        <VBFixedArray(2)> Public LampType() As Short
        <VBFixedArray(2)> Public LampLength() As Short
        <VBFixedArray(2)> Public BallastType() As Short
        <VBFixedArray(2)> Public LampsPerFix() As Short
        <VBFixedArray(2)> Public WattsPerLamp() As Short
        <VBFixedArray(2)> Public WattsPerFix() As Double
        <VBFixedArray(2)> Public OpHours() As Double
        Public NewOpHours As Double
        Public SpaceType As Short
        Public MaybeItemized As Boolean

        '---
        Public Sub Initialize()

            ' ReDim to upper bound 2 allocates indices 0 to 2 for each array, matching the
            ' VBFixedArray sizes; without Preserve, calling Initialize again discards the existing
            ' values.
            ReDim NumFixtures(2)
            ReDim LampType(2)
            ReDim LampLength(2)
            ReDim BallastType(2)
            ReDim LampsPerFix(2)
            ReDim WattsPerLamp(2)
            ReDim WattsPerFix(2)
            ReDim OpHours(2)
            MaybeItemized = False

        End Sub
        '---
    End Structure


    Public Enum Approach
        APPROACH_UNKNOWN = 0
        APPROACH_CALCULATED = 1
        APPROACH_MEASURED = 2
    End Enum

    Public Enum CalcMethod
        METHOD_CALC_SAVINGS = 1
        METHOD_MEASURED_SAVINGS = 2
        METHOD_GENERAL = 3
        METHOD_PRESCRIBED = 4
    End Enum

    Public Enum EndUseType
        UNKNOWN = 0
        LIGHTING = 1
        HVAC_I = 2
        GAS = 3
        OTHER = 4
        PEAK_LIGHTING = 5
        HVAC_II = 6
        MARKET_TRANSFORMATION_ELECTRIC = 7
        MARKET_TRANSFORMATION_GAS = 8
    End Enum

    Public Enum InstallType
        RETROFIT = 0
        RETROFIT_INCREASED_LOAD = 1
        NEW_INSTALL = 2
    End Enum

    ''' <summary>
    ''' SaveGlobalVars stores the default utility in the Messages table by number, so the existing
    ''' numbers must stay as they are.
    ''' </summary>
    Public Enum Utility
        UNKNOWN = 0
        JALNORIA = 1
        ALMELOR = 2
        BELRAVEL = 3
    End Enum

    ''' <summary>
    ''' Stored by number through SaveGlobalVars like Utility, so existing values must keep their
    ''' numbers.
    ''' </summary>
    Public Enum ProgramType
        UNKNOWN = 0
        JALNORIA_SPC = 1
        ALMELOR_SPC = 2
        BELRAVEL_SPC = 3
        BELRAVEL_INSTITUTIONAL = 4
        BELRAVEL_COMMUNITY = 5
    End Enum

    ''' <summary>
    ''' Numbers are explicit and not contiguous: the member valued 115 is listed among 4 to 10, and
    ''' 12, 14, 16 and 114 are unused, so a value between the smallest and largest member is not
    ''' always a member. SaveGlobalVars stores the default by number.
    ''' </summary>
    Public Enum IncentiveProgram
        UNKNOWN = 0
        JALNORIA_SPC = 1
        ALMELOR_SPC = 2
        BELRAVEL_SPC = 3
        BELRAVEL_INSTITUTIONAL_CCC = 4
        BELRAVEL_INSTITUTIONAL_CDCR = 5 ' California Department of Coorections and Rehabilitation
        BELRAVEL_INSTITUTIONAL_LOSANGELESCOUNTY_BELRAVEL_SCG = 6
        BELRAVEL_INSTITUTIONAL_RIVERSIDECOUNTY_BELRAVEL_SCG = 7
        BELRAVEL_INSTITUTIONAL_SANBERNARDINO_BELRAVEL_SCG = 8
        BELRAVEL_INSTITUTIONAL_STATEOFCALIFORNIA = 9
        BELRAVEL_INSTITUTIONAL_UC_CSU = 10
        BELRAVEL_INSTITUTIONAL_PRIVATECOLLEGES = 115
        BELRAVEL_COMMUNITY_BEAUMONT = 11
        BELRAVEL_COMMUNITY_BREA = 13
        BELRAVEL_COMMUNITY_CORONA = 15
        BELRAVEL_COMMUNITY_IRVINE = 17
        BELRAVEL_COMMUNITY_MORENOVALLEY = 18
        BELRAVEL_COMMUNITY_SANBERNARDINO = 19
        BELRAVEL_COMMUNITY_SANTACLARITA = 20
        BELRAVEL_COMMUNITY_SANTAMONICA = 21
        BELRAVEL_COMMUNITY_PALMSPRINGS = 22
        BELRAVEL_COMMUNITY_CATHEDRALCITY = 23
        BELRAVEL_COMMUNITY_RANCHOMIRAGE = 24
        BELRAVEL_COMMUNITY_BLYTHE = 25
        BELRAVEL_COMMUNITY_PALMDESERT = 26
        BELRAVEL_COMMUNITY_DESERTHOTSPRINGS = 27
        BELRAVEL_COMMUNITY_LAQUINTA = 28
        BELRAVEL_COMMUNITY_BERMUDADUNES = 29
        BELRAVEL_COMMUNITY_WHITEWATER = 30
        BELRAVEL_COMMUNITY_THOUSANDPALMS = 31
        BELRAVEL_COMMUNITY_INDIANWELLS = 32
        BELRAVEL_COMMUNITY_MAMMOTHLAKES = 34
        BELRAVEL_COMMUNITY_CITYOFBISHOP = 35
        BELRAVEL_COMMUNITY_INYOCOUNTY = 36
        BELRAVEL_COMMUNITY_COUNTYOFKERN = 37
        BELRAVEL_COMMUNITY_CALIFORNIACITY = 38
        BELRAVEL_COMMUNITY_DELANO = 39
        BELRAVEL_COMMUNITY_MCFARLAND = 40
        BELRAVEL_COMMUNITY_TEHACHAPI = 42
        BELRAVEL_COMMUNITY_LONGBEACH = 43
        BELRAVEL_COMMUNITY_HUNTINGTONBEACH = 44
        BELRAVEL_COMMUNITY_COSTAMESA = 45
        BELRAVEL_COMMUNITY_FOUNTAINVALLEY = 46
        BELRAVEL_COMMUNITY_WESTMINSTER = 47
        BELRAVEL_COMMUNITY_RIDGECREST = 48
        BELRAVEL_COMMUNITY_ALHAMBRA = 50
        BELRAVEL_COMMUNITY_ARCADIA = 51
        BELRAVEL_COMMUNITY_BALDWINPARK = 52
        BELRAVEL_COMMUNITY_BRADBURY = 53
        BELRAVEL_COMMUNITY_CLAREMONT = 54
        BELRAVEL_COMMUNITY_COVINA = 55
        BELRAVEL_COMMUNITY_DIAMONDBAR = 56
        BELRAVEL_COMMUNITY_DUARTE = 57
        BELRAVEL_COMMUNITY_ELMONTE = 58
        BELRAVEL_COMMUNITY_GLENDORA = 59
        BELRAVEL_COMMUNITY_CITYOFINDUSTRY = 60
        BELRAVEL_COMMUNITY_IRWINDALE = 61
        BELRAVEL_COMMUNITY_LACANADA_FLINTRIDGE = 62
        BELRAVEL_COMMUNITY_LAPUENTE = 63
        BELRAVEL_COMMUNITY_LAVERNE = 64
        BELRAVEL_COMMUNITY_MONROVIA = 65
        BELRAVEL_COMMUNITY_MONTEBELLO = 66
        BELRAVEL_COMMUNITY_MONTEREYPARK = 67
        BELRAVEL_COMMUNITY_POMONA = 68
        BELRAVEL_COMMUNITY_ROSEMEAD = 69
        BELRAVEL_COMMUNITY_SANDIMAS = 70
        BELRAVEL_COMMUNITY_SANGABRIEL = 71
        BELRAVEL_COMMUNITY_SANMARINO = 72
        BELRAVEL_COMMUNITY_SIERRAMADRE = 73
        BELRAVEL_COMMUNITY_SOUTHELMONTE = 74
        BELRAVEL_COMMUNITY_SOUTHPASADENA = 75
        BELRAVEL_COMMUNITY_TEMPLECITY = 76
        BELRAVEL_COMMUNITY_WALNUT = 77
        BELRAVEL_COMMUNITY_SANTAANA = 78
        BELRAVEL_COMMUNITY_SANTABARBARACOUNTY = 79
        BELRAVEL_COMMUNITY_CARPINTERIA = 80
        BELRAVEL_COMMUNITY_GOLETA = 81
        BELRAVEL_COMMUNITY_SANTABARBARA = 82
        BELRAVEL_COMMUNITY_SIMIVALLEY = 83
        BELRAVEL_COMMUNITY_CARSON = 85
        BELRAVEL_COMMUNITY_ELSEGUNDO = 86
        BELRAVEL_COMMUNITY_GARDENA = 87
        BELRAVEL_COMMUNITY_HAWTHORNE = 88
        BELRAVEL_COMMUNITY_HERMOSABEACH = 89
        BELRAVEL_COMMUNITY_INGLEWOOD = 90
        BELRAVEL_COMMUNITY_LAWNDALE = 91
        BELRAVEL_COMMUNITY_LOMITA = 92
        BELRAVEL_COMMUNITY_MANHATTANBEACH = 93
        BELRAVEL_COMMUNITY_PALOSVERDESESTATES = 94
        BELRAVEL_COMMUNITY_RANCHOPALOSVERDES = 95
        BELRAVEL_COMMUNITY_REDONDOBEACH = 96
        BELRAVEL_COMMUNITY_ROLLINGHILLS = 97
        BELRAVEL_COMMUNITY_ROLLINGHILLSESTATES = 98
        BELRAVEL_COMMUNITY_TORRANCE = 99
        BELRAVEL_COMMUNITY_SOUTHGATE = 100
        BELRAVEL_COMMUNITY_CAMARILLO = 102
        BELRAVEL_COMMUNITY_FILLMORE = 103
        BELRAVEL_COMMUNITY_MOORPARK = 104
        BELRAVEL_COMMUNITY_OJAI = 105
        BELRAVEL_COMMUNITY_OXNARD = 106
        BELRAVEL_COMMUNITY_PORTHUENEME = 107
        BELRAVEL_COMMUNITY_SANTAPAULA = 108
        BELRAVEL_COMMUNITY_THOUSANDOAKS = 109
        BELRAVEL_COMMUNITY_VENTURA = 110
        BELRAVEL_COMMUNITY_VENTURACOUNTY = 111
        BELRAVEL_COMMUNITY_TULARECOUNTY = 112
        BELRAVEL_COMMUNITY_VISALIA = 113
        BELRAVEL_COMMUNITY_MONOCOUNTY = 116
        BELRAVEL_COMMUNITY_AZUSA = 117
        BELRAVEL_COMMUNITY_WESTCOVINA = 118
        BELRAVEL_COMMUNITY_EXETER = 119
        BELRAVEL_COMMUNITY_FARMERSVILLE = 120
        BELRAVEL_COMMUNITY_HANFORD = 121
        BELRAVEL_COMMUNITY_LINDSAY = 122
        BELRAVEL_COMMUNITY_PORTERVILLE = 123
        BELRAVEL_COMMUNITY_TULARE = 124
        BELRAVEL_COMMUNITY_WOODLAKE = 125
        BELRAVEL_COMMUNITY_REDLANDS = 126
    End Enum

    Public Enum BoilerApplication
        UNKNOWN = 0
        REPLACE_PROCESS_BOILER = 1
        ADD_PROCESS_ECONOMIZER = 2
        REPLACE_SPACE_HEAT_BOILER = 3
    End Enum

    Public Enum AirCompType
        ACT_SS_LUBE = 1
        ACT_TS_LUBE = 2
        ACT_TS_NOLUBE = 3
        ACT_SS_REC = 4
        ACT_TS_REC = 5
    End Enum

    Public Enum CustomerType
        UNKNOWN = 0
        COMMERCIAL = 1
        INDUSTRIAL = 2
    End Enum

    Public Enum CoolSystemERCategory
        CAT_UNKNOWN = 0
        CAT_SMALL_PACKAGED = 1 ' <65000 Btu/hr
        CAT_MEDIUM_PACKAGED = 2 ' >= 65000 Btu/hr and <240000 Btu/hr
        CAT_LARGE_PACKAGED = 3 ' >=240000 and <760000 Btu/hr
        CAT_RECIPROCATING_CHILLER = 4 ' Lift, Single stage reciprocating
        CAT_CENTRIFUGAL_CHILLER = 5
        CAT_ABSORPTION_CHILLER = 6
        CAT_FRICTIONLESS_CHILLER = 7
    End Enum

    Public Enum CoolingTowerFanType
        NONE = 0
        AXIAL = 1
        PROPELLER = 2
        CENTRIFUGAL = 3
        SQUIRREL_CAGE = 4
    End Enum

    Public Enum EconomizerType
        NONE = 0
        INTEGRATED = 1
        NONINTEGRATED = 2
    End Enum

    Public Enum EfficiencyUnits
        NONE = 0
        COP = 1
        EER = 2
        SEER = 3
        KW_PER_TON = 4
        IPLV = 5
        HSPF = 6
        AFUE = 7
    End Enum

    Public Enum FormFieldType
        FIELD_COMBO = 1
        FIELD_OPTION = 2
        FIELD_TEXT = 3
        FIELD_CHECK = 4
        FIELD_MULTI_TEXT = 5 ' For SPC1,2,3,6,7 info fields
        FIELD_MASK = 6
    End Enum

    ''' <summary>
    ''' Members run from 0 to 53 in steps of 1, so TYPE_GENERAL, 0, is also the value of an unset
    ''' MeasureType.
    ''' </summary>
    Public Enum MeasureType
        TYPE_GENERAL = 0
        TYPE_LIGHTING = 1
        TYPE_HVAC = 2
        TYPE_VSD = 3
        TYPE_BOILER = 4
        TYPE_PVSD = 5
        TYPE_INJ_MOLD = 6
        TYPE_MOTOR = 7
        TYPE_AIR_COMP = 8
        TYPE_ECONO_CYCLE = 9
        TYPE_DAIRY_PUMP = 10
        TYPE_LIGHTING_CONTROL = 11
        TYPE_COOLROOF = 12
        TYPE_FOOD_SVC = 13 ' Commercial Food Service Equipment
        TYPE_REFRIGERATION = 14 ' Walk-In Refrigeration
        TYPE_AGRICULTURE = 15
        TYPE_CHILLER_VSD = 16
        TYPE_DEMAND_CONTROL_VENT = 17
        TYPE_GARAGE_CO_SENSOR = 18 ' Garage Carbon Monoxide Control Sensors
        TYPE_WET_CLEANING = 19 ' Commercial Dry Cleaning Machines – Wet Cleaning
        TYPE_PULSE_COOLING = 20 ' Commercial Dry Cleaning Machines – Pulsed Cooling
        TYPE_DRIP_IRRIGATION = 21 ' Drip Irrigation for Perennial Orchards
        TYPE_PUMP_OFF_CONTROL = 22
        TYPE_WASTEWATER_RETRO = 23
        TYPE_THERMAL_OXIDIZER = 24
        TYPE_OTHER_HVAC = 25
        TYPE_PLUG_LOAD_SENSOR = 26
        TYPE_PROCESS_CHILLER = 27
        TYPE_REFRIGERATED_TANK = 28
        TYPE_COOLING_TOWER_VSD = 29
        TYPE_RAPID_CLOSE_DOORS = 30
        TYPE_BELRAVEL_PEAK_LIGHTING = 31
        TYPE_JALNORIA_DEMAND_RESPONSE = 32
        TYPE_OTHER_NATURAL_GAS = 33
        TYPE_OTHER_OTHER = 34
        TYPE_STEAM_TRAP = 35
        TYPE_LOW_SHGC_WINDOWS = 36
        TYPE_PUMPING_SYSTEM = 37
        TYPE_INT_BALLAST_CMH_LAMP = 38
        TYPE_RETRO_T5_LIGHTING = 39
        TYPE_ECM_CONDENSOR_FAN = 40
        TYPE_HIGH_EFF_POOL_HEATER = 41
        TYPE_COMMERCIAL_LAUNDRY = 42
        TYPE_COOLROOF_ENGAGE = 43
        TYPE_HVAC_ENGAGE = 44
        TYPE_HVAC_SPLIT_WSHP_ENGAGE = 45
        TYPE_ECONO_CYCLE_ENGAGE = 46
        TYPE_LOW_SHGC_WINDOWS_ENGAGE = 47
        TYPE_COOLING_TOWER_VSD_ENGAGE = 48
        TYPE_HVAC_VSD_ENGAGE = 49
        TYPE_VAV_RETROFIT_ENGAGE = 50
        TYPE_HVAC_SPLIT_AC_ENGAGE = 51
        TYPE_HVAC_SPLIT_HP_ENGAGE = 52
        TYPE_FAN_SYSTEM = 53
    End Enum

    Public Enum MeasureDRType
        NONE = 0
        JALNORIA_DR = 1
    End Enum
End Module
