' Shared helpers for the forms of a desktop application that prepares incentive submittals: year-
' and utility-dependent lookup lists, combo-box loaders, text-to-ID conversions, key filters,
' efficiency and time conversions, and window handling. Most routines read module-level state kept
' elsewhere in the program (iProjectYear, iDefaultUtility, iDefaultProgramType,
' iDefaultIncentiveProgram, WorkingDatabase, FinalDatabase) and query the working database through
' ADODB recordsets. SetDefaultProjectYear therefore has to select the databases before any loader
' runs. Paired converters such as CalcMethodID2Name and CalcMethodName2ID, ApproachID2Name and
' ApproachName2ID, or EndUseTypeIDToStr and EndUseTypeStrToID must stay in step, because the forms
' keep display text and map it back to IDs. SavePosition and PositionForm share the saved
' placement and prompt-center values between windows.
#Region ".NET Class Imports"

Imports ADODB
Imports System.Text
Imports System.Reflection
Imports Microsoft.VisualBasic.Compatibility

#End Region

Module Utils

#Region "API Constants"

    ''' <summary>
    ''' Index passed to SetWindowLong by SetWindowAbove; with -8 the call replaces the owner of a
    ''' window rather than one of its styles.
    ''' </summary>
    Private Const GWL_HWNDPARENT As Short = (-8)
    ''' <summary>
    ''' Result codes that callers can compare with the value CoCreateGuid returns.
    ''' </summary>
    Public Const S_OK As Short = 0
    Public Const RPC_S_UUID_NO_ADDRESS As Short = 1739
    Public Const RPC_S_UUID_LOCAL_ONLY As Short = 1824
    ''' <summary>
    ''' Flags for EnableMenuItem in DisableCloseBox: MF_BYCOMMAND treats the item argument as a
    ''' command ID, and MF_DISABLED disables the item without greying it.
    ''' </summary>
    Private Const MF_BYCOMMAND As Integer = 0
    Private Const MF_DISABLED As Integer = 2
    ''' <summary>
    ''' ANSI Win32 entry points that take handles and menu values as 32-bit Integers, which callers
    ''' obtain from IntPtr with ToInt32.
    ''' </summary>
    Private Declare Function SetWindowLong Lib "user32" Alias "SetWindowLongA" (ByVal hwnd As Integer, ByVal nIndex As Integer, ByVal dwNewLong As Integer) As Integer
    ''' <summary>
    ''' Disk query used by getDiskSpaceRemaining; the four counts come back through the ByRef
    ''' arguments, and a zero return means the call failed.
    ''' </summary>
    Private Declare Function apiDiskFreeSpace Lib "kernel32" Alias "GetDiskFreeSpaceA" (ByVal lpRootPathName As String, ByRef lpSectorsPerCluster As Integer, ByRef lpBytesPerSector As Integer, ByRef lpNumberOfFreeClusters As Integer, ByRef lpTotalNumberOfClusters As Integer) As Integer
    Private Declare Function GetSystemMenu Lib "user32" (ByVal hwnd As Integer, ByVal bRevert As Integer) As Integer
    Private Declare Function EnableMenuItem Lib "user32" (ByVal hMenu As Integer, ByVal wIDEnableItem As Integer, ByVal wEnable As Integer) As Integer

#End Region

    ''' <summary>
    ''' Fills 16 bytes starting at the element passed ByRef, so MakeNewGUID passes guidBytes(1) to
    ''' fill elements 1 to 16.
    ''' </summary>
    Public Declare Function CoCreateGuid Lib "ole32" (ByRef pguid As Byte) As Integer
    ''' <summary>
    ''' Minimum free space, in kilobytes, that getSubmittalFile requires on the chosen drive.
    ''' </summary>
    Private Const c_REQ_DISK_SPACE As Integer = 1200 '1.2 megabytes

    ''' <summary>
    ''' Returns the free space in kilobytes on the drive named by a single letter, or 0 when the API
    ''' call fails. Free clusters are divided by 1024 first and then multiplied by the bytes per
    ''' cluster; for example, 1,000 free clusters of 4 sectors of 512 bytes give 1000 / 1024 * 2048
    ''' = 2000 KB.
    ''' </summary>
    Public Function getDiskSpaceRemaining(ByVal sDriveChar As String) As Double
        Dim sectorpercluster, bytespersector, freeclusters, totalclusters As Integer
        Dim sDrive As String
        Dim freeKiloClusters As Double
        Dim kbRemain As Double
        getDiskSpaceRemaining = 0
        ' The API needs a root path, so the letter C becomes C:\.
        sDrive = sDriveChar & ":\"

        ' kbRemain stays 0 when the call returns zero, so callers read a failure as no free space.
        If apiDiskFreeSpace(sDrive, sectorpercluster, bytespersector, freeclusters, totalclusters) <> 0 Then
            freeKiloClusters = freeclusters / 1024
            kbRemain = freeKiloClusters * (sectorpercluster * bytespersector)
        End If

        getDiskSpaceRemaining = kbRemain

    End Function

    ''' <summary>
    ''' Shows the shared save dialog of the start screen and returns the chosen submittal path once
    ''' its drive has at least c_REQ_DISK_SPACE KB free. sDefaultFN seeds the file name. The dialog
    ''' reopens after each choice that is too full. Cancelling ends the loop with nothing assigned,
    ''' so the function returns Nothing.
    ''' </summary>
    Public Function getSubmittalFile(ByRef sDefaultFN As String) As String
        ' Any runtime error jumps to L1 and returns whatever has been assigned so far, normally
        ' Nothing.
        On Error GoTo L1
        Dim dSpaceRemaining As Double


        With frmStartScreen.DefInstance.SaveFileDialog1
            .Title = "Generate Submittal..."
            .Filter = "SPC Database (*.mdb; *.mdx)|*.mdb;*.mdx|All Files (*.*)|*.*"
            .FileName = sDefaultFN
            ' Repeats until the user cancels or picks a drive with enough room; Exit Do leaves on
            ' success.
            Do While .ShowDialog() = System.Windows.Forms.DialogResult.OK

                ' Only the first character of the chosen path is taken as the drive letter.
                dSpaceRemaining = getDiskSpaceRemaining(Left(.FileName, 1))
                If (dSpaceRemaining >= c_REQ_DISK_SPACE) Then

                    getSubmittalFile = .FileName
                    Exit Do
                Else
                    ' The shortfall is the requirement minus the free space; with 800 KB free, the
                    ' message asks for 400k more.
                    MsgBox("Your disk requires an additional " & Format((c_REQ_DISK_SPACE - dSpaceRemaining), "") & "k to generate a submittal.  Either insert a new disk, select a new destination, or erase files.", _
                                MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly, "SPC2009")
                End If

            Loop
        End With
L1:
    End Function

#Region "Program Year / Utility utility functions"


#Region "Program Approach"


    ''' <summary>
    ''' The display text depends on the current project year: before 2004 the Calculated/Measured
    ''' wording is used, from 2004 on the M&amp;V wording. Any other enum value gives Unknown in
    ''' both cases.
    ''' </summary>
    Public Function ApproachID2Name(ByRef iApproach As Approach) As String

        If iProjectYear < 2004 Then
            If iApproach = Approach.APPROACH_CALCULATED Then
                ApproachID2Name = "Calculated"
            ElseIf iApproach = Approach.APPROACH_MEASURED Then
                ApproachID2Name = "Measured"
            Else
                ApproachID2Name = "Unknown"
            End If
        Else
            If iApproach = Approach.APPROACH_CALCULATED Then
                ApproachID2Name = "M&V not required"
            ElseIf iApproach = Approach.APPROACH_MEASURED Then
                ApproachID2Name = "M&V required"
            Else
                ApproachID2Name = "Unknown"
            End If
        End If

    End Function

    ''' <summary>
    ''' The accepted names are "Calculated (SPC)", "Calculated", "M&amp;V not required", "Measured" and "M&amp;V
    ''' required". Any other text gives APPROACH_UNKNOWN.
    ''' </summary>
    Public Function ApproachName2ID(ByRef sApproach As String) As Approach

        'BELRAVEL used to have "Calculated" and "Measured" instead of
        'Calculated (SPC) and Measured (SPC) for its approach
        'inside the forms.  When you changed the project year,
        'you couldn't add a measure.  "Calculated (SPC)" and
        'measured "(SPC)" work for both SPC 2003 and the next versions.
        If sApproach = "Calculated (SPC)" Or sApproach = "Calculated" Or sApproach = "M&V not required" Then
            ApproachName2ID = Approach.APPROACH_CALCULATED
        ElseIf sApproach = "Measured" Or sApproach = "M&V required" Then
            ApproachName2ID = Approach.APPROACH_MEASURED
        Else
            ApproachName2ID = Approach.APPROACH_UNKNOWN
        End If

    End Function

    ''' <summary>
    ''' Returns the two approach names for the current project year, calculated at index 0 and
    ''' measured at index 1. The wording is the same as ApproachID2Name's, so a chosen item maps
    ''' back through ApproachName2ID.
    ''' </summary>
    Public Function ApproachStrArr() As String()
        Dim sTempArr(1) As String
        If iProjectYear < 2004 Then
            sTempArr(0) = "Calculated"
            sTempArr(1) = "Measured"
        Else
            sTempArr(0) = "M&V not required"
            sTempArr(1) = "M&V required"
        End If
        ApproachStrArr = VB6.CopyArray(sTempArr)
    End Function
#End Region

    ''' <summary>
    ''' Program year captions in ascending order: index i holds year 2001 + i, so the last entry, at
    ''' index 8, is for 2009.
    ''' </summary>
    Public Function ProgramYearStrArr() As String()
        Dim sYears(8) As String
        sYears(0) = "SPC 2001"
        sYears(1) = "SPC 2002"
        sYears(2) = "SPC 2003"
        sYears(3) = "SPC 2004"
        sYears(4) = "SPC 2005"
        sYears(5) = "SPC 2006"
        sYears(6) = "SPC 2007"
        sYears(7) = "SPC 2008"
        sYears(8) = "SPC 2009"
        ProgramYearStrArr = sYears
    End Function

    ''' <summary>
    ''' Caption for the current database; 2005 gives Project Year 2005, and SetDefaultProjectYear
    ''' stores the result in sCurrentDatabaseFile.
    ''' </summary>
    Public Function ProjectYear2Str(ByVal iYear As Short) As String

        ProjectYear2Str = "Project Year " & iYear

    End Function

    ''' <summary>
    ''' Switches the shared state to a project year in this order: the blank submittal template
    ''' name, the final and working databases, then the caption. Only 2001 uses the unnumbered
    ''' template; 2005 gives Blank2005.MDB. Years the database selectors don't list still get a
    ''' numbered template name but fall back to the 2009 databases.
    ''' </summary>
    Public Sub SetDefaultProjectYear(ByVal iYear As Short)
        If iYear = 2001 Then
            DEFAULT_SUBMITTAL_FILE = "Blank.MDB"
            ' Both database handles must be set before any loader in this module queries
            ' WorkingDatabase or FinalDatabase.
            SetFinalDataBasebyYear(iYear)
            SetWorkingDataBasebyYear(iYear)
            sCurrentDatabaseFile = Utils.ProjectYear2Str(iYear)
        Else
            DEFAULT_SUBMITTAL_FILE = "Blank" & iYear & ".MDB"
            SetFinalDataBasebyYear(iYear)
            SetWorkingDataBasebyYear(iYear)
            sCurrentDatabaseFile = Utils.ProjectYear2Str(iYear)
        End If

    End Sub

    ''' <summary>
    ''' Points WorkingDatabase at the handle for the given year. Any year outside 2001-2008,
    ''' including 0 or a later year, selects the 2009 handle.
    ''' </summary>
    Public Sub SetWorkingDataBasebyYear(ByVal iYear As Short)

        Select Case iYear
            Case 2001
                WorkingDatabase = Working2001
            Case 2002
                WorkingDatabase = Working2002
            Case 2003
                WorkingDatabase = Working2003
            Case 2004
                WorkingDatabase = Working2004
            Case 2005
                WorkingDatabase = Working2005
            Case 2006
                WorkingDatabase = Working2006
            Case 2007
                WorkingDatabase = Working2007
            Case 2008
                WorkingDatabase = Working2008
            Case Else
                WorkingDatabase = Working2009
        End Select

    End Sub

    ''' <summary>
    ''' Applies the same year-to-handle mapping to FinalDatabase, with the same fallback to 2009.
    ''' </summary>
    Public Sub SetFinalDataBasebyYear(ByVal iYear As Short)

        Select Case iYear
            Case 2001
                FinalDatabase = Final2001
            Case 2002
                FinalDatabase = Final2002
            Case 2003
                FinalDatabase = Final2003
            Case 2004
                FinalDatabase = Final2004
            Case 2005
                FinalDatabase = Final2005
            Case 2006
                FinalDatabase = Final2006
            Case 2007
                FinalDatabase = Final2007
            Case 2008
                FinalDatabase = Final2008
            Case Else
                FinalDatabase = Final2009
        End Select
    End Sub

#End Region

#Region "End-User Manual"

    ''' <summary>
    ''' Returns the section titles, column 0 of the year's manual table, for the current default
    ''' utility. A zero year means the current project year, or 2009 if no year is set. Only 2009
    ''' has manuals: other years, and UNKNOWN, give a single placeholder entry, and a utility not
    ''' listed in the Select gives an empty array.
    ''' </summary>
    Public Function ManualSectionToStrArr(Optional ByVal iTempYear As Short = 0) As String()

        Dim list As New ArrayList
        Dim count As Integer

        ' iTempYear is ByVal here, so this default stays local to the call.
        If iTempYear = 0 Then
            If iProjectYear > 0 Then
                iTempYear = iProjectYear
            Else
                iTempYear = 2009
            End If
        End If

        If iTempYear = 2009 Then
            Select Case iDefaultUtility
                Case Utility.JALNORIA
                    ' GetUpperBound(0) is the last row index, so every section title is listed in
                    ' table order.
                    For count = 0 To Manual_09_JALNORIA.GetUpperBound(0)
                        list.Add(Manual_09_JALNORIA(count, 0))
                    Next
                Case Utility.BELRAVEL
                    For count = 0 To Manual_09_BELRAVEL.GetUpperBound(0)
                        list.Add(Manual_09_BELRAVEL(count, 0))
                    Next
                Case Utility.ALMELOR
                    For count = 0 To Manual_09_ALMELOR.GetUpperBound(0)
                        list.Add(Manual_09_ALMELOR(count, 0))
                    Next
                Case Utility.UNKNOWN
                    list.Add("<Currently no manual available>")
            End Select

        Else
            list.Add("<Currently no manual available>")

        End If

        ' ToArray with the String type yields a String() rather than an Object().
        ManualSectionToStrArr = list.ToArray(GetType(String))

    End Function

    ''' <summary>
    ''' Opens the manual PDF for a section title in the help viewer, above Frm. The title is looked
    ''' up in a BidirHashtable built from the same table that ManualSectionToStrArr lists, so the
    ''' titles must match exactly. Because iTempYear is ByRef, a caller's variable holding 0 comes
    ''' back set to the year chosen below.
    ''' </summary>
    Public Sub getManualSection(ByRef sSection As String, ByRef Frm As System.Windows.Forms.Form, Optional ByRef iTempYear As Short = 0)

        Dim varDataTable As BidirHashtable = Nothing
        Dim varFilename As String = ""

        If iTempYear = 0 Then
            If iProjectYear > 0 Then
                iTempYear = iProjectYear
            Else
                iTempYear = 2009
            End If
        End If

        If iTempYear = 2009 Then
            Select Case iDefaultUtility
                Case Utility.JALNORIA
                    varDataTable = New BidirHashtable(Manual_09_JALNORIA)
                Case Utility.BELRAVEL
                    varDataTable = New BidirHashtable(Manual_09_BELRAVEL)
                Case Utility.ALMELOR
                    varDataTable = New BidirHashtable(Manual_09_ALMELOR)

            End Select
            If Not (varDataTable Is Nothing) Then
                ' Indexing the table maps a section title in column 0 to its relative file path in
                ' column 1.
                varFilename = varDataTable(sSection)
            End If

        End If

        ' VB treats Nothing and the empty string as equal here, so a year other than 2009 or an
        ' unlisted utility, which leave varFilename empty, ends with this message.
        If (varFilename = "") Then
            MsgBox("This manual section is not yet available", MsgBoxStyle.Information Or MsgBoxStyle.OkOnly, "SPC2009")
            Exit Sub
        End If

        ' Saves the main window placement before the viewer takes focus, so that PositionForm can
        ' restore it later.
        SavePosition(Frm, False)
        ' AddManualDirectory puts sManualDir in front of relative table paths such as JALNORIA\...
        frmHelpViewer.DefInstance.LoadFile(AddManualDirectory(varFilename, iTempYear))
        frmHelpViewer.DefInstance.Show()

        ' Makes Frm the owner of the viewer so the viewer stays in front of it.
        SetWindowAbove(Frm, frmHelpViewer.DefInstance)

    End Sub

    ''' <summary>
    ''' Lists utility full names, ordered by ID, into a fixed three-slot array. Slots without a row
    ''' stay Nothing, and an index is the row position, not the utility ID.
    ''' </summary>
    Public Function UtilityToStrArr() As String()
        Dim sUtility(2) As String
        Dim rsTemp As Recordset
        Dim count As Short

        rsTemp = WorkingDatabase.Execute("SELECT FullName FROM Utility ORDER BY ID")
        count = 0
        Do While Not rsTemp.EOF
            sUtility(count) = rsTemp.Fields!FullName.Value
            rsTemp.MoveNext()
            count += 1
        Loop

        UtilityToStrArr = VB6.CopyArray(sUtility)

    End Function

#End Region

#Region "Program Type"

    Public Function ProgramTypeToStrArr(ByRef iUtilityID As Short) As String()
        ' Three slots, so each utility is expected to have at most three program types.
        Dim sProgTypes(2) As String
        Dim rsTemp As Recordset
        Dim count As Short

        ' Rows are ordered by ID, so index 0 holds the program type with the lowest ID; slots
        ' beyond the row count stay Nothing.
        rsTemp = WorkingDatabase.Execute("SELECT FullName FROM ProgramType WHERE UtilityID=" & iUtilityID & " ORDER BY ID")
        count = 0
        Do While Not rsTemp.EOF
            sProgTypes(count) = rsTemp.Fields!FullName.Value
            rsTemp.MoveNext()
            count += 1
        Loop
        ProgramTypeToStrArr = VB6.CopyArray(sProgTypes)

    End Function

#End Region

    ''' <summary>
    ''' A path that contains a backslash and starts with "Manual" is used as it is. Anything else is
    ''' placed under sManualDir, as with "JALNORIA\VELLALIX Index.pdf".
    ''' </summary>
    Public Function AddManualDirectory(ByRef sHelpRef As String, Optional ByRef iTempYear As Short = 0) As String
        ' Both conditions must hold. Manual\x.pdf is used as it is, while Manuals.pdf (no
        ' backslash) and BELRAVEL\x.pdf (wrong start) both get sManualDir in front.
        If InStr(sHelpRef, "\") > 0 And sHelpRef.StartsWith("Manual") Then
            AddManualDirectory = sHelpRef
        Else
            AddManualDirectory = sManualDir & sHelpRef
        End If
    End Function

    ''' <summary>
    ''' Lists the measures attached to the project with ID 0 in the final database as "Name -
    ''' measure type text", ordered by measure ID. Rows whose trimmed name is blank or exactly
    ''' Measure are skipped.
    ''' </summary>
    Public Function CalcMeasureToStrArr() As String()
        Dim rsTemp As Recordset
        Dim i As Short
        Dim sTemp As String
        Dim sMeas() As String
        Dim sType As String

        sTemp = "SELECT m.Name, m.MeasureTypeID FROM Measure m, ProjectMeasure pm, Project p " & _
            "WHERE m.ID = pm.MeasureID and pm.ProjectID = p.ID and p.ID = " & 0 & " ORDER BY m.ID"

        rsTemp = FinalDatabase.Execute(sTemp)
        i = 0
        sType = ""
        Do While Not rsTemp.EOF
            If Trim(rsTemp.Fields("Name").Value) <> "Measure" And _
               Trim(rsTemp.Fields("Name").Value) <> "" Then
                ' ReDim Preserve grows the array by one slot for each kept row and keeps the
                ' earlier entries.
                ReDim Preserve sMeas(i)

                sType = rsTemp.Fields("Name").Value & " - " & MeasureTypeIDToStr(rsTemp.Fields("MeasureTypeID").Value)
                sMeas(i) = sType
            Else
                ' Cancels the increment below, so the next kept row reuses this slot and the array
                ' has no gaps; for example, rows A, Measure, B fill slots 0 and 1.
                i = i - 1
            End If
            i = i + 1
            rsTemp.MoveNext()
        Loop

        rsTemp.Close()
        CalcMeasureToStrArr = VB6.CopyArray(sMeas)
        Exit Function

    End Function

    ''' <summary>
    ''' Builds in code, not from the database, the measure type names offered for a calculation
    ''' method, application type and utility. METHOD_CALC_SAVINGS gives the same six types in every
    ''' case. METHOD_MEASURED_SAVINGS depends on the application type and on iProjectYear, in bands:
    ''' before 2003, 2003, 2004, and 2005 on. Any other method gives an empty array. Names come from
    ''' MeasureTypeIDToStr, so they match the text used elsewhere.
    ''' </summary>
    Public Function MeasureNamesToStrArr(ByVal CalcMethod As CalcMethod, ByVal Util As Utility, ByVal AppType As ApplicationType, Optional ByRef bIncludeOther As Boolean = True) As String()
        Dim sList As New System.Collections.ArrayList

        Select Case CalcMethod
            Case CalcMethod.METHOD_CALC_SAVINGS
                sList.Add(MeasureTypeIDToStr(MeasureType.TYPE_LIGHTING))
                sList.Add(MeasureTypeIDToStr(MeasureType.TYPE_LIGHTING_CONTROL))
                sList.Add(MeasureTypeIDToStr(MeasureType.TYPE_HVAC))
                sList.Add(MeasureTypeIDToStr(MeasureType.TYPE_VSD))
                sList.Add(MeasureTypeIDToStr(MeasureType.TYPE_AIR_COMP))
                sList.Add(MeasureTypeIDToStr(MeasureType.TYPE_GENERAL))


                'Measure Types for Measured Savings - Detailed Methods
            Case CalcMethod.METHOD_MEASURED_SAVINGS
                ' Normal, energy calculator and JALNORIA_DR applications share the year-banded
                ' lists. BELRAVEL_PEAK_LIGHTING is handled below, and any other application type
                ' adds nothing.
                If AppType = ApplicationType.NORMAL_SPC Or AppType = ApplicationType.ENERGY_CALCULATOR Or AppType = ApplicationType.JALNORIA_DR Then
                    ' The bands are tested in ascending order, so each ElseIf only sees years at
                    ' or above the previous limit; 2003 lands in the second band and 2004 in the
                    ' third.
                    If (iProjectYear < 2003) Then
                        sList.Add(MeasureTypeIDToStr(MeasureType.TYPE_LIGHTING))
                        sList.Add(MeasureTypeIDToStr(MeasureType.TYPE_LIGHTING_CONTROL))
                        sList.Add(MeasureTypeIDToStr(MeasureType.TYPE_HVAC))
                        sList.Add(MeasureTypeIDToStr(MeasureType.TYPE_ECONO_CYCLE))
                        sList.Add(MeasureTypeIDToStr(MeasureType.TYPE_VSD))
                        sList.Add(MeasureTypeIDToStr(MeasureType.TYPE_AIR_COMP))
                        sList.Add(MeasureTypeIDToStr(MeasureType.TYPE_DAIRY_PUMP))
                        sList.Add(MeasureTypeIDToStr(MeasureType.TYPE_INJ_MOLD))
                        sList.Add(MeasureTypeIDToStr(MeasureType.TYPE_MOTOR))
                        sList.Add(MeasureTypeIDToStr(MeasureType.TYPE_PVSD))
                        sList.Add(MeasureTypeIDToStr(MeasureType.TYPE_BOILER))
                        sList.Add(MeasureTypeIDToStr(MeasureType.TYPE_GENERAL))

                    ElseIf iProjectYear < 2004 Then
                        sList.Add(MeasureTypeIDToStr(MeasureType.TYPE_LIGHTING))
                        sList.Add(MeasureTypeIDToStr(MeasureType.TYPE_LIGHTING_CONTROL))
                        sList.Add(MeasureTypeIDToStr(MeasureType.TYPE_HVAC))
                        sList.Add(MeasureTypeIDToStr(MeasureType.TYPE_ECONO_CYCLE))
                        sList.Add(MeasureTypeIDToStr(MeasureType.TYPE_COOLROOF))
                        sList.Add(MeasureTypeIDToStr(MeasureType.TYPE_VSD))
                        sList.Add(MeasureTypeIDToStr(MeasureType.TYPE_AIR_COMP))
                        sList.Add(MeasureTypeIDToStr(MeasureType.TYPE_DAIRY_PUMP))
                        sList.Add(MeasureTypeIDToStr(MeasureType.TYPE_INJ_MOLD))
                        sList.Add(MeasureTypeIDToStr(MeasureType.TYPE_MOTOR))
                        sList.Add(MeasureTypeIDToStr(MeasureType.TYPE_PVSD))
                        sList.Add(MeasureTypeIDToStr(MeasureType.TYPE_BOILER))
                        sList.Add(MeasureTypeIDToStr(MeasureType.TYPE_GENERAL))

                    ElseIf iProjectYear < 2005 Then
                        sList.Add(MeasureTypeIDToStr(MeasureType.TYPE_LIGHTING))
                        sList.Add(MeasureTypeIDToStr(MeasureType.TYPE_LIGHTING_CONTROL))
                        sList.Add(MeasureTypeIDToStr(MeasureType.TYPE_HVAC))
                        sList.Add(MeasureTypeIDToStr(MeasureType.TYPE_ECONO_CYCLE))
                        sList.Add(MeasureTypeIDToStr(MeasureType.TYPE_CHILLER_VSD))
                        sList.Add(MeasureTypeIDToStr(MeasureType.TYPE_VSD))
                        sList.Add(MeasureTypeIDToStr(MeasureType.TYPE_DEMAND_CONTROL_VENT))
                        sList.Add(MeasureTypeIDToStr(MeasureType.TYPE_GARAGE_CO_SENSOR))
                        sList.Add(MeasureTypeIDToStr(MeasureType.TYPE_PVSD))
                        sList.Add(MeasureTypeIDToStr(MeasureType.TYPE_MOTOR))
                        sList.Add(MeasureTypeIDToStr(MeasureType.TYPE_AIR_COMP))
                        sList.Add(MeasureTypeIDToStr(MeasureType.TYPE_WET_CLEANING))
                        sList.Add(MeasureTypeIDToStr(MeasureType.TYPE_INJ_MOLD))
                        sList.Add(MeasureTypeIDToStr(MeasureType.TYPE_PULSE_COOLING))
                        sList.Add(MeasureTypeIDToStr(MeasureType.TYPE_DAIRY_PUMP))
                        sList.Add(MeasureTypeIDToStr(MeasureType.TYPE_DRIP_IRRIGATION))
                        sList.Add(MeasureTypeIDToStr(MeasureType.TYPE_PUMP_OFF_CONTROL))
                        sList.Add(MeasureTypeIDToStr(MeasureType.TYPE_WASTEWATER_RETRO))
                        sList.Add(MeasureTypeIDToStr(MeasureType.TYPE_BOILER))
                        sList.Add(MeasureTypeIDToStr(MeasureType.TYPE_THERMAL_OXIDIZER))
                        sList.Add(MeasureTypeIDToStr(MeasureType.TYPE_FOOD_SVC))
                        sList.Add(MeasureTypeIDToStr(MeasureType.TYPE_REFRIGERATION))
                        sList.Add(MeasureTypeIDToStr(MeasureType.TYPE_PROCESS_CHILLER))
                        sList.Add(MeasureTypeIDToStr(MeasureType.TYPE_GENERAL))


                    Else
                        ' In 2005 and later, BELRAVEL and JALNORIA_DR each add one extra type at
                        ' the top of the list.
                        If Util = Utility.BELRAVEL Then sList.Add(MeasureTypeIDToStr(MeasureType.TYPE_BELRAVEL_PEAK_LIGHTING))
                        If (AppType = ApplicationType.JALNORIA_DR) Then
                            sList.Add(MeasureTypeIDToStr(MeasureType.TYPE_JALNORIA_DEMAND_RESPONSE))
                        End If

                        ' The common list is added after any utility- or application-specific
                        ' entries, so those extra types appear first.
                        sList.Add(MeasureTypeIDToStr(MeasureType.TYPE_LIGHTING))
                        sList.Add(MeasureTypeIDToStr(MeasureType.TYPE_LIGHTING_CONTROL))
                        sList.Add(MeasureTypeIDToStr(MeasureType.TYPE_HVAC))
                        sList.Add(MeasureTypeIDToStr(MeasureType.TYPE_PROCESS_CHILLER))
                        sList.Add(MeasureTypeIDToStr(MeasureType.TYPE_COOLROOF))

                        sList.Add(MeasureTypeIDToStr(MeasureType.TYPE_ECONO_CYCLE))
                        sList.Add(MeasureTypeIDToStr(MeasureType.TYPE_COOLING_TOWER_VSD))
                        sList.Add(MeasureTypeIDToStr(MeasureType.TYPE_CHILLER_VSD))
                        sList.Add(MeasureTypeIDToStr(MeasureType.TYPE_VSD))
                        sList.Add(MeasureTypeIDToStr(MeasureType.TYPE_DEMAND_CONTROL_VENT))
                        sList.Add(MeasureTypeIDToStr(MeasureType.TYPE_GARAGE_CO_SENSOR))
                        sList.Add(MeasureTypeIDToStr(MeasureType.TYPE_PVSD))
                        sList.Add(MeasureTypeIDToStr(MeasureType.TYPE_MOTOR))
                        sList.Add(MeasureTypeIDToStr(MeasureType.TYPE_AIR_COMP))
                        sList.Add(MeasureTypeIDToStr(MeasureType.TYPE_WET_CLEANING))
                        sList.Add(MeasureTypeIDToStr(MeasureType.TYPE_INJ_MOLD))
                        sList.Add(MeasureTypeIDToStr(MeasureType.TYPE_PULSE_COOLING))
                        sList.Add(MeasureTypeIDToStr(MeasureType.TYPE_RAPID_CLOSE_DOORS))
                        sList.Add(MeasureTypeIDToStr(MeasureType.TYPE_REFRIGERATED_TANK))
                        sList.Add(MeasureTypeIDToStr(MeasureType.TYPE_DAIRY_PUMP))
                        sList.Add(MeasureTypeIDToStr(MeasureType.TYPE_DRIP_IRRIGATION))
                        sList.Add(MeasureTypeIDToStr(MeasureType.TYPE_PUMP_OFF_CONTROL))
                        sList.Add(MeasureTypeIDToStr(MeasureType.TYPE_WASTEWATER_RETRO))
                        sList.Add(MeasureTypeIDToStr(MeasureType.TYPE_BOILER))
                        sList.Add(MeasureTypeIDToStr(MeasureType.TYPE_THERMAL_OXIDIZER))
                        sList.Add(MeasureTypeIDToStr(MeasureType.TYPE_FOOD_SVC))
                        sList.Add(MeasureTypeIDToStr(MeasureType.TYPE_REFRIGERATION))
                        sList.Add(MeasureTypeIDToStr(MeasureType.TYPE_STEAM_TRAP))
                        sList.Add(MeasureTypeIDToStr(MeasureType.TYPE_LOW_SHGC_WINDOWS))
                        sList.Add(MeasureTypeIDToStr(MeasureType.TYPE_PUMPING_SYSTEM))
                        sList.Add(MeasureTypeIDToStr(MeasureType.TYPE_FAN_SYSTEM))
                        sList.Add(MeasureTypeIDToStr(MeasureType.TYPE_GENERAL))
                    End If
                    'BELRAVEL Peak Lighting Project
                ElseIf AppType = ApplicationType.BELRAVEL_PEAK_LIGHTING Then
                    ' BELRAVEL peak lighting projects offer only the peak lighting measure type.
                    sList.Add(MeasureTypeIDToStr(MeasureType.TYPE_BELRAVEL_PEAK_LIGHTING))
                End If


        End Select

        MeasureNamesToStrArr = sList.ToArray(GetType(String))

    End Function

    ''' <summary>
    ''' Two method names in a fixed order, measured savings first and then calculated savings, each
    ''' with the utility suffix from CalcMethodID2Name.
    ''' </summary>
    Public Function getCalcMethodsToStrArr() As String()
        Dim sMethods(1) As String

        sMethods(0) = CalcMethodID2Name(CalcMethod.METHOD_MEASURED_SAVINGS)
        sMethods(1) = CalcMethodID2Name(CalcMethod.METHOD_CALC_SAVINGS)

        getCalcMethodsToStrArr = VB6.CopyArray(sMethods)

    End Function

    ''' <summary>
    ''' Refills a combo box with the calculation method names allowed for a measure type, then
    ''' reselects the text it held before. The rules split by year: 2001 has its own per-type table,
    ''' 2004 and later honour AllowPrescribed and ForcePrescribed, and other years offer only
    ''' measured savings for the listed types. Example for 2004, lighting, AllowPrescribed True and
    ''' ForcePrescribed False: Itemized, Estimation Software, Engineering Calculations.
    ''' </summary>
    Public Function getCalcMethods(ByRef ctrl As ComboBox, ByRef MeasType As Short, ByRef AllowPrescribed As Boolean, ByRef ForcePrescribed As Boolean, Optional ByRef bIncludeCustom As Boolean = True)
        Dim sItem As String

        ' Keeps the previous selection text so that SelMatchingItem can restore it after the list
        ' is rebuilt.
        sItem = ctrl.Text
        ctrl.Items.Clear()
        ' Three branches: 2001, 2004 and later, and every other year, which falls to the last
        ' branch.
        If iProjectYear = 2001 Then
            Select Case MeasType
                ' General measures get nothing from this table; for them, Engineering Calculations
                ' comes only from the bIncludeCustom step.
                Case MeasureType.TYPE_GENERAL
                    'No items to be set

                Case MeasureType.TYPE_LIGHTING
                    ctrl.Items.Add(CalcMethodID2Name(CalcMethod.METHOD_CALC_SAVINGS))
                    ctrl.Items.Add(CalcMethodID2Name(CalcMethod.METHOD_MEASURED_SAVINGS))

                Case MeasureType.TYPE_HVAC
                    ctrl.Items.Add(CalcMethodID2Name(CalcMethod.METHOD_CALC_SAVINGS))
                    ctrl.Items.Add(CalcMethodID2Name(CalcMethod.METHOD_MEASURED_SAVINGS))


                Case MeasureType.TYPE_VSD
                    ctrl.Items.Add(CalcMethodID2Name(CalcMethod.METHOD_CALC_SAVINGS))
                    ctrl.Items.Add(CalcMethodID2Name(CalcMethod.METHOD_MEASURED_SAVINGS))

                Case MeasureType.TYPE_BOILER
                    ctrl.Items.Add(CalcMethodID2Name(CalcMethod.METHOD_MEASURED_SAVINGS))
                Case MeasureType.TYPE_PVSD
                    ctrl.Items.Add(CalcMethodID2Name(CalcMethod.METHOD_MEASURED_SAVINGS))
                Case MeasureType.TYPE_INJ_MOLD
                    ctrl.Items.Add(CalcMethodID2Name(CalcMethod.METHOD_MEASURED_SAVINGS))
                Case MeasureType.TYPE_MOTOR
                    ctrl.Items.Add(CalcMethodID2Name(CalcMethod.METHOD_MEASURED_SAVINGS))
                Case MeasureType.TYPE_AIR_COMP
                    ctrl.Items.Add(CalcMethodID2Name(CalcMethod.METHOD_CALC_SAVINGS))
                    ctrl.Items.Add(CalcMethodID2Name(CalcMethod.METHOD_MEASURED_SAVINGS))

                Case MeasureType.TYPE_ECONO_CYCLE
                    ctrl.Items.Add(CalcMethodID2Name(CalcMethod.METHOD_MEASURED_SAVINGS))
                Case MeasureType.TYPE_DAIRY_PUMP
                    ctrl.Items.Add(CalcMethodID2Name(CalcMethod.METHOD_MEASURED_SAVINGS))
            End Select

            ' Economizer measures never get the engineering calculations entry.
            If bIncludeCustom And (MeasType <> MeasureType.TYPE_ECONO_CYCLE) Then
                ctrl.Items.Add(CalcMethodID2Name(CalcMethod.METHOD_GENERAL))
            End If

        ElseIf iProjectYear >= 2004 Then
            ' Forcing prescribed when it isn't allowed leaves the box empty and skips the
            ' reselection at the end.
            If ForcePrescribed And Not AllowPrescribed Then
                Exit Function
            End If

            Select Case MeasType
                Case MeasureType.TYPE_GENERAL
                    ' Itemized comes first whenever either flag is set.
                    If AllowPrescribed Or ForcePrescribed Then
                        ctrl.Items.Add(CalcMethodID2Name(CalcMethod.METHOD_PRESCRIBED))
                    End If
                    ctrl.Items.Add(CalcMethodID2Name(CalcMethod.METHOD_GENERAL))

                Case MeasureType.TYPE_LIGHTING, MeasureType.TYPE_INT_BALLAST_CMH_LAMP, MeasureType.TYPE_RETRO_T5_LIGHTING
                    If AllowPrescribed Or ForcePrescribed Then
                        ctrl.Items.Add(CalcMethodID2Name(CalcMethod.METHOD_PRESCRIBED))
                    End If
                    ' With ForcePrescribed, these types keep only Itemized, although the custom
                    ' step below may still add Engineering Calculations.
                    If Not ForcePrescribed Then
                        ctrl.Items.Add(CalcMethodID2Name(CalcMethod.METHOD_MEASURED_SAVINGS))
                        ctrl.Items.Add(CalcMethodID2Name(CalcMethod.METHOD_GENERAL))
                    End If


                    '--------AllowItemized    TRUE--------
                Case MeasureType.TYPE_LIGHTING_CONTROL, MeasureType.TYPE_AIR_COMP, _
                    MeasureType.TYPE_ECONO_CYCLE, MeasureType.TYPE_CHILLER_VSD, MeasureType.TYPE_LOW_SHGC_WINDOWS
                    If AllowPrescribed Or ForcePrescribed Then
                        ctrl.Items.Add(CalcMethodID2Name(CalcMethod.METHOD_PRESCRIBED))
                    End If
                    If Not ForcePrescribed Then
                        ctrl.Items.Add(CalcMethodID2Name(CalcMethod.METHOD_MEASURED_SAVINGS))
                        ctrl.Items.Add(CalcMethodID2Name(CalcMethod.METHOD_GENERAL))
                    End If

                Case MeasureType.TYPE_HVAC, MeasureType.TYPE_MOTOR, MeasureType.TYPE_ECM_CONDENSOR_FAN, MeasureType.TYPE_HIGH_EFF_POOL_HEATER
                    If AllowPrescribed Or ForcePrescribed Then
                        ctrl.Items.Add(CalcMethodID2Name(CalcMethod.METHOD_PRESCRIBED))
                    End If
                    If Not ForcePrescribed Then
                        ctrl.Items.Add(CalcMethodID2Name(CalcMethod.METHOD_MEASURED_SAVINGS))
                        ctrl.Items.Add(CalcMethodID2Name(CalcMethod.METHOD_GENERAL))
                    End If

                    '--------AllowItemized    FALSE--------
                Case MeasureType.TYPE_VSD
                    ' This type and the others listed the same way below never offer Itemized,
                    ' whatever the flags.
                    ctrl.Items.Add(CalcMethodID2Name(CalcMethod.METHOD_MEASURED_SAVINGS))
                    ctrl.Items.Add(CalcMethodID2Name(CalcMethod.METHOD_GENERAL))
                Case MeasureType.TYPE_BOILER
                    ctrl.Items.Add(CalcMethodID2Name(CalcMethod.METHOD_MEASURED_SAVINGS))
                    ctrl.Items.Add(CalcMethodID2Name(CalcMethod.METHOD_GENERAL))
                Case MeasureType.TYPE_PVSD
                    ' PVSD offers Itemized when it is allowed, but never measured savings.
                    If AllowPrescribed Or ForcePrescribed Then
                        ctrl.Items.Add(CalcMethodID2Name(CalcMethod.METHOD_PRESCRIBED))
                    End If
                    ctrl.Items.Add(CalcMethodID2Name(CalcMethod.METHOD_GENERAL))
                Case MeasureType.TYPE_INJ_MOLD, MeasureType.TYPE_PROCESS_CHILLER, MeasureType.TYPE_FAN_SYSTEM
                    If AllowPrescribed Or ForcePrescribed Then
                        ctrl.Items.Add(CalcMethodID2Name(CalcMethod.METHOD_PRESCRIBED))
                    End If
                    If Not ForcePrescribed Then
                        ctrl.Items.Add(CalcMethodID2Name(CalcMethod.METHOD_MEASURED_SAVINGS))
                        ctrl.Items.Add(CalcMethodID2Name(CalcMethod.METHOD_GENERAL))
                    End If
                Case MeasureType.TYPE_ECM_CONDENSOR_FAN
                    ctrl.Items.Add(CalcMethodID2Name(CalcMethod.METHOD_MEASURED_SAVINGS))
                    ctrl.Items.Add(CalcMethodID2Name(CalcMethod.METHOD_GENERAL))
                Case MeasureType.TYPE_DAIRY_PUMP
                    ctrl.Items.Add(CalcMethodID2Name(CalcMethod.METHOD_MEASURED_SAVINGS))
                    ctrl.Items.Add(CalcMethodID2Name(CalcMethod.METHOD_GENERAL))
                Case MeasureType.TYPE_COOLROOF
                    ctrl.Items.Add(CalcMethodID2Name(CalcMethod.METHOD_MEASURED_SAVINGS))
                    ctrl.Items.Add(CalcMethodID2Name(CalcMethod.METHOD_GENERAL))
                Case MeasureType.TYPE_WET_CLEANING
                    ctrl.Items.Add(CalcMethodID2Name(CalcMethod.METHOD_MEASURED_SAVINGS))
                    ctrl.Items.Add(CalcMethodID2Name(CalcMethod.METHOD_GENERAL))
                Case MeasureType.TYPE_COOLING_TOWER_VSD
                    ctrl.Items.Add(CalcMethodID2Name(CalcMethod.METHOD_MEASURED_SAVINGS))
                    ctrl.Items.Add(CalcMethodID2Name(CalcMethod.METHOD_GENERAL))
                Case MeasureType.TYPE_DEMAND_CONTROL_VENT
                    ctrl.Items.Add(CalcMethodID2Name(CalcMethod.METHOD_MEASURED_SAVINGS))
                    ctrl.Items.Add(CalcMethodID2Name(CalcMethod.METHOD_GENERAL))
                Case MeasureType.TYPE_GARAGE_CO_SENSOR
                    ctrl.Items.Add(CalcMethodID2Name(CalcMethod.METHOD_MEASURED_SAVINGS))
                    ctrl.Items.Add(CalcMethodID2Name(CalcMethod.METHOD_GENERAL))
                Case MeasureType.TYPE_PULSE_COOLING
                    ctrl.Items.Add(CalcMethodID2Name(CalcMethod.METHOD_MEASURED_SAVINGS))
                    ctrl.Items.Add(CalcMethodID2Name(CalcMethod.METHOD_GENERAL))
                Case MeasureType.TYPE_DRIP_IRRIGATION
                    ctrl.Items.Add(CalcMethodID2Name(CalcMethod.METHOD_MEASURED_SAVINGS))
                    ctrl.Items.Add(CalcMethodID2Name(CalcMethod.METHOD_GENERAL))
                Case MeasureType.TYPE_PUMP_OFF_CONTROL
                    ctrl.Items.Add(CalcMethodID2Name(CalcMethod.METHOD_MEASURED_SAVINGS))
                    ctrl.Items.Add(CalcMethodID2Name(CalcMethod.METHOD_GENERAL))
                Case MeasureType.TYPE_WASTEWATER_RETRO
                    ctrl.Items.Add(CalcMethodID2Name(CalcMethod.METHOD_MEASURED_SAVINGS))
                    ctrl.Items.Add(CalcMethodID2Name(CalcMethod.METHOD_GENERAL))
                Case MeasureType.TYPE_THERMAL_OXIDIZER
                    ctrl.Items.Add(CalcMethodID2Name(CalcMethod.METHOD_MEASURED_SAVINGS))
                    ctrl.Items.Add(CalcMethodID2Name(CalcMethod.METHOD_GENERAL))
                Case MeasureType.TYPE_REFRIGERATED_TANK
                    ctrl.Items.Add(CalcMethodID2Name(CalcMethod.METHOD_MEASURED_SAVINGS))
                    ctrl.Items.Add(CalcMethodID2Name(CalcMethod.METHOD_GENERAL))
                Case MeasureType.TYPE_RAPID_CLOSE_DOORS
                    ctrl.Items.Add(CalcMethodID2Name(CalcMethod.METHOD_MEASURED_SAVINGS))
                    ctrl.Items.Add(CalcMethodID2Name(CalcMethod.METHOD_GENERAL))
                Case MeasureType.TYPE_BELRAVEL_PEAK_LIGHTING
                    ctrl.Items.Add(CalcMethodID2Name(CalcMethod.METHOD_MEASURED_SAVINGS))
                Case MeasureType.TYPE_STEAM_TRAP
                    ctrl.Items.Add(CalcMethodID2Name(CalcMethod.METHOD_MEASURED_SAVINGS))
                    ctrl.Items.Add(CalcMethodID2Name(CalcMethod.METHOD_GENERAL))
                Case MeasureType.TYPE_COOLING_TOWER_VSD
                    ctrl.Items.Add(CalcMethodID2Name(CalcMethod.METHOD_MEASURED_SAVINGS))
                    ctrl.Items.Add(CalcMethodID2Name(CalcMethod.METHOD_GENERAL))
            End Select


            ' The Contains test avoids a second Engineering Calculations entry, since most
            ' branches above already add one. Example with lighting, both prescribed flags True
            ' and bIncludeCustom True: Itemized, then Engineering Calculations from this step.
            If bIncludeCustom And (MeasType <> MeasureType.TYPE_ECONO_CYCLE) And Not ctrl.Items.Contains(CalcMethodID2Name(CalcMethod.METHOD_GENERAL)) Then
                ctrl.Items.Add(CalcMethodID2Name(CalcMethod.METHOD_GENERAL))
            End If
        Else
            ' Years other than 2001 and below 2004 reach this branch. They get measured savings
            ' for the listed types only, and nothing for general or unlisted types.
            Select Case MeasType
                Case MeasureType.TYPE_GENERAL
                    'No items to be set

                Case MeasureType.TYPE_LIGHTING
                    ctrl.Items.Add(CalcMethodID2Name(CalcMethod.METHOD_MEASURED_SAVINGS))
                Case MeasureType.TYPE_LIGHTING_CONTROL
                    ctrl.Items.Add(CalcMethodID2Name(CalcMethod.METHOD_MEASURED_SAVINGS))
                Case MeasureType.TYPE_HVAC
                    ctrl.Items.Add(CalcMethodID2Name(CalcMethod.METHOD_MEASURED_SAVINGS))
                Case MeasureType.TYPE_VSD
                    ctrl.Items.Add(CalcMethodID2Name(CalcMethod.METHOD_MEASURED_SAVINGS))
                Case MeasureType.TYPE_BOILER
                    ctrl.Items.Add(CalcMethodID2Name(CalcMethod.METHOD_MEASURED_SAVINGS))
                Case MeasureType.TYPE_PVSD
                    ctrl.Items.Add(CalcMethodID2Name(CalcMethod.METHOD_MEASURED_SAVINGS))
                Case MeasureType.TYPE_INJ_MOLD
                    ctrl.Items.Add(CalcMethodID2Name(CalcMethod.METHOD_MEASURED_SAVINGS))
                Case MeasureType.TYPE_MOTOR
                    ctrl.Items.Add(CalcMethodID2Name(CalcMethod.METHOD_MEASURED_SAVINGS))
                Case MeasureType.TYPE_AIR_COMP
                    ctrl.Items.Add(CalcMethodID2Name(CalcMethod.METHOD_MEASURED_SAVINGS))
                Case MeasureType.TYPE_ECONO_CYCLE
                    ctrl.Items.Add(CalcMethodID2Name(CalcMethod.METHOD_MEASURED_SAVINGS))
                Case MeasureType.TYPE_DAIRY_PUMP
                    ctrl.Items.Add(CalcMethodID2Name(CalcMethod.METHOD_MEASURED_SAVINGS))
                Case MeasureType.TYPE_COOLROOF
                    ctrl.Items.Add(CalcMethodID2Name(CalcMethod.METHOD_MEASURED_SAVINGS))
                Case Else

            End Select


            If bIncludeCustom And (MeasType <> MeasureType.TYPE_ECONO_CYCLE) Then
                ctrl.Items.Add(CalcMethodID2Name(CalcMethod.METHOD_GENERAL))
            End If
        End If

        'restore control settings
        SelMatchingItem(ctrl, sItem)
        ' If the old text is no longer offered, the first entry is chosen; an empty list stays
        ' unselected.
        If ctrl.SelectedIndex < 0 And ctrl.Items.Count > 0 Then
            ctrl.SelectedIndex = 0
        End If

    End Function

#Region "Validation"

    ''' <summary>
    ''' True when the text contains characters Windows forbids in file names. The backslash is
    ''' allowed, and a colon is tolerated in the first two positions, so a drive path such as
    ''' C:\dir\file passes. Each check only sets the flag, so their order doesn't matter.
    ''' </summary>
    Function bMyBadChars(ByRef sVal As String) As Boolean
        bMyBadChars = False
        ' Starting the search at position 3 skips a drive colon: a:b passes, while ab:c fails.
        If InStr(3, sVal, ":") > 0 Then
            bMyBadChars = True
        End If
        If InStr(1, sVal, "/") > 0 Then
            bMyBadChars = True
        End If
        If InStr(1, sVal, "*") > 0 Then
            bMyBadChars = True
        End If
        If InStr(1, sVal, "?") > 0 Then
            bMyBadChars = True
        End If
        ' Chr(34) is the double quote character.
        If InStr(1, sVal, Chr(34)) > 0 Then
            bMyBadChars = True
        End If
        If InStr(1, sVal, "<") > 0 Then
            bMyBadChars = True
        End If
        If InStr(1, sVal, ">") > 0 Then
            bMyBadChars = True
        End If
        If InStr(1, sVal, "|") > 0 Then
            bMyBadChars = True
        End If

    End Function

    ''' <summary>
    ''' A stricter check for a bare file name: the backslash and a colon in any position count as
    ''' illegal too, so C:\x fails here but passes bMyBadChars.
    ''' </summary>
    Function bHasIllegalChars(ByRef sVal As String) As Boolean

        bHasIllegalChars = False
        If InStr(1, sVal, "\") > 0 Then
            bHasIllegalChars = True
        End If
        If InStr(1, sVal, "/") > 0 Then
            bHasIllegalChars = True
        End If
        If InStr(1, sVal, ":") > 0 Then
            bHasIllegalChars = True
        End If
        If InStr(1, sVal, "*") > 0 Then
            bHasIllegalChars = True
        End If
        If InStr(1, sVal, "?") > 0 Then
            bHasIllegalChars = True
        End If
        If InStr(1, sVal, Chr(34)) > 0 Then
            bHasIllegalChars = True
        End If
        If InStr(1, sVal, "<") > 0 Then
            bHasIllegalChars = True
        End If
        If InStr(1, sVal, ">") > 0 Then
            bHasIllegalChars = True
        End If
        If InStr(1, sVal, "|") > 0 Then
            bHasIllegalChars = True
        End If

    End Function

#End Region


    ''' <summary>
    ''' Customer size caption for the global iProjType. From 2003 on it is the threshold text;
    ''' before 2003 it is Small or Large Customer. Any other type gives Unknown.
    ''' </summary>
    Public Function getProjectTypeToStr() As String
        If (iProjectYear >= 2003) Then
            Select Case iProjType
                Case ProjectType.PROJECT_SMALL
                    getProjectTypeToStr = "<500 kW or 250,000 therms/year"
                Case ProjectType.PROJECT_LARGE
                    getProjectTypeToStr = ">=500 kW or 250,000 therms/year"
                Case Else
                    getProjectTypeToStr = "Unknown"
            End Select
        Else
            Select Case iProjType

                Case ProjectType.PROJECT_SMALL
                    getProjectTypeToStr = "Small Customer"
                Case ProjectType.PROJECT_LARGE
                    getProjectTypeToStr = "Large Customer"
                Case Else
                    getProjectTypeToStr = "Unknown"
            End Select
        End If
    End Function

    ''' <summary>
    ''' Returns the same captions as getProjectTypeToStr for every year and type.
    ''' </summary>
    Public Function getProjectTypeToStrFull() As String

        If (iProjectYear >= 2003) Then
            Select Case iProjType
                Case ProjectType.PROJECT_SMALL
                    getProjectTypeToStrFull = "<500 kW or 250,000 therms/year"
                Case ProjectType.PROJECT_LARGE
                    getProjectTypeToStrFull = ">=500 kW or 250,000 therms/year"
                Case Else
                    getProjectTypeToStrFull = "Unknown"
            End Select
        Else
            Select Case iProjType
                Case ProjectType.PROJECT_SMALL
                    getProjectTypeToStrFull = "Small Customer"
                Case ProjectType.PROJECT_LARGE
                    getProjectTypeToStrFull = "Large Customer"
                Case Else
                    getProjectTypeToStrFull = "Unknown"
            End Select
        End If
    End Function

    ''' <summary>
    ''' Checks the given project type, or the global iProjType when the argument is omitted or
    ''' equals PROJECT_NONE. The result is True only for PROJECT_LARGE or PROJECT_SMALL. Because the
    ''' parameter is an Object, the comparisons are late bound.
    ''' </summary>
    Public Function bIsValidProjectType(Optional ByRef iProjectType As Object = ProjectType.PROJECT_NONE) As Boolean


        If iProjectType <> ProjectType.PROJECT_NONE Then
            bIsValidProjectType = (iProjectType = ProjectType.PROJECT_LARGE) Or _
            (iProjectType = ProjectType.PROJECT_SMALL)
        Else
            bIsValidProjectType = (iProjType = ProjectType.PROJECT_LARGE) Or _
            (iProjType = ProjectType.PROJECT_SMALL)
        End If
    End Function

    ''' <summary>
    ''' Returns LoadUnits of a general measure row, or -1 when the row doesn't exist. A value
    ''' SafeCInt can't convert, such as a null field, becomes 0.
    ''' </summary>
    Public Function GetGeneralMeasureLoadUnits(ByRef iMeasID As Short) As Short
        GetGeneralMeasureLoadUnits = -1

        Dim sSQL As String = "SELECT LoadUnits FROM GeneralMeasure WHERE ID =" & iMeasID
        Dim rsTemp As Recordset = WorkingDatabase.Execute(sSQL)

        If Not rsTemp.EOF Then
            GetGeneralMeasureLoadUnits = SafeCInt(rsTemp.Fields("LoadUnits"))
        End If
    End Function

    ''' <summary>
    ''' Finds the end use of a measure. General measures read it from their own GeneralMeasure row,
    ''' all other types from the MeasureType row of their type. A missing row gives -2 for a general
    ''' measure and -3 otherwise, so callers can tell which lookup failed.
    ''' </summary>
    Public Function GetEndUseID(ByRef iMeasureID As Short) As Short
        Dim sSQL As String
        Dim rsTemp As Recordset
        Dim fId As Single
        Dim MT As MeasureType

        ' The type has to be known before the source table for the end use can be chosen.
        MT = LookupMeasureType(iMeasureID)

        Select Case MT
            Case MeasureType.TYPE_GENERAL
                sSQL = "SELECT EndUseID FROM GeneralMeasure WHERE ID= " & iMeasureID
                rsTemp = WorkingDatabase.Execute(sSQL)
                If Not rsTemp.EOF Then
                    ' fId is a Single and the return type is Short, so the value passes through
                    ' implicit conversions.
                    fId = rsTemp.Fields("EndUseID").Value
                Else
                    fId = -2 'General measure ID undefined
                End If
                rsTemp.Close()
                rsTemp = Nothing
            Case Else
                sSQL = "SELECT EndUseID FROM MeasureType WHERE ID= " & MT
                rsTemp = WorkingDatabase.Execute(sSQL)
                If Not rsTemp.EOF Then
                    fId = rsTemp.Fields("EndUseID").Value
                Else
                    fId = -3 'Measure type ID undefined
                End If

                rsTemp.Close()
                rsTemp = Nothing

        End Select

        GetEndUseID = fId

    End Function

    ''' <summary>
    ''' Enables or disables buttons and combo boxes on the form. Only direct children in
    ''' Frm.Controls are visited, so controls inside group boxes or panels are left unchanged. On
    ''' Error Resume Next keeps the loop going past any control that raises an error.
    ''' </summary>
    Public Sub Able(ByRef Frm As System.Windows.Forms.Form, ByRef bAbleType As Boolean)

        On Error Resume Next

        Dim Ctl As Control
        For Each Ctl In Frm.Controls

            If TypeOf Ctl Is Button Or TypeOf Ctl Is ComboBox Then
                Ctl.Enabled = bAbleType
            End If

        Next

    End Sub

    ''' <summary>
    ''' Same pattern as Able, applied to PictureBox controls, with the same top-level-only scope.
    ''' </summary>
    Public Sub AblePictureBoxes(ByRef Frm As System.Windows.Forms.Form, ByRef bAbleType As Boolean)

        On Error Resume Next

        Dim Ctl As Control
        For Each Ctl In Frm.Controls

            If TypeOf Ctl Is PictureBox Then
                Ctl.Enabled = bAbleType
            End If

        Next

    End Sub

    ''' <summary>
    ''' Two uppercase hex digits for a byte: the high nibble is b \ 16 and the low nibble b Mod 16,
    ''' each mapped to 0-9 from code 48 or to A-F from code 65. Example: 171 gives 10 and 11, so AB.
    ''' </summary>
    Public Function Byte2Hex(ByRef b As Byte) As String
        Dim b1, b2 As Byte
        b1 = b \ 16
        b2 = b Mod 16
        Dim sTemp As String
        If b1 < 10 Then
            sTemp = Chr(48 + b1)
        Else
            sTemp = Chr(65 + b1 - 10)
        End If
        If b2 < 10 Then
            sTemp = sTemp & Chr(48 + b2)
        Else
            sTemp = sTemp & Chr(65 + b2 - 10)
        End If
        Byte2Hex = sTemp
    End Function


    ''' <summary>
    ''' Builds a new GUID as uppercase hex in 8-4-4-4-12 groups. The bytes are printed in the order
    ''' CoCreateGuid stores them, so in the first three groups the text can differ in byte order
    ''' from Guid.ToString for the same value.
    ''' </summary>
    Public Function MakeNewGUID() As String
        Dim guidBytes() As Byte
        ' ReDim guidBytes(16) creates 17 elements; element 0 is unused, and elements 1 to 16
        ' receive the GUID.
        ReDim guidBytes(16)
        Dim x As Integer
        Dim i As Short
        x = CoCreateGuid(guidBytes(1))
        MakeNewGUID = ""
        ' The groups are bytes 1-4, 5-6, 7-8, 9-10 and 11-16, joined by hyphens.
        For i = 1 To 4
            MakeNewGUID = MakeNewGUID & Byte2Hex(guidBytes(i))
        Next i
        MakeNewGUID = MakeNewGUID & "-"
        For i = 5 To 6
            MakeNewGUID = MakeNewGUID & Byte2Hex(guidBytes(i))
        Next i
        MakeNewGUID = MakeNewGUID & "-"
        For i = 7 To 8
            MakeNewGUID = MakeNewGUID & Byte2Hex(guidBytes(i))
        Next i
        MakeNewGUID = MakeNewGUID & "-"
        For i = 9 To 10
            MakeNewGUID = MakeNewGUID & Byte2Hex(guidBytes(i))
        Next i
        MakeNewGUID = MakeNewGUID & "-"
        For i = 11 To 16
            MakeNewGUID = MakeNewGUID & Byte2Hex(guidBytes(i))
        Next i

    End Function

    ''' <summary>
    ''' Caption for a submittal level; a value outside the four listed returns Nothing.
    ''' </summary>
    Function SubmitLevelName(ByVal iLevel As Short) As String

        Select Case iLevel
            Case SubmittalLevel.SUBMIT_NONE
                SubmitLevelName = ""
            Case SubmittalLevel.SUBMIT_APP
                SubmitLevelName = "Application"
            Case SubmittalLevel.SUBMIT_INSTALL
                SubmitLevelName = "Installation"
            Case SubmittalLevel.SUBMIT_1YEAR
                SubmitLevelName = "Operating"
        End Select

    End Function

    ''' <summary>
    ''' Day names numbered 1 = Sunday to 7 = Saturday, matching what Weekday returns with its
    ''' default first day. Anything else gives Invalid.
    ''' </summary>
    Public Function DayName(ByVal iDay As Short) As String
        Select Case iDay

            Case 1
                DayName = "Sunday"
            Case 2
                DayName = "Monday"
            Case 3
                DayName = "Tuesday"
            Case 4
                DayName = "Wednesday"
            Case 5
                DayName = "Thursday"
            Case 6
                DayName = "Friday"
            Case 7
                DayName = "Saturday"
            Case Else
                DayName = "Invalid"
        End Select
    End Function

    ''' <summary>
    ''' 0 means Existing; any other value means Proposed.
    ''' </summary>
    Function ExistOrProposed(ByVal i As Short) As String

        If i = 0 Then
            ExistOrProposed = "Existing"
        Else
            ExistOrProposed = "Proposed"
        End If

    End Function

    ''' <summary>
    ''' Takes a zero-based month index: 0 gives January and 11 gives December. The Select adds 1 to
    ''' compare against 1-12, and anything outside that range gives Invalid.
    ''' </summary>
    Public Function DMonthName(ByVal iDay As Short) As String
        Select Case iDay + 1

            Case 1
                DMonthName = "January"
            Case 2
                DMonthName = "February"
            Case 3
                DMonthName = "March"
            Case 4
                DMonthName = "April"
            Case 5
                DMonthName = "May"
            Case 6
                DMonthName = "June"
            Case 7
                DMonthName = "July"
            Case 8
                DMonthName = "August"
            Case 9
                DMonthName = "September"
            Case 10
                DMonthName = "October"
            Case 11
                DMonthName = "November"
            Case 12
                DMonthName = "December"
            Case Else
                DMonthName = "Invalid"
        End Select
    End Function

    ''' <summary>
    ''' Formats an hour of the day; with US culture, 13 gives 1:00 PM and 0 gives 12:00 AM. Values
    ''' outside 0-23 make the Date constructor throw.
    ''' </summary>
    Public Function HourToString(ByVal hr As Integer) As String
        Dim d As Date

        d = New Date(2000, 1, 1, hr, 0, 0)
        HourToString = Format(d, "h:mm tt")

    End Function

    ''' <summary>
    ''' Selects the first item whose display text equals sValue exactly, or clears the selection
    ''' when no item does.
    ''' </summary>
    Public Sub SelMatchingItem(ByRef ctrl As ComboBox, ByRef sValue As String)
        Dim i As Short
        ctrl.SelectedIndex = -1
        For i = 0 To ctrl.Items.Count - 1
            If VB6.GetItemString(ctrl, i) = sValue Then
                ctrl.SelectedIndex = i
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Uses reflection to find the form's public property called name. A property whose type
    ''' derives directly from a class named BaseControlArray counts as a control array; no such
    ''' property gives False.
    ''' </summary>
    Public Function IsControlArray(ByRef Frm As System.Windows.Forms.Form, ByRef name As String) As Boolean
        Dim bRtnStatus As Boolean
        Dim objPropInfo As PropertyInfo

        bRtnStatus = False
        objPropInfo = Frm.GetType.GetProperty(name)
        If Not objPropInfo Is Nothing Then
            Dim t As Type = objPropInfo.PropertyType
            If t.BaseType.Name = "BaseControlArray" Then
                bRtnStatus = True
            Else
                bRtnStatus = False
            End If

        End If

        IsControlArray = bRtnStatus
    End Function

    ''' <summary>
    ''' Empty means a combo box with no selection, an unchecked radio button or check box, or a text
    ''' box holding only spaces. Other control types are never reported empty.
    ''' </summary>
    Public Function IsControlEmpty(ByRef ctrl As Control) As Boolean
        Dim bRtnStatus As Boolean

        bRtnStatus = False
        If TypeOf ctrl Is ComboBox Then
            If CType(ctrl, ComboBox).SelectedIndex = -1 Then
                bRtnStatus = True
            End If
        ElseIf TypeOf ctrl Is RadioButton Then
            If CType(ctrl, RadioButton).Checked = False Then
                bRtnStatus = True
            End If
        ElseIf TypeOf ctrl Is TextBox Then
            If Trim(ctrl.Text) = "" Then
                bRtnStatus = True
            End If
        ElseIf TypeOf ctrl Is CheckBox Then
            If CType(ctrl, CheckBox).Checked = False Then
                bRtnStatus = True
            End If
        End If
        IsControlEmpty = bRtnStatus

    End Function

    ''' <summary>
    ''' Fills the standard header of a data-entry form: window caption and icon, centred title and
    ''' sheet ID, right-aligned project and sponsor names, and the submittal level. The form must
    ''' contain controls named fraHeader, lblFormTitle, lblSheetID, lblProjName, lblProjSponsor and
    ''' lblSubmitLevel, which are found through GetControlByName.
    ''' </summary>
    Public Sub SetFormHeader(ByVal f1 As System.Windows.Forms.Form, ByVal sTitle As String, ByVal sID As String)
        Dim topLabel As Label
        Dim fraHeader As GroupBox
        Dim RS As Recordset
        Dim RSS As Recordset
        Dim sProjName As String
        Dim sProgType As String

        ' The caption depends on the incentive program type: only type SPC gets the plain form,
        ' and any other type adds the partnership wording.
        sProgType = LookupStringField("Type", "IncentiveProgram", "ID=" & iDefaultIncentiveProgram)

        If sProgType = "SPC" Then
            f1.Text = "SPC2009" & " - " & sCurrentDatabaseFile
        Else
            f1.Text = "SPC2009" & " - " & "Energy Efficiency Partnership " & sCurrentDatabaseFile
        End If

        f1.Icon = frmStartScreen.DefInstance.Icon
        'Fix the title stuff
        fraHeader = GetControlByName(f1, "fraHeader")
        topLabel = GetControlByName(f1, "lblFormTitle")
        topLabel.Text = sTitle

        ' Centres the label in the header frame; a 600-wide frame and a 200-wide label give Left
        ' 200.
        topLabel.Left = (fraHeader.Width - topLabel.Width) / 2
        topLabel = GetControlByName(f1, "lblSheetID")
        topLabel.Text = sID

        topLabel.Left = (fraHeader.Width - topLabel.Width) / 2
        RS = WorkingDatabase.Execute("SELECT Name FROM Project")
        If CountRecords(RS) > 0 Then
            ' Only the first Project row is shown. Ampersands are doubled so the label displays
            ' them instead of treating them as mnemonic markers.
            sProjName = Replace(SafeCStr(RS.Fields("Name")), "&", "&&")
        Else
            sProjName = ""
        End If
        RS.Close()

        topLabel = GetControlByName(f1, "lblProjName")
        topLabel.Text = sProjName
        ' Right-aligns the label with a 4-pixel margin inside the header frame.
        topLabel.Left = fraHeader.Width - topLabel.Width - 4
        topLabel.Height = 13
        RSS = WorkingDatabase.Execute("SELECT Name FROM Sponsor")
        If CountRecords(RSS) > 0 Then
            ' The sponsor name follows the same first-row rule and ampersand doubling, reusing
            ' sProjName.
            sProjName = Replace(SafeCStr(RSS.Fields("Name")), "&", "&&")
        Else
            sProjName = ""
        End If
        RSS.Close()
        topLabel = GetControlByName(f1, "lblProjSponsor")
        topLabel.Text = sProjName
        topLabel.Left = fraHeader.Width - topLabel.Width - 4
        SetLabelCaption(f1, "lblSubmitLevel", SubmitLevelName(iSubmitLevel))

    End Sub

    ''' <summary>
    ''' Returns a comma-separated list of descriptions for the required controls on the form that
    ''' are visible, enabled and empty, in StepByStep ID order, or an empty string. The required
    ''' fields come from the StepByStep rows joined to the Forms row whose Name equals Frm.Name.
    ''' </summary>
    Public Function GetMissingFields(ByRef Frm As System.Windows.Forms.Form) As String
        Dim bVisible As Boolean
        bVisible = Frm.Visible

        Dim sSQL As String = "SELECT s.* FROM StepByStep s, Forms f WHERE s.FormID = f.ID AND "
        ' Doubles single quotes in the form name so the SQL literal stays intact.
        sSQL = sSQL & "f.Name = '" & Frm.Name.Replace("'", "''") & "' ORDER BY s.ID"

        Dim rsTemp As Recordset = WorkingDatabase.Execute(sSQL)
        Dim bIsRequired As Boolean
        Dim sReq As String = ""
        Dim sName As String
        Dim ctrl As Control
        Dim ctrlArr As VB6.BaseControlArray
        Dim j As Integer
        Dim bParentVis As Boolean
        Dim sTemp As String


        ' A hidden form reports every child as invisible, so it is shown minimized during the scan
        ' and its visibility is restored afterwards.
        If Not bVisible Then
            Frm.WindowState = FormWindowState.Minimized
            Frm.Visible = True
        End If
        Do While Not rsTemp.EOF
            sName = rsTemp.Fields("Name").Value
            bIsRequired = rsTemp.Fields("Required").Value
            If bIsRequired Then
                ' Control arrays are checked element by element, and ReplaceMultiIndex fills the
                ' element index into the description.
                If IsControlArray(Frm, sName) Then
                    ctrlArr = GetControlArrayByName(Frm, sName)
                    For j = ctrlArr.LBound To ctrlArr.UBound
                        ctrl = GetControlFromArray(ctrlArr, j)
                        ' A control counts only when its parent and the control itself are visible
                        ' and the control is enabled, so fields on hidden panels or disabled
                        ' fields are never reported.
                        bParentVis = ctrl.Parent.Visible And ctrl.Enabled And ctrl.Visible
                        If bParentVis Then
                            If IsControlEmpty(ctrl) Then
                                sTemp = rsTemp.Fields("Description").Value
                                sReq = sReq & "," & ReplaceMultiIndex(sTemp, j)
                            End If
                        End If
                    Next j
                Else
                    ctrl = GetControlByName(Frm, sName)
                    bParentVis = ctrl.Parent.Visible And ctrl.Enabled And ctrl.Visible
                    If bParentVis Then
                        If IsControlEmpty(ctrl) Then
                            sReq = sReq & "," & rsTemp.Fields("Description").Value
                        End If
                    End If
                End If
            End If

            rsTemp.MoveNext()
        Loop
        rsTemp.Close()

        Frm.Visible = bVisible

        If sReq <> "" Then
            ' Starting at position 2 drops the comma that every entry was prefixed with, and
            ' doubled ampersands become single again for display.
            sTemp = Mid(sReq, 2)               'Take the first comma out
            sTemp = Replace(sTemp, "&&", "&")
            GetMissingFields = sTemp

        Else
            GetMissingFields = ""
        End If

    End Function

    ''' <summary>
    ''' Asks the user about the missing required fields reported by GetMissingFields. Returns True
    ''' when nothing is missing or the user chooses Yes to continue, and False on No.
    ''' </summary>
    Public Function CheckRequired(ByRef Frm As System.Windows.Forms.Form) As Boolean
        Dim sTemp1 As String
        Dim sTemp2 As String
        Dim sTemp As String
        sTemp1 = "You have not filled in the following required fields:"
        sTemp2 = vbCrLf & "Would you like to continue anyway?"
        Dim iResult As MsgBoxResult
        sTemp = ""
        sTemp = GetMissingFields(Frm)

        If sTemp <> "" Then
            sTemp = vbCrLf & vbTab & Replace(sTemp, ",", vbCrLf & vbTab) 'Make each description start on a new line
            iResult = MsgBox(sTemp1 & sTemp & sTemp2, MsgBoxStyle.YesNo Or MsgBoxStyle.Critical, "SPC2009")
            If iResult = MsgBoxResult.Yes Then
                CheckRequired = True
            Else
                CheckRequired = False
            End If
        Else
            CheckRequired = True
        End If

    End Function

    ''' <summary>
    ''' Makes frmBack the owner of frmFront through SetWindowLong with GWL_HWNDPARENT; an owned
    ''' window stays above its owner and is minimized with it.
    ''' </summary>
    Public Sub SetWindowAbove(ByRef frmBack As System.Windows.Forms.Form, ByRef frmFront As System.Windows.Forms.Form)
        Dim hwndTop As IntPtr
        hwndTop = frmFront.Handle
        SetWindowLong(hwndTop.ToInt32, GWL_HWNDPARENT, frmBack.Handle.ToInt32)
    End Sub

    ''' <summary>
    ''' Disables the Close item of the form's system menu, which also disables the close button in
    ''' the title bar; passing 0 to GetSystemMenu returns the existing menu without resetting it.
    ''' </summary>
    Public Sub DisableCloseBox(ByRef Frm As System.Windows.Forms.Form)
        Dim iMenu As Integer
        iMenu = GetSystemMenu(Frm.Handle.ToInt32, 0)
        EnableMenuItem(iMenu, SC_CLOSE, MF_BYCOMMAND Or MF_DISABLED)
    End Sub

    ''' <summary>
    ''' Generates the report file, loads it into the submittal viewer and shows the viewer modally
    ''' over Frm. The viewer is shown again each time it closes with DialogResult.Ignore. Any other
    ''' result ends the loop and restores the cursor.
    ''' </summary>
    Public Sub ShowSubmittal(ByRef Frm As System.Windows.Forms.Form, ByRef sFile As String, ByRef iProjID As Short, Optional ByRef iAppState As ApplicationState = ApplicationState.APP_NEW)

        Frm.Cursor = Cursors.WaitCursor
        GenerateReport(sFile, iProjID, iAppState)
        frmSubmitViewer.DefInstance.ShowFile(sFile)

        Do While (frmSubmitViewer.DefInstance.ShowDialog(Frm) = System.Windows.Forms.DialogResult.Ignore)
        Loop
        Frm.Cursor = Cursors.Default

    End Sub

    ''' <summary>
    ''' Help file names indexed by the numeric value of Utility in HandleHelpButton, so their order
    ''' must follow the values of that enum.
    ''' </summary>
    Dim HelpFiles() As String = { _
                           "VELLALIX 5.0 Software Instructions.pdf", _
                           "VELLALIX 5.0 Software Instructions.pdf", _
                           "TELSANIX 4.0 Software Instructions.pdf", _
                           "BELRAVEL 4.0 Software Instructions.pdf"}

    ''' <summary>
    ''' Manual table: column 0 is the section title shown in lists, and column 1 is the file path
    ''' relative to sManualDir. ManualSectionToStrArr and getManualSection both use it, so the
    ''' titles in column 0 must be unique for the lookup.
    ''' </summary>
    Private Manual_09_JALNORIA(,) As Object = { _
        {"S1. NRR Program Overview and Policies", "JALNORIA\VELLALIX 1.0 NRR Policy.pdf"}, _
        {"S2. DR Program Overview and Policies", "JALNORIA\VELLALIX 2.0 DR Policy.pdf"}, _
        {"S3. Estimating Energy Savings", "JALNORIA\VELLALIX 3.0 Energy Savings.pdf"}, _
        {"S4. Forms and Instructions", "JALNORIA\VELLALIX 4.0 Forms Instructions.pdf"}, _
        {"S5. Software Instructions", "JALNORIA\VELLALIX 5.0 Software Instructions.pdf"}, _
        {"A. Sample NRR-DR Agreement", "JALNORIA\VELLALIX A Sample NRR-DR Agreement.pdf"}, _
        {"B. Table of Standard Fixture Wattages", "JALNORIA\VELLALIX B Standard Fixture Watts.pdf"}, _
        {"C. Minimum Equipment Efficiency Standards", "JALNORIA\VELLALIX C Min Equipment Efficiency.pdf"}, _
        {"D. Building Descriptions", "JALNORIA\VELLALIX D Building Descriptions.pdf"}, _
        {"E. Engineering Calculation Worksheet", "JALNORIA\VELLALIX E Engineering Calculation Worksheet.pdf"}, _
        {"F. First-Time Users Guide", "JALNORIA\VELLALIX F 1st Time User Guide.pdf"}, _
        {"G. Approved LED Lighting", "JALNORIA\VELLALIX G Approved LED Lighting.pdf"}, _
        {"Measurement and Verification", "JALNORIA\2009 M&V Procedures.pdf"}, _
        {"Index", "JALNORIA\VELLALIX Index.pdf"}, _
        {"Summary", "JALNORIA\VELLALIX Summary.pdf"}, _
        {"2009 NRR Application Forms", "JALNORIA\2009 JALNORIA app forms.pdf"}}

    ''' <summary>
    ''' Same two-column layout as Manual_09_JALNORIA.
    ''' </summary>
    Private Manual_09_BELRAVEL(,) As Object = { _
        {"S1. Program Overview and Policies", "BELRAVEL\BELRAVEL 1.0 SPC Policy.pdf"}, _
        {"S2. Estimating Energy Savings", "BELRAVEL\BELRAVEL 2.0 Energy Savings.pdf"}, _
        {"S3. Forms and Instructions", "BELRAVEL\BELRAVEL 3.0 Forms Instructions.pdf"}, _
        {"S4. Software Instructions", "BELRAVEL\BELRAVEL 4.0 Software Instructions.pdf"}, _
        {"A. Sample SPC Agreement", "BELRAVEL\BELRAVEL A Sample SPC Agreement.pdf"}, _
        {"B. Table of Standard Fixture Wattages", "BELRAVEL\BELRAVEL B Standard Fixture Watts.pdf"}, _
        {"C. Minimum Equipment Efficiency Standards", "BELRAVEL\BELRAVEL C Min Equipment Efficiency.pdf"}, _
        {"D. Building Descriptions", "BELRAVEL\BELRAVEL D Building Descriptions.pdf"}, _
        {"E. Engineering Calculation Worksheet", "BELRAVEL\BELRAVEL E Engineering Calculation Worksheet.pdf"}, _
        {"F. Itemized Measure Descriptions and Rates", "BELRAVEL\BELRAVEL F Itemized Measure Descriptions and Rates.pdf"}, _
        {"G. Measurement and Verification", "BELRAVEL\BELRAVEL G Measurement and Verification.pdf"}, _
        {"H. First-Time Users Guide", "BELRAVEL\BELRAVEL H 1st Time User Guide.pdf"}, _
        {"I. Approved LED Lighting", "BELRAVEL\BELRAVEL I Approved LED Lighting.pdf"}, _
        {"Index", "BELRAVEL\BELRAVEL Index.pdf"}, _
        {"2009 SPC Application Forms", "BELRAVEL\2009 Draravo app forms.pdf"}}

    ''' <summary>
    ''' Same two-column layout as Manual_09_JALNORIA.
    ''' </summary>
    Private Manual_09_ALMELOR(,) As Object = { _
        {"S1. Program Overview and Policies", "ALMELOR\TELSANIX 1.0 SPC Policy.pdf"}, _
        {"S2. Estimating Energy Savings", "ALMELOR\TELSANIX 2.0 Energy Savings.pdf"}, _
        {"S3. Forms and Instructions", "ALMELOR\TELSANIX 3.0 Forms Instructions.pdf"}, _
        {"S4. Software Instructions", "ALMELOR\TELSANIX 4.0 Software Instructions.pdf"}, _
        {"A. Sample SPC Agreement", "ALMELOR\TELSANIX A Sample SPC Agreement.pdf"}, _
        {"B. Table of Standard Fixture Wattages", "ALMELOR\TELSANIX B Standard Fixture Watts.pdf"}, _
        {"C. Minimum Equipment Efficiency Standards", "ALMELOR\TELSANIX C Min Equipment Efficiency.pdf"}, _
        {"D. Building Descriptions", "ALMELOR\TELSANIX D Building Descriptions.pdf"}, _
        {"E. Engineering Calculation Worksheet", "ALMELOR\TELSANIX E Engineering Calculation Worksheet.pdf"}, _
        {"F. First-Time Users Guide", "ALMELOR\TELSANIX F 1st Time User Guide.pdf"}, _
        {"G. Approved LED Lighting", "ALMELOR\TELSANIX G Approved LED Lighting.pdf"}, _
        {"Measurement and Verification", "ALMELOR\2009 M&V Procedures.pdf"}, _
        {"Index", "ALMELOR\TELSANIX Index.pdf"}, _
        {"2009 SPC Application Forms", "ALMELOR\2009 ALMELOR app forms.pdf"}}

    Public Sub HandleHelpButton(ByRef CurForm As Form, ByRef CurField As String)

        ' Opens the utility's general help file in the help viewer. The folder is the enum member
        ' name from ToString, and HelpFiles is indexed by the enum's numeric value, so both must
        ' line up with Utility. Like getManualSection, it saves the placement first and makes the
        ' calling form the viewer's owner.
        Dim sFile As String

        sFile = sManualDir & iDefaultUtility.ToString & "\" & HelpFiles(iDefaultUtility)

        SavePosition(CurForm, False)
        frmHelpViewer.DefInstance.LoadFile(sFile)
        frmHelpViewer.DefInstance.Show()

        SetWindowAbove(CurForm, frmHelpViewer.DefInstance)

    End Sub

    ''' <summary>
    ''' Confirms an exit while a form is closing. On OK it calls GotoMainPage, then closes the start
    ''' screen and returns True only if bModified is False afterwards. Cancel, or bModified still
    ''' True, returns False.
    ''' </summary>
    Public Function HandleQueryUnload(ByVal CurForm As System.Windows.Forms.Form) As Boolean

        HandleQueryUnload = True


        Dim iResult As MsgBoxResult

        ' Saves the placement before the message box so that a later PositionForm restores this
        ' window.
        SavePosition(CurForm, False)

        iResult = MsgBox("Are you sure you wish to exit?", _
                        MsgBoxStyle.OkCancel Or MsgBoxStyle.Question, "SPC2009")

        If iResult = MsgBoxResult.Ok Then

            GotoMainPage(CurForm)

            If Not bModified Then
                frmStartScreen.DefInstance.Close()
            Else
                HandleQueryUnload = False
            End If

        Else

            HandleQueryUnload = False

        End If

    End Function
    '-----Handle Center----

    Public Sub PositionForm(ByRef Frm As System.Windows.Forms.Form, ByRef bPrompt As Boolean)

        ' Places a form using the state SavePosition stored. Prompts are centred on the stored
        ' prompt centre. Other forms get the saved main placement, or are centred on the primary
        ' screen's working area when showCmd is -1, which marks no saved placement. Minimized
        ' forms are left where they are.
        If Frm.WindowState = FormWindowState.Minimized Then Exit Sub

        If bPrompt Then
            ' Left is the centre minus half the width; a centre of 500 and a width of 300 give
            ' Left 350.
            Frm.Left = (iPromptCenterX - (Frm.Width / 2))
            Frm.Top = iPromptCenterY - (Frm.Height / 2)
        Else
            If iMainPlacement.showCmd <> -1 Then
                GlobalVars.SetWindowPlacement(Frm.Handle, iMainPlacement)
            Else
                Frm.SetDesktopLocation((Screen.PrimaryScreen.WorkingArea.Width - Frm.Width) / 2, _
                                        (Screen.PrimaryScreen.WorkingArea.Height - Frm.Height) / 2)

            End If
        End If

    End Sub

    ''' <summary>
    ''' Stores a position for PositionForm: prompts save only their centre point, other forms the
    ''' full window placement in iMainPlacement. Minimized forms are skipped so their coordinates
    ''' never overwrite the stored values.
    ''' </summary>
    Public Sub SavePosition(ByRef Frm As System.Windows.Forms.Form, ByRef bPrompt As Boolean)

        If Frm.WindowState = FormWindowState.Minimized Then Exit Sub
        If bPrompt Then
            ' The centre is the left edge plus half the width, the inverse of the formula in
            ' PositionForm.
            iPromptCenterX = Frm.Left + (Frm.Width / 2)
            iPromptCenterY = Frm.Top + (Frm.Height / 2)
        Else
            GlobalVars.GetWindowPlacement(Frm.Handle, iMainPlacement)
        End If

    End Sub
    '-----TB only----
    '-----------------------------------------------

    Public Sub TBIntegerOnly(ByRef sCurVal As String, ByRef KeyAscii As Short)
        ' Key filter for integer text; a key is rejected by setting KeyAscii to 0. Backspace
        ' passes. A digit passes unless converting the current text plus the digit leaves an error
        ' in Err. Every other character, including a minus sign, is rejected.
        On Error Resume Next
        Dim l As Long

        If KeyAscii = 8 Then
            'Allow Backspace
            Exit Sub
        End If
        If IsNumeric(Chr(KeyAscii)) Then
            l = SafeCLng(sCurVal & Chr(KeyAscii))
            If Err.Number > 0 Then
                KeyAscii = 0
            End If
        Else
            KeyAscii = 0
        End If

    End Sub

    ''' <summary>
    ''' Key filter for times such as 20:00: digits and the colon pass only while the text has at
    ''' most four characters, so the fifth character is the last one accepted; backspace always
    ''' passes. Where the colon goes is left to Time2Float when the text is parsed.
    ''' </summary>
    Public Sub TBTimeOnly(ByRef sCurVal As String, ByRef KeyAscii As Short)
        On Error Resume Next

        If KeyAscii = 8 Then
            'Allow Backspace
            Exit Sub
        End If
        If IsNumeric(Chr(KeyAscii)) Or KeyAscii = Asc(":") Then
            If Len(sCurVal) > 4 Then    '20:00
                KeyAscii = 0
            End If
        Else
            KeyAscii = 0
        End If

    End Sub
    ''' <summary>
    ''' Key filter for decimal text: the candidate text, the current text plus the new key, must
    ''' convert through SafeCDbl without leaving an error in Err. A lone dot is let through so that
    ''' a number such as .5 can be started, and backspace always passes.
    ''' </summary>
    Public Sub TBDoubleOnly(ByRef sCurVal As String, ByRef KeyAscii As Short)
        On Error Resume Next
        Dim f As Double

        If KeyAscii = 8 Then
            'Allow Backspace
            Exit Sub
        End If
        If (sCurVal & Chr(KeyAscii)) = "." Then
            Exit Sub
        End If
        f = SafeCDbl(sCurVal & Chr(KeyAscii))
        If Err.Number > 0 Then
            KeyAscii = 0
        End If

    End Sub
    '-----the following functions <TextBox_Enter>, <TextBox_Integer> and <TextBox_Double> select all text on entry and restrict key input.


    Public Sub TextBox_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Handler for Enter events; selecting all the text lets typing replace it.
        SetSelected(CType(sender, TextBox))
    End Sub

    Public Sub TextBox_Integer(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs)

        ' KeyPress adapter: the filter works on a copy of the key code, and a zero result marks
        ' the event handled so the key never reaches the box.
        Dim KeyAscii As Short = Asc(eventArgs.KeyChar)
        Dim sText As String = CType(eventSender, TextBox).Text
        TBIntegerOnly(sText, KeyAscii)
        If KeyAscii = 0 Then
            eventArgs.Handled = True
        End If

    End Sub

    Public Sub TextBox_Double(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs)

        ' Same adapter for decimal input, using TBDoubleOnly.
        Dim KeyAscii As Short = Asc(eventArgs.KeyChar)
        Dim sText As String = CType(eventSender, TextBox).Text
        TBDoubleOnly(sText, KeyAscii)
        If KeyAscii = 0 Then
            eventArgs.Handled = True
        End If

    End Sub

    ''' <summary>
    ''' Converts an efficiency to COP. EER is divided by 3.413, SEER is first scaled by 0.9, and
    ''' kW/ton uses 12 / (3.413 x kW/ton). Examples: EER 10 gives 2.93, SEER 13 about 3.43, and 0.6
    ''' kW/ton about 5.86. A kW/ton of zero or less returns 0 instead of dividing, and an unlisted
    ''' unit returns 0.
    ''' </summary>
    Public Function Convert2COP(ByVal fEff As Double, ByVal effType As EfficiencyUnits) As Double

        Select Case effType
            Case EfficiencyUnits.COP
                Convert2COP = fEff
            Case EfficiencyUnits.EER
                '1 COP = 3.413 EER
                Convert2COP = fEff / 3.413
            Case EfficiencyUnits.SEER
                '1 COP = 3.413 * .9 SEER
                Convert2COP = fEff * 0.9 / 3.413
            Case EfficiencyUnits.KW_PER_TON
                '1 COP = 12/(3.413 * kW/ton
                ' (12000 Btu/ton-hr) / (3413 Btu/hr/W * 1000W/kW) * 
                '   * (km/ton / (BTU/hr/W ratio)) =  Coeff of Perf
                If fEff > 0.0# Then
                    Convert2COP = 12.0 / (3.413 * fEff)
                Else
                    Convert2COP = 0
                End If
        End Select

    End Function

    ''' <summary>
    ''' Inverse of Convert2COP. The kW/ton formula is its own inverse, so 12 / (3.413 x value) works
    ''' in both directions; COP 5.86 gives back about 0.6. Zero or negative input returns 0.
    ''' </summary>
    Public Function ConvertFromCOP(ByVal fEff As Double, ByVal effType As EfficiencyUnits) As Double

        Select Case effType
            Case EfficiencyUnits.COP
                ConvertFromCOP = fEff
            Case EfficiencyUnits.EER
                '1 COP = 3.413 EER
                ConvertFromCOP = fEff * 3.413
            Case EfficiencyUnits.SEER
                '1 COP = 3.413 * .9 SEER
                '        SEER = (fEff * 3.413)/.9
                ConvertFromCOP = fEff * 3.413 / 0.9
            Case EfficiencyUnits.KW_PER_TON
                '1 COP = 12/(3.413 * kW/ton
                ' (12000 Btu/ton-hr) /  (3413 Btu/hr/W * 1000W/kW) *
                '   * (km/ton / BTU/hr/W ratio)= Coeff of Perf
                '   ' (km/ton / BTU/hr/W ratio) = (12/(3.413 * CoP)
                If fEff > 0.0# Then
                    ConvertFromCOP = 12.0 / (3.413 * fEff)
                Else
                    ConvertFromCOP = 0
                End If
        End Select

    End Function

    ''' <summary>
    ''' Converts between any two units by going through COP; identical units pass through unchanged.
    ''' Example: EER 10 to kW/ton gives a COP of 10 / 3.413, then 12 / 10 = 1.2.
    ''' </summary>
    Public Function ConvertEff(ByVal fEff As Double, ByVal fromType As EfficiencyUnits, ByVal toType As EfficiencyUnits) As Double

        Dim fCop As Double = 0.0#

        If fromType = toType Then
            ConvertEff = fEff
        Else
            fCop = Convert2COP(fEff, fromType)
            ConvertEff = ConvertFromCOP(fCop, toType)
        End If

    End Function


    ''' <summary>
    ''' Formats decimal hours as H:MM and truncates partial minutes: 5.75 gives 5:45 and 8.999 gives
    ''' 8:59. Negative input gives 0:00, so the -1 error value of Time2Float shows as 0:00.
    ''' </summary>
    Public Function Float2Time(ByVal dTime As Double) As String
        Dim iHour As Short
        Dim iMin As Short

        If dTime < 0 Then
            iHour = 0
            iMin = 0
        Else
            iHour = Int(dTime)
            iMin = Int((dTime - iHour) * 60)
        End If
        Float2Time = iHour & ":" & VB6.Format(iMin, "00")

    End Function

    ''' <summary>
    ''' Parses H:MM or HMM text into decimal hours. With a colon, the hour is the part before it and
    ''' the minutes are the next two characters. Without one, values of 100 or more are split into
    ''' hundreds and remainder, and smaller values give 0. So 530 gives 5.5, and 7:5 gives 7.0833.
    ''' Hours outside 0-24, minutes outside 0-60, or a total over 24 return -1, which makes 24:00
    ''' the latest accepted time.
    ''' </summary>
    Public Function Time2Float(ByRef sTime As String) As Double
        Dim i As Short
        Dim iHour As Short
        Dim iMin As Short

        iHour = 0 : iMin = 0
        i = InStr(sTime, ":")
        If i = 0 Then
            'If the user entered 530, convert it to 5.5
            If SafeCInt(sTime) >= 100 Then
                iHour = SafeCInt(sTime) \ 100
                iMin = SafeCInt(sTime) Mod 100
            End If
        Else

            iHour = SafeCInt(Mid(sTime, 1, i - 1))
            ' A trailing colon, as in 7:, means zero minutes.
            If i < Len(sTime) Then
                iMin = SafeCInt(Mid(sTime, i + 1, 2))
            Else
                iMin = 0
            End If
        End If

        If iHour < 0 Or iHour > 24 Or iMin < 0 Or iMin > 60 Then
            Time2Float = -1
        Else
            Time2Float = iHour + SafeCDbl(iMin) / 60
        End If

        ' Catches values such as 24:30 that pass the separate hour and minute checks.
        If Time2Float > 24 Then
            Time2Float = -1
        End If

    End Function

    ''' <summary>
    ''' Converts a value, or the value of an ADODB field, to Integer and returns 0 when the
    ''' conversion raises an error, for example for a null field or non-numeric text. CInt rounds
    ''' halves to even, so 2.5 gives 2.
    ''' </summary>
    Public Function SafeCInt(ByRef InputVal As Object) As Integer
        On Error Resume Next
        If TypeOf InputVal Is Field Then
            ' The Field object is unwrapped first so the conversion sees the stored value rather
            ' than the object.
            SafeCInt = CInt(CType(InputVal, ADODB.Field).Value)
        Else
            SafeCInt = CInt(InputVal)
        End If

        If Err.Number <> 0 Then
            SafeCInt = 0
        Else
            Return SafeCInt
        End If

    End Function

    ''' <summary>
    ''' Same pattern as SafeCInt, for Long. Non-field values go through CStr first, so both numbers
    ''' and numeric text convert, and failures give 0.
    ''' </summary>
    Public Function SafeCLng(ByRef InputVal As Object) As Long

        On Error Resume Next
        If TypeOf InputVal Is Field Then
            SafeCLng = CLng(CType(InputVal, ADODB.Field).Value)
        Else
            SafeCLng = CLng(CStr(InputVal))
        End If
        If Err.Number <> 0 Then
            SafeCLng = 0
        End If

    End Function

    ''' <summary>
    ''' Same pattern, for Double; failures, including a null field, give 0.
    ''' </summary>
    Public Function SafeCDbl(ByRef InputVal As Object) As Double

        On Error Resume Next
        If TypeOf InputVal Is Field Then
            SafeCDbl = CDbl(CType(InputVal, ADODB.Field).Value)
        Else
            SafeCDbl = CDbl(InputVal)
        End If
        If Err.Number <> 0 Then
            SafeCDbl = 0
        End If

    End Function

    ''' <summary>
    ''' Same pattern, for String; a failed conversion, such as of a null field value, gives the
    ''' empty string.
    ''' </summary>
    Public Function SafeCStr(ByRef InputVal As Object) As String

        On Error Resume Next
        If TypeOf InputVal Is Field Then
            SafeCStr = CType(InputVal, ADODB.Field).Value
        Else
            SafeCStr = CStr(InputVal)
        End If
        If Err.Number <> 0 Then
            SafeCStr = ""
        End If

    End Function

    ''' <summary>
    ''' Limits: 24 hours per day, 7 days per week, 52 weeks per year, 8760 hours per year. A value
    ''' over its limit is replaced in InputVal by the limit, and the function shows the message and
    ''' returns False; for example, HOURPERDAY with 30 sets InputVal to 24. A value exactly at the
    ''' limit returns True. A value that doesn't convert to Integer also returns False.
    ''' </summary>
    Public Function SafeMaxDateTime(ByVal Type As DateTimeType, ByRef InputVal As Object) As Boolean        ' this function will verify errors and assign the maximum limit to a value when the inputed values are over the maximum limit
        Dim errdesc As String
        Dim iValue As Integer

        On Error Resume Next
        If TypeOf InputVal Is Field Then
            iValue = CType(InputVal, ADODB.Field).Value
        Else
            iValue = InputVal
        End If

        SafeMaxDateTime = True
        If Err.Number = 0 Then
            Select Case Type
                Case DateTimeType.HOURPERDAY
                    If iValue > 24 Then
                        errdesc = "Invalid input, number of Hours/Day can't be greater than 24"
                        ' InputVal is ByRef, so the caller's variable receives the limit.
                        InputVal = 24
                        SafeMaxDateTime = False
                    End If
                Case DateTimeType.DAYPERWEEK
                    If iValue > 7 Then
                        errdesc = "Invalid input, number of Day/Week can't be greater than 7"
                        InputVal = 7
                        SafeMaxDateTime = False
                    End If
                Case DateTimeType.HOURPERYEAR
                    If iValue > 8760 Then
                        errdesc = "Invalid input, number of Hour/Year can't be greater than 8760"
                        InputVal = 8760
                        SafeMaxDateTime = False
                    End If
                Case DateTimeType.WEEKPERYEAR
                    If iValue > 52 Then
                        errdesc = "Invalid input, number of Week/Year can't be greater than 52"
                        InputVal = 52
                        SafeMaxDateTime = False
                    End If
            End Select
        Else
            SafeMaxDateTime = False
        End If

        If SafeMaxDateTime = False Then
            MsgBox(errdesc, vbExclamation + MsgBoxStyle.OkOnly, "SPC2009")
        End If

    End Function


    ''' <summary>
    ''' Returns the text of a value or field, with a single space in place of empty text or a failed
    ''' conversion, so the result is never empty.
    ''' </summary>
    Public Function NonEmptyString(ByRef InputVal As Object) As String
        Dim TempVal As String

        On Error Resume Next


        If TypeOf InputVal Is Field Then
            TempVal = CType(InputVal, ADODB.Field).Value
        Else
            TempVal = CStr(InputVal)
        End If

        If Err.Number = 0 Then
            NonEmptyString = TempVal
            If Len(TempVal) = 0 Then
                NonEmptyString = " "
            Else
                NonEmptyString = TempVal
            End If

        Else
            NonEmptyString = " "
        End If
    End Function

    ''' <summary>
    ''' Returns the text unless it is numerically zero, in which case the result is empty; 0 and
    ''' 0.00 give empty, while 12 gives 12. A failed conversion also gives the empty string.
    ''' </summary>
    Public Function NonZeroString(ByRef InputVal As Object) As String
        Dim TempVal As String

        On Error Resume Next
        If TypeOf InputVal Is Field Then
            TempVal = CType(InputVal, ADODB.Field).Value
        Else
            TempVal = CStr(InputVal)
        End If
        If Err.Number = 0 Then
            NonZeroString = TempVal
            If CDbl(TempVal) = 0 Then
                NonZeroString = ""
            Else
                NonZeroString = TempVal
            End If
        Else
            NonZeroString = ""
        End If
    End Function

    ''' <summary>
    ''' Sets the baseline and proposed hour, kW, kWh and therm results to zero; the argument is
    ''' ByRef, so the caller's value is reset.
    ''' </summary>
    Public Sub ClearCalcResults(ByRef SavingsRes As CalcResults.CALC_RESULTS)
        SavingsRes.dBaselineHourFL = 0
        SavingsRes.dBaselineHourMod = 0
        SavingsRes.dBaselineKW = 0
        SavingsRes.dBaselineKWH = 0
        SavingsRes.dBaselineTherms = 0
        SavingsRes.dProposedHourFL = 0
        SavingsRes.dProposedHourMod = 0
        SavingsRes.dProposedKW = 0
        SavingsRes.dProposedKWH = 0
        SavingsRes.dProposedTherms = 0
    End Sub

    ''' <summary>
    ''' Number of form sheets for a measure type. Air compressor measures need 4 before 2004 and 8
    ''' from 2004 on. Any type not listed returns 0.
    ''' </summary>
    Function SheetsPerMeasure(ByVal MeasType As GlobalVars.MeasureType, Optional ByRef iCalcMethod As GlobalVars.CalcMethod = GlobalVars.CalcMethod.METHOD_MEASURED_SAVINGS) As Short

        Select Case MeasType
            Case MeasureType.TYPE_GENERAL
                SheetsPerMeasure = 3
            Case MeasureType.TYPE_LIGHTING
                SheetsPerMeasure = 4
            Case MeasureType.TYPE_LIGHTING_CONTROL
                SheetsPerMeasure = 3
            Case MeasureType.TYPE_HVAC
                SheetsPerMeasure = 3
            Case MeasureType.TYPE_VSD
                SheetsPerMeasure = 4
            Case MeasureType.TYPE_BOILER
                SheetsPerMeasure = 3
            Case MeasureType.TYPE_PVSD
                SheetsPerMeasure = 3
            Case MeasureType.TYPE_INJ_MOLD
                SheetsPerMeasure = 3
            Case MeasureType.TYPE_MOTOR
                SheetsPerMeasure = 4
            Case MeasureType.TYPE_AIR_COMP
                If iProjectYear < 2004 Then
                    SheetsPerMeasure = 4
                Else
                    SheetsPerMeasure = 8
                End If
            Case MeasureType.TYPE_ECONO_CYCLE
                SheetsPerMeasure = 3
            Case MeasureType.TYPE_DAIRY_PUMP
                SheetsPerMeasure = 3
            Case MeasureType.TYPE_COOLROOF
                SheetsPerMeasure = 2
            Case MeasureType.TYPE_WET_CLEANING
                SheetsPerMeasure = 2
            Case MeasureType.TYPE_CHILLER_VSD
                SheetsPerMeasure = 3
            Case MeasureType.TYPE_DEMAND_CONTROL_VENT
                SheetsPerMeasure = 2
            Case MeasureType.TYPE_GARAGE_CO_SENSOR
                SheetsPerMeasure = 2
            Case MeasureType.TYPE_PULSE_COOLING
                SheetsPerMeasure = 3
            Case MeasureType.TYPE_DRIP_IRRIGATION
                SheetsPerMeasure = 3
            Case MeasureType.TYPE_PUMP_OFF_CONTROL
                SheetsPerMeasure = 2
            Case MeasureType.TYPE_WASTEWATER_RETRO
                SheetsPerMeasure = 3
            Case MeasureType.TYPE_THERMAL_OXIDIZER
                SheetsPerMeasure = 5
            Case MeasureType.TYPE_PROCESS_CHILLER
                SheetsPerMeasure = 2
            Case MeasureType.TYPE_REFRIGERATED_TANK
                SheetsPerMeasure = 4
            Case MeasureType.TYPE_COOLING_TOWER_VSD
                SheetsPerMeasure = 4
            Case MeasureType.TYPE_RAPID_CLOSE_DOORS
                SheetsPerMeasure = 5
            Case MeasureType.TYPE_BELRAVEL_PEAK_LIGHTING
                SheetsPerMeasure = 4
            Case MeasureType.TYPE_STEAM_TRAP
                SheetsPerMeasure = 3
            Case MeasureType.TYPE_LOW_SHGC_WINDOWS
                SheetsPerMeasure = 3
            Case MeasureType.TYPE_PUMPING_SYSTEM
                SheetsPerMeasure = 9
            Case MeasureType.TYPE_INT_BALLAST_CMH_LAMP
                SheetsPerMeasure = 1
            Case MeasureType.TYPE_RETRO_T5_LIGHTING
                SheetsPerMeasure = 1
            Case MeasureType.TYPE_ECM_CONDENSOR_FAN
                SheetsPerMeasure = 1
            Case MeasureType.TYPE_HIGH_EFF_POOL_HEATER
                SheetsPerMeasure = 1
            Case MeasureType.TYPE_COMMERCIAL_LAUNDRY
                SheetsPerMeasure = 1
            Case MeasureType.TYPE_FAN_SYSTEM
                SheetsPerMeasure = 9
        End Select


    End Function

    ''' <summary>
    ''' Maps display text back to a method ID. Estimation Software text must carry the suffix
    ''' CalcMethodID2Name currently produces: (NRR-DR) for JALNORIA and (SPC) otherwise. Early
    ''' Retirement also maps to measured savings. Anything not recognised, including the Engineering
    ''' Calculations text, returns METHOD_GENERAL.
    ''' </summary>
    Public Function CalcMethodName2ID(ByVal sCalcMethod As String) As CalcMethod
        Dim sUtility As String

        If iDefaultUtility = Utility.JALNORIA Then
            sUtility = "(NRR-DR)"
        Else
            sUtility = "(SPC)"
        End If


        If sCalcMethod = "Reference Tables" Then
            CalcMethodName2ID = CalcMethod.METHOD_CALC_SAVINGS
        ElseIf sCalcMethod = "Estimation Software " & sUtility Then
            CalcMethodName2ID = CalcMethod.METHOD_MEASURED_SAVINGS
        ElseIf sCalcMethod = "Early Retirement" Then
            CalcMethodName2ID = CalcMethod.METHOD_MEASURED_SAVINGS
        ElseIf sCalcMethod = "Itemized (Express Efficiency)" Then
            CalcMethodName2ID = CalcMethod.METHOD_PRESCRIBED
        Else
            CalcMethodName2ID = CalcMethod.METHOD_GENERAL
        End If

    End Function

    ''' <summary>
    ''' Display text for a method ID. The suffix depends on iDefaultUtility, so names built under
    ''' one utility must be regenerated after the utility changes. Unknown IDs give the empty
    ''' string.
    ''' </summary>
    Public Function CalcMethodID2Name(ByVal iCalcMethod As CalcMethod) As String

        Dim sUtility As String

        If iDefaultUtility = Utility.JALNORIA Then
            sUtility = "(NRR-DR)"
        Else
            sUtility = "(SPC)"
        End If

        If iCalcMethod = CalcMethod.METHOD_CALC_SAVINGS Then
            CalcMethodID2Name = "Reference Tables"
        ElseIf iCalcMethod = CalcMethod.METHOD_MEASURED_SAVINGS Then
            CalcMethodID2Name = "Estimation Software " & sUtility
        ElseIf iCalcMethod = CalcMethod.METHOD_GENERAL Then
            CalcMethodID2Name = "Engineering Calculations " & sUtility
        ElseIf iCalcMethod = CalcMethod.METHOD_PRESCRIBED Then
            CalcMethodID2Name = "Itemized (Express Efficiency)"
        Else
            CalcMethodID2Name = ""
        End If

    End Function

    ''' <summary>
    ''' Title of the current program. JALNORIA gets the demand response title and program type SPC
    ''' the standard contract title, each followed by the project year. Other programs use their own
    ''' name, and a COMMUNITY program also shows its category when it differs from the name;
    ''' category Towns with name North gives Energy Efficiency Program - Towns - North.
    ''' </summary>
    Public Function CurrentProgramName() As String

        If iDefaultUtility = Utility.JALNORIA Then
            CurrentProgramName = "Nonresidential Retrofit - Demand Response " & iProjectYear
        Else
            Dim programType As String
            programType = LookupStringField("Type", "IncentiveProgram", "ID=" & iDefaultIncentiveProgram)
            If programType = "SPC" Then
                CurrentProgramName = "Standard Performance Contract Program " & iProjectYear
            Else
                Dim sProgName As String
                Dim sSep As String
                Dim sCategory As String

                sProgName = LookupStringField("Name", "IncentiveProgram", "ID=" & iDefaultIncentiveProgram)

                sSep = " - "
                If programType = "COMMUNITY" Then
                    sCategory = LookupStringField("Category", "IncentiveProgram", "ID=" & iDefaultIncentiveProgram)
                    ' String.Compare with True ignores case, so a category that equals the name
                    ' apart from case adds nothing.
                    If String.Compare(sProgName, sCategory, True) <> 0 Then
                        sSep = " - " & sCategory & " - "
                    End If
                End If
                ' There is no special case for other programs
                CurrentProgramName = "Energy Efficiency Program" & sSep & sProgName
            End If
        End If
    End Function

    ''' <summary>
    ''' Returns fixed HTML text, with bold and line-break markup, for the submittal mailing block.
    ''' </summary>
    Public Function ProgramSubmittalAddress() As String
        ProgramSubmittalAddress = "<b>Example Power Company<br> Business Incentives and Services<br> P.O. Box 100<br> Springfield, CA 90000<br> Fax: 555-010-0100<br><br> Questions? 555-010-0199</b>"
    End Function

    ''' <summary>
    ''' Fills the combo box with state abbreviations in the order the States query returns them; the
    ''' query has no ORDER BY.
    ''' </summary>
    Public Sub LoadStateList(ByRef ctrl As ComboBox)


        Dim RS As Recordset
        ctrl.Items.Clear()

        RS = WorkingDatabase.Execute("SELECT * FROM States")

        While Not RS.EOF
            ctrl.Items.Add(RS.Fields("Abbreviation").Value)
            RS.MoveNext()
        End While
    End Sub

    ''' <summary>
    ''' The first three entries are shared by all utilities, so their indexes are the same with or
    ''' without the BELRAVEL-only fourth entry.
    ''' </summary>
    Public Sub LoadPayeeList(ByRef ctrl As ComboBox)
        ctrl.Items.Clear()
        ' Only BELRAVEL offers "Credit Customer Account".
        If iDefaultUtility = Utility.BELRAVEL Then
            ctrl.Items.Add("Sponsor")
            ctrl.Items.Add("Customer")
            ctrl.Items.Add("Third Party")
            ctrl.Items.Add("Credit Customer Account")

        Else
            ctrl.Items.Add("Sponsor")
            ctrl.Items.Add("Customer")
            ctrl.Items.Add("Third Party")

        End If

    End Sub

    ''' <summary>
    ''' Weather zone names in ID order, so an item's index is its position in that order.
    ''' </summary>
    Public Sub LoadWeatherList(ByRef ctrl As ComboBox)

        Dim RS As Recordset
        ctrl.Items.Clear()

        RS = WorkingDatabase.Execute("SELECT * FROM WeatherZone ORDER BY ID")

        While Not RS.EOF
            ctrl.Items.Add(RS.Fields("Name").Value)
            RS.MoveNext()
        End While

    End Sub

    'Load the types of buildings
    Public Sub LoadBuildingTypeList(ByRef ctrl As ComboBox)

        ' Lists building definitions in ID order. Those whose BldgType is the Custom building type
        ' get a (Custom) suffix. New Building (Custom) is always last, at the index equal to the
        ' row count.
        Dim RS As Recordset

        Dim sCol As String
        Dim sTable As String
        Dim sCrit As String
        Dim iBldgTypeID As Short
        sCol = "ID"
        sTable = "BuildingType"
        sCrit = "Name='Custom'"
        ' -1 is the fallback when there is no Custom type, so then no row gets the suffix.
        iBldgTypeID = LookupIntegerField(sCol, sTable, sCrit, -1)

        ctrl.Items.Clear()

        RS = WorkingDatabase.Execute("SELECT * FROM BuildingDef ORDER BY ID")

        While Not RS.EOF
            If RS.Fields("BldgType").Value = iBldgTypeID Then
                ctrl.Items.Add(RS.Fields("Name").Value & " (Custom)")
            Else
                ctrl.Items.Add(RS.Fields("Name").Value)
            End If

            RS.MoveNext()
        End While
        ctrl.Items.Add("New Building (Custom)")

    End Sub

    Public Sub LoadBuildingTypeListCS(ByRef ctrl As ComboBox, ByRef mtype As MeasureType)
        'not used
        Dim RS As Recordset

        ctrl.Items.Clear()

        RS = WorkingDatabase.Execute("SELECT * FROM BuildingTypeCS ORDER BY ID")

        While Not RS.EOF

            ' Lists the rows whose MeasureType text contains the type number as a substring.
            If InStr(RS.Fields("MeasureType").Value, mtype) Then
                ctrl.Items.Add(RS.Fields("Name").Value)
            End If
            RS.MoveNext()
        End While

    End Sub

    Public Sub LoadLightingTypesCS(ByRef ctrl As ComboBox)
        Dim RS As Recordset
        ctrl.Items.Clear()
        RS = WorkingDatabase.Execute("SELECT * FROM LightingTableCS ORDER BY ID")
        While Not RS.EOF
            ctrl.Items.Add(RS.Fields("Description").Value)
            RS.MoveNext()
        End While

    End Sub

    Public Sub LoadHVACTypesCS(ByRef ctrl As ComboBox)

        Dim RS As Recordset
        ctrl.Items.Clear()
        RS = WorkingDatabase.Execute("SELECT * FROM HVACDescriptionCS ORDER BY ID")
        While Not RS.EOF
            ctrl.Items.Add(RS.Fields("Description").Value)
            RS.MoveNext()
        End While

    End Sub

    Public Sub LoadVSDTypesCS(ByRef ctrl As ComboBox)

        Dim RS As Recordset
        ctrl.Items.Clear()

        RS = WorkingDatabase.Execute("SELECT * FROM VSDDescriptionCS ORDER BY ID")

        While Not RS.EOF
            ctrl.Items.Add(RS.Fields("Description").Value)
            RS.MoveNext()
        End While

    End Sub

    ''' <summary>
    ''' Lists the descriptions from sTable whose column for the building type is positive; the
    ''' column name is a letter, with 1 giving A and 2 giving B. Under On Error Resume Next, a
    ''' failed query leaves RS as Nothing and the list empty.
    ''' </summary>
    Public Sub LoadTypesCS(ByRef sTable As String, ByRef ctrl As ComboBox, ByRef iBldgType As Short)

        Dim sSQL As String
        Dim RS As Recordset

        ' Chr(iBldgType + 64) turns 1 into A because code 65 is A.
        Dim BldgCol As String = Chr(iBldgType + 64)
        ctrl.Items.Clear()
        On Error Resume Next

        sSQL = "SELECT * FROM " & sTable & " WHERE " & BldgCol & " > 0 ORDER BY ID"

        RS = WorkingDatabase.Execute(sSQL)
        If Not RS Is Nothing Then
            While Not RS.EOF
                ctrl.Items.Add(RS.Fields("Description").Value)
                RS.MoveNext()
            End While
        End If

    End Sub

    Public Sub LoadCoolTypeList(ByRef ctrl As ComboBox)

        Dim RS As Recordset
        ctrl.Items.Clear()
        RS = WorkingDatabase.Execute("SELECT * FROM CoolType ORDER BY ID")
        While Not RS.EOF
            ctrl.Items.Add(RS.Fields("Name").Value)
            RS.MoveNext()
        End While

    End Sub

    ''' <summary>
    ''' Cooling system names filtered for the measure type. Chiller VSD, cooling tower VSD and
    ''' economizer types each use their own CoolSystemType column. Other types get all rows: ordered
    ''' by SortOrder from 2005 on, and before 2005 with IDs 21 to 46 moved after all the others.
    ''' </summary>
    Public Sub LoadCoolSystemType(ByRef ctrl As ComboBox, Optional ByVal iType As GlobalVars.MeasureType = GlobalVars.MeasureType.TYPE_HVAC)

        Dim sCmd As String

        Dim RS As Recordset
        ctrl.Items.Clear()

        If iType = GlobalVars.MeasureType.TYPE_CHILLER_VSD Then
            sCmd = "SELECT Name FROM CoolSystemType WHERE MeasureIDVSD>=0 ORDER BY SortOrder"
        ElseIf iType = GlobalVars.MeasureType.TYPE_COOLING_TOWER_VSD Then
            sCmd = "SELECT Name FROM CoolSystemType WHERE HasCoolingTower=True ORDER BY SortOrder"
        ElseIf iType = GlobalVars.MeasureType.TYPE_ECONO_CYCLE Then
            sCmd = "SELECT Name FROM CoolSystemType WHERE MeasureIDEconomizer>=0 ORDER BY SortOrder"
        Else
            If iProjectYear < 2005 Then
                ' DEPFlag is 0 for IDs below 21 or above 46 and 1 for IDs 21 to 46, so ORDER BY
                ' DEPFlag, ID puts the second group last.
                sCmd = "SELECT Name, ID, 0 AS DEPFlag FROM CoolSystemType WHERE ((ID<21) OR (ID>46)) " & _
                "UNION SELECT Name, ID, 1 AS DEPFlag FROM CoolSystemType WHERE ((ID>20) AND (ID<47)) ORDER BY DEPFlag, ID"
            Else
                sCmd = "SELECT Name FROM CoolSystemType ORDER BY SortOrder"
            End If
        End If

        RS = WorkingDatabase.Execute(sCmd)

        While Not RS.EOF
            ctrl.Items.Add(RS.Fields("Name").Value)
            RS.MoveNext()
        End While

    End Sub

    ''' <summary>
    ''' The items are HVACBuildingType objects, sorted by description. The combo box shows
    ''' Description, and the chosen item's ID is available through ValueMember.
    ''' </summary>
    Public Sub LoadLowSHGCWindowsHVACTypes(ByRef ctrl As ComboBox, ByVal iBuildingID As Integer)

        Dim RS As Recordset
        ctrl.Items.Clear()

        RS = WorkingDatabase.Execute("SELECT * FROM EngageLowSHGCWindows WHERE BuildingID=" & iBuildingID & " ORDER BY Description")

        While Not RS.EOF
            ctrl.Items.Add(New LowSHGCWindowsMeasureFuncs.HVACBuildingType(RS.Fields("ID").Value, RS.Fields("Description").Value))
            RS.MoveNext()
        End While
        ctrl.DisplayMember = "Description"
        ctrl.ValueMember = "ID"
    End Sub

    Public Sub LoadCoolRoofHVACTypes(ByRef ctrl As ComboBox, ByVal iBuildingID As Integer)

        Dim RS As Recordset
        ctrl.Items.Clear()
        ' A placeholder with ID 0 comes first, so index 0 means nothing has been chosen and real
        ' types start at index 1.
        ctrl.Items.Add(New LowSHGCWindowsMeasureFuncs.HVACBuildingType(0, "---- Select HVAC Type ----"))
        RS = WorkingDatabase.Execute("SELECT * FROM EngageLowSHGCWindows WHERE BuildingID=" & iBuildingID & " ORDER BY Description")
        While Not RS.EOF
            ctrl.Items.Add(New LowSHGCWindowsMeasureFuncs.HVACBuildingType(RS.Fields("ID").Value, RS.Fields("Description").Value))
            RS.MoveNext()
        End While
        ctrl.DisplayMember = "Description"
        ctrl.ValueMember = "ID"
    End Sub

    ''' <summary>
    ''' Loads the first column of an arbitrary query. sCrit is appended as it is and must carry its
    ''' own WHERE or ORDER BY keyword, for example ORDER BY Name. Under On Error Resume Next, a
    ''' failed query leaves the list empty.
    ''' </summary>
    Public Sub LoadComboBoxItems(ByRef ctrl As ComboBox, ByRef sField As String, ByRef sTable As String, ByRef sCrit As String)

        Dim RS As Recordset
        Dim sSQL As String

        ctrl.Items.Clear()

        On Error Resume Next
        sSQL = "SELECT " & sField & " FROM " & sTable & " " & sCrit
        RS = WorkingDatabase.Execute(sSQL)
        If Not RS Is Nothing Then
            While Not RS.EOF
                ' Fields(0) is the first selected column, so sField should list the display column
                ' first.
                ctrl.Items.Add(RS.Fields(0).Value)
                RS.MoveNext()
            End While
        End If

    End Sub

    Public Function HVAC2ACR(ByRef iProjYear As Short) As String
        'accessed in HVACNewConstruct.frm
        If iProjYear = 2001 Then
            HVAC2ACR = "HVAC" 'This was changed to ACR at request of TELSANIX
        Else
            ' The doubled ampersand shows as a single & in a label.
            HVAC2ACR = "AC&&R"
        End If

    End Function

    ''' <summary>
    ''' Selects the whole text; an empty box gives length 0, which leaves nothing selected.
    ''' </summary>
    Public Sub SetSelected(ByRef Ctl As TextBox)

        Ctl.SelectionStart = 0
        Ctl.SelectionLength = Len(Ctl.Text)

    End Sub

    ''' <summary>
    ''' Disabled text boxes get mid grey instead of the Gainsboro default of the two-argument
    ''' overload.
    ''' </summary>
    Public Sub EnableTextBox(ByRef box As TextBox, ByRef enabled As Boolean)
        EnableControl(box, enabled, ColorTranslator.FromOle(RGB(128, 128, 128)))
    End Sub

    Public Sub EnableControl(ByRef ctrl As System.Windows.Forms.Control, ByVal enabled As Boolean)
        EnableControl(ctrl, enabled, Color.Gainsboro)
    End Sub

    ''' <summary>
    ''' Enables or disables the control and sets its background: white when enabled, bkgnd when
    ''' disabled. Check boxes keep their background either way.
    ''' </summary>
    Public Sub EnableControl(ByRef ctrl As System.Windows.Forms.Control, ByVal enabled As Boolean, ByVal bkgnd As Color)
        ctrl.Enabled = enabled
        If Not (TypeOf ctrl Is CheckBox) Then
            If enabled Then
                ctrl.BackColor = ColorTranslator.FromOle(RGB(255, 255, 255))
            Else
                ctrl.BackColor = bkgnd
            End If
        End If
    End Sub

    ''' <summary>
    ''' Rounds a speed up to the next standard speed of 900, 1200, 1800 or 3600 rpm; 1750 gives
    ''' 1800, and anything above 3600 is capped at 3600.
    ''' </summary>
    Public Function AdjustableRPM(ByRef fRPM As Single) As Single

        If fRPM <= 900 Then
            AdjustableRPM = 900
        ElseIf fRPM <= 1200 Then
            AdjustableRPM = 1200
        ElseIf fRPM <= 1800 Then
            AdjustableRPM = 1800
        ElseIf fRPM <= 3600 Then
            AdjustableRPM = 3600
        Else
            AdjustableRPM = 3600
        End If

    End Function

    ''' <summary>
    ''' Asks for the project size through getOptionInput and returns its result. Up to 2002 the
    ''' wording speaks of customer size and later of service account size; the thresholds are the
    ''' same.
    ''' </summary>
    Public Function PrompProjectSize(ByRef bOpt1IsSel As Boolean, ByRef frmOwner As System.Windows.Forms.Form, ByRef sHelpRef As String, ByRef iResult As Short) As Short

        Dim sPrompt As String
        Dim sOpt1 As String
        Dim sOpt2 As String

        If iProjectYear <= 2002 Then
            sPrompt = "Enter Customer size in terms of kW demand or therms/year usage."
            sOpt1 = "Small Customer (< 500 kW or 250,000 therms/year)"
            sOpt2 = "Large Customer (>= 500 kW or 250,000 therms/year)"
        Else
            sPrompt = "Enter Service Account/Agreement size in terms of kW demand or therms/year usage."
            sOpt1 = "< 500 kW or 250,000 therms/year"
            sOpt2 = ">= 500 kW or 250,000 therms/year"
        End If

        PrompProjectSize = getOptionInput(sPrompt, sOpt1, sOpt2, bOpt1IsSel, frmOwner, sHelpRef, iResult)

    End Function

    ''' <summary>
    ''' True when the running product version is lower than s. Version compares each part
    ''' numerically, so 1.2.0 is lower than 1.10.0. A string Version can't parse makes its
    ''' constructor throw.
    ''' </summary>
    Public Function NewerVersion(ByVal s As String) As Boolean
        Dim aVersion As Version       'version of the exe
        Dim aVersion2 As Version      'version of the web
        aVersion = New Version(SafeCStr(Application.ProductVersion))
        aVersion2 = New Version(s)

        If aVersion.CompareTo(aVersion2) < 0 Then
            NewerVersion = True
        Else
            NewerVersion = False
        End If
    End Function

    ''' <summary>
    ''' Downloads a URL as UTF-8 text within TimeoutSeconds and returns the empty string on any
    ''' failure.
    ''' </summary>
    Public Function DownloadFile(ByVal URL As String, Optional ByVal TimeoutSeconds As Integer = 5) As String
        Dim RawContent As String
        Dim objResponse As Net.WebResponse = Nothing
        Try
            Dim objHttp As Net.WebRequest = Net.WebRequest.Create(URL)
            ' WebRequest.Timeout is in milliseconds, so 5 seconds becomes 5000.
            objHttp.Timeout = TimeoutSeconds * 1000
            objResponse = objHttp.GetResponse
            Dim stream As New System.IO.StreamReader(objResponse.GetResponseStream(), System.Text.Encoding.GetEncoding("utf-8"))
            RawContent = stream.ReadToEnd
            If Not (objResponse Is Nothing) Then objResponse.Close()
        Catch
            If Not (objResponse Is Nothing) Then objResponse.Close()
            RawContent = ""
        End Try
        Return RawContent

    End Function

    ''' <summary>
    ''' Streams a URL into DestFile in chunks of up to 1024 bytes and returns True on success or
    ''' False on any failure. A negative TimeoutSeconds sets Timeout to -1, which WebRequest treats
    ''' as no time limit. FileMode.Create replaces an existing file, and a failure after the file is
    ''' opened leaves whatever was written up to that point.
    ''' </summary>
    Public Function DownloadFile2(ByVal URL As String, ByVal DestFile As String, Optional ByVal TimeoutSeconds As Integer = 5) As Boolean
        Dim buf(1024) As Byte
        Dim sRead As Integer
        Dim objResponse As Net.WebResponse = Nothing
        Dim targetStream As System.IO.FileStream = Nothing
        Try
            Dim objHttp As Net.WebRequest = Net.WebRequest.Create(URL)
            If TimeoutSeconds < 0 Then
                objHttp.Timeout = -1
            Else
                objHttp.Timeout = TimeoutSeconds * 1000
            End If
            objResponse = objHttp.GetResponse
            Dim sourceStream As System.IO.Stream = objResponse.GetResponseStream()
            targetStream = New System.IO.FileStream(DestFile, System.IO.FileMode.Create, System.IO.FileAccess.Write)
            ' Read returns 0 only at the end of the stream, which ends the copy loop.
            sRead = sourceStream.Read(buf, 0, 1024)

            While sRead > 0
                targetStream.Write(buf, 0, sRead)
                sRead = sourceStream.Read(buf, 0, 1024)
            End While

            targetStream.Flush()
            targetStream.Close()
            If Not (objResponse Is Nothing) Then objResponse.Close()
            DownloadFile2 = True
        Catch
            If Not (targetStream Is Nothing) Then targetStream.Close()
            If Not (objResponse Is Nothing) Then objResponse.Close()
            DownloadFile2 = False
        End Try

    End Function

    ''' <summary>
    ''' The order matches the BELRAVEL list in LoadPayeeList.
    ''' </summary>
    Public Function PayeesArr() As String()
        Dim result(3) As String

        result(0) = "Sponsor"
        result(1) = "Customer"
        result(2) = "Third Party"
        result(3) = "Credit Customer Account"

        PayeesArr = VB6.CopyArray(result)
    End Function

    'Retrieves the text used for a measure incentive in the application form
    Public Function EndUseTypeIDToStr(ByRef endUse As EndUseType) As String
        ' Builds text of the form "(@ rate units)  description" from the EndUseType row and the
        ' incentive rate for the current program type and incentive program. Gas and gas market
        ' transformation use therms per year; the others use kWh per year. EndUseTypeStrToID
        ' relies on the two spaces after the closing parenthesis.
        Dim sName As String
        Dim sIncen As String
        Dim units As String

        sName = LookupStringField("Description", "EndUseType", "ID =" & endUse)
        ' The rate is the sum of Incentive and IncentiveAdder for this end use under the default
        ' program type and incentive program.
        sIncen = LookupStringField("(Incentive + IncentiveAdder) as Incentive", " IncentiveRates, IncentiveProgram", _
            "IncentiveRates.IncentiveProgramID = IncentiveProgram.ID and ProgramTypeID = " & iDefaultProgramType & " and EndUseTypeID =" & endUse & " and IncentiveProgram.ID=" & iDefaultIncentiveProgram)
        If endUse = EndUseType.GAS Or endUse = EndUseType.MARKET_TRANSFORMATION_GAS Then
            units = " Therm/yr"
        Else
            units = " kWh/yr"
        End If


        EndUseTypeIDToStr = "(@ " & Format(sIncen, "Currency") & units & ")  " & sName
    End Function

    ''' <summary>
    ''' Recovers the end use ID from EndUseTypeIDToStr text. Everything up to the last closing
    ''' parenthesis, plus the two spaces after it, is dropped, and the rest is matched against
    ''' EndUseType.Description. Text without a parenthesis is matched whole.
    ''' </summary>
    Public Function EndUseTypeStrToID(ByRef endUse As String) As EndUseType
        Dim i As Integer
        Dim sEndUse As String
        sEndUse = endUse
        i = sEndUse.LastIndexOf(")")
        ' Cuts only when at least one character follows the two spaces; otherwise the whole text
        ' is used.
        If i >= 0 And sEndUse.Length > (i + 3) Then
            sEndUse = sEndUse.Substring(i + 3)
        End If

        EndUseTypeStrToID = LookupIntegerField("ID", "EndUseType", "Description ='" & Replace(sEndUse, "'", "''") & "'")
    End Function

    ''' <summary>
    ''' Display text for the install types; any value other than the two retrofit kinds shows as New
    ''' Install.
    ''' </summary>
    Public Function InstallTypeIDToStr(ByRef installType As InstallType) As String
        If installType = GlobalVars.InstallType.RETROFIT Then
            InstallTypeIDToStr = "Retrofit (Same Load / Production)"
        ElseIf installType = GlobalVars.InstallType.RETROFIT_INCREASED_LOAD Then
            InstallTypeIDToStr = "Retrofit (Increased Load / Production)"
        Else
            InstallTypeIDToStr = "New Install"
        End If
    End Function

    ''' <summary>
    ''' Inverse of InstallTypeIDToStr; unmatched text, including an empty string, maps to RETROFIT.
    ''' </summary>
    Public Function InstallTypeStrToID(ByRef installType As String) As InstallType
        If installType = "New Install" Then
            InstallTypeStrToID = GlobalVars.InstallType.NEW_INSTALL
        ElseIf installType = "Retrofit (Increased Load / Production)" Then
            InstallTypeStrToID = GlobalVars.InstallType.RETROFIT_INCREASED_LOAD
        Else
            InstallTypeStrToID = GlobalVars.InstallType.RETROFIT
        End If
    End Function

    ''' <summary>
    ''' End use categories as display strings for the chosen utility, in a fixed order: lighting,
    ''' HVAC I, HVAC II, gas unless BELRAVEL, then other.
    ''' </summary>
    Public Function CategoryStrArr(ByVal utility As Utility) As String()
        Dim sList As New System.Collections.ArrayList

        sList.Add(EndUseTypeIDToStr(EndUseType.LIGHTING))
        sList.Add(EndUseTypeIDToStr(EndUseType.HVAC_I))
        sList.Add(EndUseTypeIDToStr(EndUseType.HVAC_II))
        ' BELRAVEL has no gas category.
        If utility <> Utility.BELRAVEL Then
            sList.Add(EndUseTypeIDToStr(EndUseType.GAS))
        End If
        sList.Add(EndUseTypeIDToStr(EndUseType.OTHER))
        CategoryStrArr = sList.ToArray(GetType(String))
    End Function

    ''' <summary>
    ''' Same list as CategoryStrArr, with the market transformation pair inserted before other for
    ''' ALMELOR.
    ''' </summary>
    Public Function ApplicationCategoryStrArr(ByVal utility As Utility) As String()
        Dim sList As New System.Collections.ArrayList

        sList.Add(EndUseTypeIDToStr(EndUseType.LIGHTING))
        sList.Add(EndUseTypeIDToStr(EndUseType.HVAC_I))
        sList.Add(EndUseTypeIDToStr(EndUseType.HVAC_II))
        If utility <> Utility.BELRAVEL Then
            sList.Add(EndUseTypeIDToStr(EndUseType.GAS))
        End If
        ' Only ALMELOR adds the two market transformation categories.
        If utility = Utility.ALMELOR Then
            sList.Add(EndUseTypeIDToStr(EndUseType.MARKET_TRANSFORMATION_ELECTRIC))
            sList.Add(EndUseTypeIDToStr(EndUseType.MARKET_TRANSFORMATION_GAS))
        End If
        sList.Add(EndUseTypeIDToStr(EndUseType.OTHER))
        ApplicationCategoryStrArr = sList.ToArray(GetType(String))
    End Function

    ''' <summary>
    ''' Calculation methods offered for an end use, in a fixed order. Estimation Software is added
    ''' when some measure type of that end use allows calculation. Engineering Calculations is added
    ''' unless iAppState is APP_CALC, and Itemized under the condition below.
    ''' </summary>
    Public Function CalcMethodStrArr(ByVal utility As Utility, ByVal EndUse As EndUseType) As String()
        Dim sList As New System.Collections.ArrayList
        Dim rs As Recordset

        rs = WorkingDatabase.Execute("SELECT Name FROM MeasureType WHERE AllowCalculated=TRUE AND EndUseID=" & EndUse)
        If Not rs.EOF Then
            sList.Add(CalcMethodID2Name(CalcMethod.METHOD_MEASURED_SAVINGS))
        End If
        rs.Close()


        If iAppState <> ApplicationState.APP_CALC Then
            sList.Add(CalcMethodID2Name(CalcMethod.METHOD_GENERAL))
        End If

        ' Itemized (prescribed) is offered only for utilities other than JALNORIA and ALMELOR, and
        ' only if some measure type for the end use allows it.
        If (Not utility = Utility.JALNORIA) And Not (utility = Utility.ALMELOR) Then
            rs = WorkingDatabase.Execute("SELECT Name FROM MeasureType WHERE AllowItemized=TRUE AND EndUseID=" & EndUse)
            If Not rs.EOF Then
                sList.Add(CalcMethodID2Name(CalcMethod.METHOD_PRESCRIBED))
            End If
            rs.Close()
        End If

        CalcMethodStrArr = sList.ToArray(GetType(String))

    End Function

    ''' <summary>
    ''' Install types for an end use and method, with Retrofit always first. Lighting, and the
    ''' prescribed method, get nothing else. Otherwise, increased load and new install are added
    ''' when some measure type of the end use allows them, but new install never for JALNORIA.
    ''' </summary>
    Public Function InstallTypeStrArr(ByVal EndUse As EndUseType, ByVal CalcMethod As CalcMethod) As String()
        Dim sList As New System.Collections.ArrayList
        Dim rs As Recordset

        sList.Add(InstallTypeIDToStr(InstallType.RETROFIT))

        If EndUse <> EndUseType.LIGHTING Then
            If CalcMethod <> CalcMethod.METHOD_PRESCRIBED Then
                rs = WorkingDatabase.Execute("SELECT Name FROM MeasureType WHERE AllowIncreasedLoad=TRUE AND EndUseID=" & EndUse)
                If Not rs.EOF Then
                    sList.Add(InstallTypeIDToStr(InstallType.RETROFIT_INCREASED_LOAD))
                End If
                ' New Install is never offered for JALNORIA.
                If iDefaultUtility <> Utility.JALNORIA Then
                    rs = WorkingDatabase.Execute("SELECT Name FROM MeasureType WHERE AllowNewInstall=TRUE AND EndUseID=" & EndUse)
                    If Not rs.EOF Then
                        sList.Add(InstallTypeIDToStr(InstallType.NEW_INSTALL))
                    End If
                End If
            End If
        End If

        InstallTypeStrArr = sList.ToArray(GetType(String))

    End Function

    ''' <summary>
    ''' Measure type names for a category, method, install type and utility, read from MeasureType
    ''' ordered by SortOrder and then trimmed in code. Each clause is joined to the base WHERE with
    ''' AND, so their order doesn't change the result.
    ''' </summary>
    Public Function MeasureNamesToStrArr(ByVal Category As EndUseType, ByVal CalcMethod As CalcMethod, ByVal InstallType As InstallType, ByVal Util As Utility, ByVal AppType As ApplicationType, Optional ByRef bIncludeOther As Boolean = True) As String()
        Dim sList As New System.Collections.ArrayList
        Dim sql As String
        Dim rs As Recordset

        ' And binds tighter than Or here. COMMUNITY and INSTITUTIONAL program types therefore take
        ' this branch whatever bBELRAVELSuper holds, while BELRAVEL_SPC needs bBELRAVELSuper as
        ' well. Only this branch keeps measure type 43; type 12 is excluded in both branches.
        If (bBELRAVELSuper = True And iDefaultProgramType = ProgramType.BELRAVEL_SPC Or iDefaultProgramType = ProgramType.BELRAVEL_COMMUNITY Or iDefaultProgramType = ProgramType.BELRAVEL_INSTITUTIONAL) Then
            sql = "SELECT Name FROM MeasureType WHERE (EndUseID=" & Category & ") AND ID NOT IN(12)"
        Else
            sql = "SELECT Name FROM MeasureType WHERE (EndUseID=" & Category & ") AND ID NOT IN(12,43)"
        End If


        ' Itemized lists only the types with prescribed measure data for the utility's Allow
        ' column that also have AllowItemized; a utility not listed loses the utility filter.
        If CalcMethod = CalcMethod.METHOD_PRESCRIBED Then
            Dim filter As String
            Select Case Util
                Case Utility.JALNORIA
                    filter = "WHERE AllowJALNORIA=TRUE"
                Case Utility.BELRAVEL
                    filter = "WHERE AllowBELRAVEL=TRUE"
                Case Utility.ALMELOR
                    filter = "WHERE AllowALMELOR=TRUE"
                Case Else
                    filter = ""
            End Select
            sql = sql & " AND (ID IN (SELECT DISTINCT MeasureTypeID FROM PrescribedMeasureInformation " & filter & "))"
            sql = sql & " AND (AllowItemized=TRUE)"
        ElseIf CalcMethod = CalcMethod.METHOD_MEASURED_SAVINGS Then
            sql = sql & " AND (AllowCalculated=TRUE)"
        End If
        ' The install type filters apply to every method except general, so engineering
        ' calculations list types whatever their install support; plain retrofit adds no filter.
        If CalcMethod <> CalcMethod.METHOD_GENERAL Then
            If InstallType = InstallType.RETROFIT_INCREASED_LOAD Then
                sql = sql & " AND (AllowIncreasedLoad=TRUE)"
            ElseIf InstallType = InstallType.NEW_INSTALL Then
                sql = sql & " AND (AllowNewInstall=TRUE)"
            End If
        End If
        sql = sql & " ORDER BY SortOrder"
        rs = WorkingDatabase.Execute(sql)

        While Not rs.EOF
            ' Fields(0) is Name, the only selected column.
            sList.Add(rs.Fields(0).Value)
            rs.MoveNext()
        End While

        'Do not show the Express Efficiency for VELLALIX DR
        If AppType <> ApplicationType.JALNORIA_DR Then
            ' ArrayList.Remove does nothing when the name is absent, so these removals are safe
            ' for any query result. Measure type 32 is kept only for JALNORIA_DR.
            sList.Remove(MeasureTypeIDToStr(MeasureType.TYPE_JALNORIA_DEMAND_RESPONSE))
        End If

        ' Without bBELRAVELSuper, BELRAVEL loses measure types 51, 52 and 45.
        If Util = Utility.BELRAVEL And Not bBELRAVELSuper Then
            sList.Remove(MeasureTypeIDToStr(MeasureType.TYPE_HVAC_SPLIT_AC_ENGAGE))
            sList.Remove(MeasureTypeIDToStr(MeasureType.TYPE_HVAC_SPLIT_HP_ENGAGE))
            sList.Remove(MeasureTypeIDToStr(MeasureType.TYPE_HVAC_SPLIT_WSHP_ENGAGE))
        End If

        MeasureNamesToStrArr = sList.ToArray(GetType(String))


    End Function

    Public Function MeasureTypeToEndUseType(ByVal MeasureType As MeasureType) As EndUseType
        ' Reads the end use from the MeasureType row; what a missing row gives is left to
        ' LookupIntegerField.
        MeasureTypeToEndUseType = LookupIntegerField("EndUseID", "MeasureType", "ID=" & MeasureType)
    End Function

    Public Function UtilityIDToName(ByVal UtilityID As Utility) As String
        ' Utility lookups by ID or name in the Utility table: missing rows give Unknown for text
        ' and 0 for IDs, and single quotes in names are doubled for the SQL literal.
        UtilityIDToName = LookupStringField("Name", "Utility", "ID=" & UtilityID, "Unknown")
    End Function

    Public Function UtilityNameToID(ByVal UtilityName As String) As Utility
        UtilityNameToID = LookupIntegerField("ID", "Utility", "Name=" & "'" & UtilityName.Replace("'", "''") & "'", 0)
    End Function

    Public Function UtilityIDToFullName(ByVal UtilityID As Utility) As String
        UtilityIDToFullName = LookupStringField("FullName", "Utility", "ID=" & UtilityID, "Unknown")
    End Function

    Public Function UtilityFullNameToID(ByVal UtilityName As String) As Utility
        UtilityFullNameToID = LookupIntegerField("ID", "Utility", "FullName=" & "'" & UtilityName.Replace("'", "''") & "'", 0)
    End Function

    Public Function UtilityIDToURL(ByVal UtilityID As Utility) As String
        UtilityIDToURL = LookupStringField("URL", "Utility", "ID=" & UtilityID, "Unknown")
    End Function

    ''' <summary>
    ''' Runs the analysis engine for a measure and saves its results to the working database. When
    ''' EngageMeasure is 0 or less, cleared results are saved and True is returned. Otherwise the
    ''' result is False only when AnalysisCancelled is set.
    ''' </summary>
    Public Function RunEngage(ByVal iMeasureID As Integer, ByVal Owner As System.Windows.Forms.Form) As Boolean
        Dim sw As New EngageEngine.EngageEngine

        sw.LoadMeasureInfo(iMeasureID)
        If sw.EngageMeasure > 0 Then
            sw.ShowProgressDialog = True
            sw.OwningForm = Owner
            sw.StartMsrAnalysis()
            ' The results are saved even after a cancel; only the return value reports the cancel.
            sw.CalcResults.SaveMeasureResults(iMeasureID, WorkingDatabase)
            RunEngage = Not sw.AnalysisCancelled
        Else
            sw.CalcResults.ClearResults()
            sw.CalcResults.SaveMeasureResults(iMeasureID, WorkingDatabase)
            RunEngage = True
        End If
    End Function

    ''' <summary>
    ''' Pairs of fan type and display text. TowerFanTypeStrings is built from this field, so this
    ''' one must be declared first, because module fields initialise in declaration order.
    ''' </summary>
    Private TowerFanTypeTable(,) As Object = {{CoolingTowerFanType.NONE, "None"}, _
                                 {CoolingTowerFanType.AXIAL, "Axial"}, _
                                 {CoolingTowerFanType.PROPELLER, "Propeller"}, _
                                 {CoolingTowerFanType.CENTRIFUGAL, "Centrifugal"}, _
                                 {CoolingTowerFanType.SQUIRREL_CAGE, "Squirrel Cage"}}

    Private TowerFanTypeStrings As BidirHashtable = New BidirHashtable(TowerFanTypeTable)

    ''' <summary>
    ''' Unknown fan types show as the text for NONE.
    ''' </summary>
    Public Function TowerFanTypeToStr(ByVal iFanType As CoolingTowerFanType) As String
        If TowerFanTypeStrings.Contains(iFanType) Then
            Return TowerFanTypeStrings(iFanType)
        Else
            Return TowerFanTypeStrings(CoolingTowerFanType.NONE)
        End If
    End Function

    ''' <summary>
    ''' Reverse lookup from display text; unmatched text gives NONE.
    ''' </summary>
    Public Function TowerFanStrToType(ByVal sFanType As String) As CoolingTowerFanType
        If TowerFanTypeStrings.ContainsValue(sFanType) Then
            Return CType(TowerFanTypeStrings.ReverseLookup(sFanType), CoolingTowerFanType)
        Else
            Return CoolingTowerFanType.NONE
        End If
    End Function

    Public Function EconomizerTypeToStr(ByVal iEconType As EconomizerType) As String
        'Retrieves the description of the economizer type
        EconomizerTypeToStr = LookupStringField("Description", "EconoCycleDef", "ID=" & iEconType, "None")
    End Function

    Public Function EconomizerStrToType(ByVal sEconType As String) As EconomizerType
        'Retrieves the economizer type for its description
        EconomizerStrToType = LookupIntegerField("ID", "EconoCycleDef", "Description='" & Replace(sEconType, "'", "''") & "'", 0)
    End Function

    ''' <summary>
    ''' Baseline efficiency in percent for a boiler type and an input in Btu/hr. For space heat
    ''' boiler replacement, type 1 gives 75 below 300,000 and 80 from there up, and type 2 gives 80
    ''' at any size. For other applications, type 1 gives 75 below 2,500,000 and 80 from there up,
    ''' and type 2 gives 80 below 300,000, 75 from 300,000 to below 2,500,000, and 80 from there up.
    ''' Other types return 0.
    ''' </summary>
    Public Function GetBoilerStdEffccy(ByRef iApplication As BoilerApplication, ByRef iBoiler As Short, ByRef fBtu As Double) As Double
        'Changed for 2009-2011 plans, some boiler's std efficiency value changed based on SPC2009 document REV (608C) DATE (10/20/2008)
        'PDF file C:\SPC2009\Data\Final\Manual_09_Utilities\StdEquipEffStds.pdf

        Select Case iApplication
            Case BoilerApplication.REPLACE_SPACE_HEAT_BOILER
                Select Case iBoiler
                    Case 1 'Gas Forced Air Furnace (Up to 225,000 Btu/hr) -- baseline boiler
                        If (fBtu < 300000) Then
                            GetBoilerStdEffccy = 75.0
                        ElseIf (fBtu >= 300000) Then
                            GetBoilerStdEffccy = 80.0
                        End If
                    Case 2 'Gas Hot Water/Steam Boiler (Up to 2,500,000 Btu/hr) -- baseline boiler
                        If (fBtu < 300000) Then
                            GetBoilerStdEffccy = 80.0
                        ElseIf (fBtu >= 300000) Then
                            GetBoilerStdEffccy = 80.0
                        End If

                End Select

            Case Else
                Select Case iBoiler
                    Case 1 'Gas Forced Air Furnace (Up to 225,000 Btu/hr) -- baseline boiler
                        If (fBtu < 300000) Then                 'changed from <225000 to  <300000
                            GetBoilerStdEffccy = 75.0           'changed from 78to 75
                        ElseIf (fBtu >= 300000 And fBtu < 2500000) Then
                            GetBoilerStdEffccy = 75.0
                        ElseIf (fBtu >= 2500000) Then  'changed from 300000 to 2500000
                            GetBoilerStdEffccy = 80.0
                        End If
                    Case 2 'Gas Hot Water/Steam Boiler (Up to 2,500,000 Btu/hr) -- baseline boiler
                        If (fBtu < 300000) Then
                            GetBoilerStdEffccy = 80.0
                        ElseIf (fBtu >= 300000 And fBtu < 2500000) Then
                            GetBoilerStdEffccy = 75.0
                        ElseIf (fBtu >= 2500000) Then
                            GetBoilerStdEffccy = 80.0
                        End If
                End Select
        End Select

    End Function


    ''' <summary>
    ''' Efficiency basis that goes with GetBoilerStdEffccy. Space heat replacement uses AFUE below
    ''' 300,000 Btu/hr and Combustion from there up, for any type. Otherwise, types 1 and 2 use AFUE
    ''' below 300,000, Thermal below 2,500,000 and Combustion beyond; other types give the empty
    ''' string.
    ''' </summary>
    Public Function GetBoilerEfficiencyTypeStr(ByRef iApplication As BoilerApplication, ByRef iBoilerType As Short, ByRef fBoilerInput As Double) As String
        GetBoilerEfficiencyTypeStr = ""
        Select Case iApplication
            Case BoilerApplication.REPLACE_SPACE_HEAT_BOILER
                If (fBoilerInput < 300000) Then
                    GetBoilerEfficiencyTypeStr = "AFUE"
                Else
                    GetBoilerEfficiencyTypeStr = "Combustion"
                End If
            Case Else
                'Changed for 2009-2011 plans, some boiler's std efficiency value changed based on SPC2009 document REV (608C) DATE (10/20/2008)
                'PDF file C:\SPC2009\Data\Final\Manual_09_Utilities\StdEquipEffStds.pdf
                Select Case iBoilerType
                    Case 1 'Gas Forced Air Furnace (Up to 225,000 Btu/hr) -- baseline boiler
                        If (fBoilerInput < 300000) Then
                            GetBoilerEfficiencyTypeStr = "AFUE"
                        ElseIf (fBoilerInput >= 300000 And fBoilerInput < 2500000) Then
                            GetBoilerEfficiencyTypeStr = "Thermal"
                        Else
                            GetBoilerEfficiencyTypeStr = "Combustion"
                        End If
                    Case 2 'Gas Hot Water/Steam Boiler (Up to 2,500,000 Btu/hr) -- baseline boiler
                        If (fBoilerInput < 300000) Then
                            GetBoilerEfficiencyTypeStr = "AFUE"
                        ElseIf (fBoilerInput >= 300000 And fBoilerInput < 2500000) Then
                            GetBoilerEfficiencyTypeStr = "Thermal"
                        Else
                            GetBoilerEfficiencyTypeStr = "Combustion"
                        End If
                End Select
        End Select

    End Function

    ''' <summary>
    ''' Warns when a space heat replacement boiler looks too small. The test is total output,
    ''' per-boiler output times the boiler count, divided by building area, below 10 Btu/hr per sq
    ''' ft. Example: 2 boilers of 150,000 over 40,000 sq ft give 7.5, so the warning is returned.
    ''' Otherwise, or when there is no row, the result is Nothing.
    ''' </summary>
    Public Function GetBoilerSizeDisparityMsg(ByRef iMeas As Short) As String
        Dim RS As Recordset
        Dim fBoilerOutput As Double
        Dim sTemp As String
        Dim boilerApplication As Short
        Dim iBuildingSize As Integer
        Dim fBoilerOutputPerSqFt As Double

        RS = WorkingDatabase.Execute("SELECT * FROM BoilerDetail WHERE ID=" & iMeas)

        If Not RS.EOF Then
            boilerApplication = SafeCInt(RS.Fields("Application"))
            fBoilerOutput = SafeCDbl(RS.Fields("OutputBtuP")) * SafeCInt(RS.Fields("NumOfBoilerP"))
            iBuildingSize = SafeCLng(RS.Fields("BuildingSize"))
        End If
        RS.Close()

        ' The check applies only to space heat boiler replacement with positive output and building
        ' size.
        ' Total output is per-boiler output times the number of boilers.
        If boilerApplication = GlobalVars.BoilerApplication.REPLACE_SPACE_HEAT_BOILER And fBoilerOutput > 0.0# And iBuildingSize > 0 Then
            fBoilerOutputPerSqFt = fBoilerOutput / iBuildingSize

            If (fBoilerOutputPerSqFt < 10) Then
                sTemp = "WARNING: It appears that the designated boiler" & _
                    " (" & VB6.Format(fBoilerOutput, "#,##0") & " Btu/hr)" & _
                    " is undersized for the indicated building size" & _
                    " (" & VB6.Format(iBuildingSize, "#,##0") & " sq.ft.)." & _
                    " This may result in overestimated energy savings."
                GetBoilerSizeDisparityMsg = sTemp
            End If
        End If

    End Function

    ''' <summary>
    ''' Payback in years: cost minus the net incentive, which is the incentive minus
    ''' getMeasureCostAdjustment, divided by annual savings and floored at 0. Example: cost 10,000,
    ''' incentive 3,000, adjustment 0 and savings 1,400 give 7,000 / 1,400 = 5. Zero or negative
    ''' savings return 0.
    ''' </summary>
    Public Function CalculateSimplePayback(ByVal measureCost As Double, ByVal grossIncentive As Double, ByVal annualSavings As Double, _
                                           ByVal measureType As MeasureType, ByVal calcMethod As CalcMethod) As Double
        If annualSavings > 0 Then
            Dim grossPayBack As Double = grossIncentive - getMeasureCostAdjustment(measureCost, grossIncentive, measureType, calcMethod)
            Return Math.Max(0, (measureCost - grossPayBack) / annualSavings)
        End If
        Return 0.0
    End Function

    ''' <summary>
    ''' Same formula for a stored measure. Annual savings are SavedKWh times the project's electric
    ''' rate, and the incentive, adjustment and cost come from the measure. A missing SavedKWh
    ''' defaults to 1 kWh rather than 0.
    ''' </summary>
    Public Function CalculateSimplePayback(ByVal measureID As Integer) As Double

        Dim iProjectID As Integer
        Dim dRate As Double

        iProjectID = LookupIntegerField("ProjectID", "ProjectMeasure", "MeasureID=" & measureID)
        dRate = getElectricRate(iProjectID)
        Dim dSavedKWh As Double
        dSavedKWh = LookupFloatField("SavedKWh", "Measure", "ID=" & measureID, 1.0#)
        Dim dGrossAnnualSave As Double = dSavedKWh * dRate
        Dim dGrossPayBack As Double = getMeasureIncentive(measureID) - getMeasureCostAdjustment(measureID)

        If dGrossAnnualSave > 0.0# Then
            Dim dCost As Double
            dCost = getMeasureCost(measureID)
            CalculateSimplePayback = Math.Max(0.0#, (dCost - dGrossPayBack) / dGrossAnnualSave)
        Else
            CalculateSimplePayback = 0.0#
        End If

    End Function

    Public Function GetMD5Hash(ByVal input As String) As String
        ' Create a new instance of the MD5 object.
        Dim md5Hasher As System.Security.Cryptography.MD5 = System.Security.Cryptography.MD5.Create()

        ' Convert the input string to a byte array and compute the hash.
        Dim data As Byte() = md5Hasher.ComputeHash(Encoding.Default.GetBytes(input))

        ' Create a new Stringbuilder to collect the bytes
        ' and create a string.
        Dim sBuilder As New StringBuilder()

        ' Loop through each byte of the hashed data 
        ' and format each one as a hexadecimal string.
        For i As Integer = 0 To data.Length - 1
            ' Format x2 gives two lowercase hex digits per byte, so the 16-byte MD5 becomes 32
            ' characters. Encoding.Default above uses the system ANSI code page, so the same text
            ' can hash differently on machines with other code pages.
            sBuilder.Append(data(i).ToString("x2"))
        Next i

        ' Return the hexadecimal string.
        Return sBuilder.ToString()
    End Function

    Public Function VerifyMD5Hash(ByVal input As String, ByVal hash As String) As Boolean
        ' Hash the input.
        Dim hashOfInput As String = GetMD5Hash(input)

        ' Create a StringComparer an compare the hashes.
        Dim comparer As StringComparer = StringComparer.Ordinal

        ' The ordinal comparison is case-sensitive, so a hash supplied in uppercase doesn't match
        ' the lowercase output of GetMD5Hash.
        If 0 = comparer.Compare(hashOfInput, hash) Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Limit categories for SafeMaxDateTime: hours per day, days per week, weeks per year and hours
    ''' per year.
    ''' </summary>
    Public Enum DateTimeType
        HOURPERDAY = 1
        DAYPERWEEK = 2
        WEEKPERYEAR = 3
        HOURPERYEAR = 4
    End Enum

End Module
