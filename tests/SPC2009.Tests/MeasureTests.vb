''' <summary>
''' Jobs that rest on the measure and lookup members.
''' </summary>
Public Class MeasureTests

    ''' <summary>
    ''' Joins each item's display text with '|', using GetItemText so object items read as the combo
    ''' box shows them; an empty combo gives "".
    ''' </summary>
    Private Shared Function Texts(ByVal cb As ComboBox) As String
        Dim a(cb.Items.Count - 1) As String
        For i As Integer = 0 To a.Length - 1
            a(i) = cb.GetItemText(cb.Items(i))
        Next
        Return Join(a, "|")
    End Function

    <Fact>
    Public Sub ProjectYearSelectsDatabases()
        FreshStart()
        ' A year with no databases leaves both database references Nothing but still sets the
        ' default submittal file name.
        SetDefaultProjectYear(2005)
        Assert.Null(WorkingDatabase)
        Assert.Null(FinalDatabase)
        Assert.Equal("Blank2005.MDB", DEFAULT_SUBMITTAL_FILE)
        ' A later year reuses the 2009 final database while the current database text names the
        ' year asked for.
        SetDefaultProjectYear(2012)
        Assert.Same(Final2009, FinalDatabase)
        Assert.Equal("Project Year 2012", sCurrentDatabaseFile)
        SetDefaultProjectYear(2009)
        Assert.Same(Working2009, WorkingDatabase)
        Assert.Same(Final2009, FinalDatabase)
        Assert.Equal("Blank2009.MDB", DEFAULT_SUBMITTAL_FILE)
        Assert.Equal("Project Year 2009", sCurrentDatabaseFile)
    End Sub

    <Fact>
    Public Sub ApproachNamesBothWays()
        ' Names depend on the year: under 2003 the plain names are used, and "Calculated (SPC)"
        ' also maps back to the calculated approach.
        iProjectYear = 2003
        Assert.Equal("Calculated", ApproachID2Name(Approach.APPROACH_CALCULATED))
        Assert.Equal("Measured", ApproachID2Name(Approach.APPROACH_MEASURED))
        Assert.Equal(Approach.APPROACH_MEASURED, ApproachName2ID("Measured"))
        Assert.Equal(Approach.APPROACH_CALCULATED, ApproachName2ID("Calculated (SPC)"))
        Assert.Equal(Approach.APPROACH_CALCULATED, ApproachName2ID(ApproachStrArr()(0)))
        iProjectYear = 2009
        ' Under 2009 the list reads as M&V wording, and each approach still round-trips through
        ' name and ID.
        Assert.Equal("M&V not required|M&V required", Join(ApproachStrArr(), "|"))
        For Each a As Approach In New Approach() {Approach.APPROACH_CALCULATED, Approach.APPROACH_MEASURED}
            Assert.Equal(a, ApproachName2ID(ApproachID2Name(a)))
        Next
        ' An unknown name maps to APPROACH_UNKNOWN rather than failing.
        Assert.Equal(Approach.APPROACH_UNKNOWN, ApproachName2ID("Estimated"))
    End Sub

    <Fact>
    Public Sub ReferenceListsFillCombos()
        FreshStart()
        Dim cb As New ComboBox
        Assert.Equal("Jalnoria Utility Company|Almelor Utility Company|Belravel Utility Company", Join(UtilityToStrArr(), "|"))
        Assert.Equal("Belravel SPC|Belravel Institutional|Belravel Community", Join(ProgramTypeToStrArr(3), "|"))
        ' Each Load call replaces the combo box contents, so the same box is reused for every
        ' list.
        LoadStateList(cb)
        Assert.Equal(51, cb.Items.Count)
        Assert.True(cb.Items.Contains("CA"))
        LoadWeatherList(cb)
        Assert.Equal(16, cb.Items.Count)
        Assert.Equal("Climate Zone 1", cb.Items(0))
        LoadBuildingTypeList(cb)
        Assert.Equal("Small Office|Large Office|Retail Store|Primary School|Warehouse (Custom)|New Building (Custom)", Texts(cb))
        LoadCoolTypeList(cb)
        Assert.Equal("Air Cooled|Water Cooled|Evaporatively Cooled", Texts(cb))
        LoadLowSHGCWindowsHVACTypes(cb, 1)
        Assert.Equal("Packaged AC with Gas Heat|Packaged Heat Pump", Texts(cb))
        ' Items carry an ID read through late binding; the HVAC list keeps IDs that need not
        ' follow item position.
        Assert.Equal(2, cb.Items(1).ID)
        LoadCoolRoofHVACTypes(cb, 2)
        ' This list starts with a "Select" prompt item whose ID is 0.
        Assert.Equal("---- Select HVAC Type ----|Chiller with Boiler|Packaged AC with Gas Heat", Texts(cb))
        Assert.Equal(0, cb.Items(0).ID)
        Assert.Equal(4, cb.Items(2).ID)
        iDefaultUtility = Utility.BELRAVEL
        ' Payees depend on the utility: BELRAVEL matches PayeesArr, JALNORIA gives three entries.
        LoadPayeeList(cb)
        Assert.Equal(Join(PayeesArr(), "|"), Texts(cb))
        iDefaultUtility = Utility.JALNORIA
        LoadPayeeList(cb)
        Assert.Equal(3, cb.Items.Count)
        ' The last argument is added to the query as given, so it can filter and order the rows.
        LoadComboBoxItems(cb, "Name", "CoolType", "WHERE ID>1 ORDER BY ID")
        Assert.Equal("Water Cooled|Evaporatively Cooled", Texts(cb))
        ' An unknown table leaves the combo box empty instead of throwing, and clears the earlier
        ' items.
        LoadComboBoxItems(cb, "Name", "NoSuchTable", "")
        Assert.Equal(0, cb.Items.Count)
    End Sub

    <Fact>
    Public Sub CSTypesByBuildingAndCoolSystemOrder()
        FreshStart()
        Dim cb As New ComboBox
        ' The third argument picks the building type; type 4 has no rows, giving an empty list.
        LoadTypesCS("LightingTableCS", cb, 2)
        Assert.Equal("T8 Fluorescent Fixture|Compact Fluorescent Lamp|Metal Halide Fixture", Texts(cb))
        LoadTypesCS("LightingTableCS", cb, 3)
        Assert.Equal("T8 Fluorescent Fixture|Occupancy Sensor", Texts(cb))
        LoadTypesCS("LightingTableCS", cb, 4)
        Assert.Equal(0, cb.Items.Count)
        ' The cooling system order changes with the project year, and a measure type narrows the
        ' 2009 list to four systems.
        iProjectYear = 2004
        LoadCoolSystemType(cb)
        Assert.Equal("Packaged Single Zone|Split System|Water Source Heat Pump|Variable Air Volume|Absorption Chiller|" &
                     "Air Cooled Reciprocating Chiller|Water Cooled Centrifugal Chiller|Water Cooled Screw Chiller", Texts(cb))
        iProjectYear = 2009
        LoadCoolSystemType(cb)
        Assert.Equal("Variable Air Volume|Packaged Single Zone|Split System|Absorption Chiller|Water Source Heat Pump|" &
                     "Air Cooled Reciprocating Chiller|Water Cooled Centrifugal Chiller|Water Cooled Screw Chiller", Texts(cb))
        LoadCoolSystemType(cb, MeasureType.TYPE_COOLING_TOWER_VSD)
        Assert.Equal("Absorption Chiller|Water Source Heat Pump|Water Cooled Centrifugal Chiller|Water Cooled Screw Chiller", Texts(cb))
    End Sub

    <Fact>
    Public Sub MeasureNamesByYearMethodAndUtility()
        FreshStart()
        Dim spc As ApplicationType = ApplicationType.NORMAL_SPC
        ' Fixes the method to measured savings so only the utility and application type vary.
        Dim measured = Function(u As Utility, a As ApplicationType) MeasureNamesToStrArr(CalcMethod.METHOD_MEASURED_SAVINGS, u, a)
        Assert.Equal("Lighting|Lighting Control|HVAC|VSD|Air Compressor|General", Join(MeasureNamesToStrArr(CalcMethod.METHOD_CALC_SAVINGS, Utility.ALMELOR, spc), "|"))
        iProjectYear = 2002
        Assert.Equal(12, measured(Utility.ALMELOR, spc).Length)
        iProjectYear = 2003
        Assert.Equal("Cool Roof", measured(Utility.ALMELOR, spc)(4))
        iProjectYear = 2004
        Assert.Equal("Chiller VSD", measured(Utility.ALMELOR, spc)(4))
        iProjectYear = 2009
        Dim names As String() = measured(Utility.ALMELOR, spc)
        Assert.Equal(32, names.Length)
        ' The 2009 list must have no blank entries.
        Assert.DoesNotContain("", names)
        Assert.Equal("Fan System", names(30))
        Assert.Equal("Belravel Peak Lighting", measured(Utility.BELRAVEL, spc)(0))
        Assert.Equal("Jalnoria Demand Response", measured(Utility.JALNORIA, ApplicationType.JALNORIA_DR)(0))
        ' The peak lighting application type gives only its own measure.
        Assert.Equal("Belravel Peak Lighting", Join(measured(Utility.BELRAVEL, ApplicationType.BELRAVEL_PEAK_LIGHTING), "|"))
    End Sub

    <Fact>
    Public Sub MeasureNamesByCategorySuperUserAndPrescribed()
        FreshStart()
        ' Fixes install type to retrofit and application to normal SPC so only end use, method and
        ' utility vary.
        Dim names = Function(e As EndUseType, m As CalcMethod, u As Utility) Join(MeasureNamesToStrArr(e, m, InstallType.RETROFIT, u, ApplicationType.NORMAL_SPC), "|")
        ' The two placeholders are filled with entries that appear only for a BELRAVEL super user;
        ' an empty fill gives the ordinary list.
        Dim hvac As String = "HVAC|Chiller VSD|Process Chiller|Cooling Tower VSD|HVAC (Engage)|{0}Cooling Tower VSD (Engage)|{1}Other HVAC"
        iDefaultProgramType = ProgramType.BELRAVEL_SPC
        bBELRAVELSuper = False
        Assert.Equal(String.Format(hvac, "", ""), names(EndUseType.HVAC_I, CalcMethod.METHOD_GENERAL, Utility.BELRAVEL))
        bBELRAVELSuper = True
        Assert.Equal(String.Format(hvac, "HVAC Split WSHP (Engage)|", "HVAC Split AC (Engage)|HVAC Split HP (Engage)|"), names(EndUseType.HVAC_I, CalcMethod.METHOD_GENERAL, Utility.BELRAVEL))
        bBELRAVELSuper = False
        iDefaultProgramType = ProgramType.UNKNOWN
        ' Prescribed lighting measures differ by utility: each utility gets its own subset.
        Assert.Equal("Lighting|Lighting Control|Retrofit T5 Lighting", names(EndUseType.LIGHTING, CalcMethod.METHOD_PRESCRIBED, Utility.JALNORIA))
        Assert.Equal("Lighting|Integral Ballast CMH Lamp", names(EndUseType.LIGHTING, CalcMethod.METHOD_PRESCRIBED, Utility.ALMELOR))
        Assert.Equal("Lighting|Lighting Control|Integral Ballast CMH Lamp|Retrofit T5 Lighting", names(EndUseType.LIGHTING, CalcMethod.METHOD_PRESCRIBED, Utility.BELRAVEL))
    End Sub

    <Fact>
    Public Sub CalcMethodsKeepSelectedText()
        iProjectYear = 2009
        iDefaultUtility = Utility.BELRAVEL
        Dim cb As New ComboBox
        ' The text is set before the list is filled so getCalcMethods can reselect it, giving
        ' index 1.
        cb.Text = "Estimation Software (SPC)"
        getCalcMethods(cb, MeasureType.TYPE_LIGHTING, True, False)
        Assert.StartsWith("Itemized (Express Efficiency)|Estimation Software (SPC)|Engineering Calculations (SPC)", Texts(cb))
        Assert.Equal(1, cb.SelectedIndex)
        ' The fourth argument set True moves the selection to the first item instead.
        getCalcMethods(cb, MeasureType.TYPE_LIGHTING, True, True)
        Assert.Equal(0, cb.SelectedIndex)
        ' With the third argument False the list is left empty.
        getCalcMethods(cb, MeasureType.TYPE_LIGHTING, False, True)
        Assert.Equal(0, cb.Items.Count)
    End Sub

    <Fact>
    Public Sub CalculatorMeasuresAndCalcMethodList()
        FreshStart()
        ' With no measures in the final database the result is Nothing, not an empty array.
        Assert.Null(CalcMeasureToStrArr())
        Final2009.Execute("INSERT INTO Measure (ID, Name, MeasureTypeID) VALUES (1, 'Lamps', 1), (2, 'Measure', 2), (3, ' ', 3), (4, 'Chiller', 16)")
        Final2009.Execute("INSERT INTO ProjectMeasure (ProjectID, MeasureID) VALUES (0, 1), (0, 2), (0, 3), (0, 4)")
        ' Rows named "Measure" or blank are dropped; the rest read as name, " - ", then the
        ' measure type's name.
        Assert.Equal("Lamps - Lighting|Chiller - Chiller VSD", Join(CalcMeasureToStrArr(), "|"))
        iDefaultUtility = Utility.BELRAVEL
        Assert.Equal("Estimation Software (SPC)|Engineering Calculations (SPC)|Itemized (Express Efficiency)", Join(CalcMethodStrArr(Utility.BELRAVEL, EndUseType.LIGHTING), "|"))
        iAppState = ApplicationState.APP_CALC
        ' In the calculator state the lists shrink to one method each, chosen by utility and end
        ' use.
        Assert.Equal("Estimation Software (SPC)", Join(CalcMethodStrArr(Utility.JALNORIA, EndUseType.LIGHTING), "|"))
        Assert.Equal("Itemized (Express Efficiency)", Join(CalcMethodStrArr(Utility.BELRAVEL, EndUseType.PEAK_LIGHTING), "|"))
    End Sub

    <Fact>
    Public Sub EndUseTextRoundTrip()
        FreshStart()
        iDefaultProgramType = ProgramType.BELRAVEL_SPC
        iDefaultIncentiveProgram = IncentiveProgram.BELRAVEL_SPC
        ' The currency text is built with Format so the expectation follows the current culture.
        Assert.Equal("(@ " & Format(0.05, "Currency") & " kWh/yr)  Lighting", EndUseTypeIDToStr(EndUseType.LIGHTING))
        Assert.Contains("Therm/yr)  Gas", EndUseTypeIDToStr(EndUseType.GAS))
        ' Each end use from LIGHTING to MARKET_TRANSFORMATION_GAS must map back to itself from its
        ' own text.
        For e As EndUseType = EndUseType.LIGHTING To EndUseType.MARKET_TRANSFORMATION_GAS
            Assert.Equal(e, EndUseTypeStrToID(EndUseTypeIDToStr(e)))
        Next
    End Sub

    <Fact>
    Public Sub InstallTypesAndCategoriesPerUtility()
        FreshStart()
        Dim ms As CalcMethod = CalcMethod.METHOD_MEASURED_SAVINGS
        iDefaultUtility = Utility.ALMELOR
        Assert.Equal("Retrofit (Same Load / Production)", Join(InstallTypeStrArr(EndUseType.LIGHTING, ms), "|"))
        ' Other end use with the prescribed method offers a single install type, while measured
        ' savings offer three for this utility.
        Assert.Equal(1, InstallTypeStrArr(EndUseType.OTHER, CalcMethod.METHOD_PRESCRIBED).Length)
        Assert.Equal("Retrofit (Same Load / Production)|Retrofit (Increased Load / Production)|New Install", Join(InstallTypeStrArr(EndUseType.OTHER, ms), "|"))
        iDefaultUtility = Utility.JALNORIA
        Assert.Equal(2, InstallTypeStrArr(EndUseType.OTHER, ms).Length)
        ' Turns category names back into numeric end use IDs so the expected order can be written
        ' as numbers.
        Dim ids = Function(a As String()) Join(Array.ConvertAll(a, Function(s) CStr(CInt(EndUseTypeStrToID(s)))), ",")
        Assert.Equal("1,2,6,4", ids(CategoryStrArr(Utility.BELRAVEL)))
        Assert.Equal("1,2,6,3,4", ids(CategoryStrArr(Utility.JALNORIA)))
        ' The application list adds end uses 7 and 8 for ALMELOR but not for BELRAVEL.
        Assert.Equal("1,2,6,4", ids(ApplicationCategoryStrArr(Utility.BELRAVEL)))
        Assert.Equal("1,2,6,3,7,8,4", ids(ApplicationCategoryStrArr(Utility.ALMELOR)))
    End Sub

    <Fact>
    Public Sub SheetsAndEndUseOfMeasure()
        FreshStart()
        iProjectYear = 2003
        ' The sheet count for a measure type depends on the year; a type without sheets gives 0.
        Assert.Equal(4S, SheetsPerMeasure(MeasureType.TYPE_AIR_COMP))
        iProjectYear = 2009
        Assert.Equal(8S, SheetsPerMeasure(MeasureType.TYPE_AIR_COMP))
        Assert.Equal(9S, SheetsPerMeasure(MeasureType.TYPE_FAN_SYSTEM))
        Assert.Equal(0S, SheetsPerMeasure(MeasureType.TYPE_FOOD_SVC))
        ' Two type-0 measures, one with a GeneralMeasure row and one without, plus a type with no
        ' mapping.
        Working2009.Execute("INSERT INTO Measure (ID, Name, MeasureTypeID) VALUES (1, 'Custom', 0), (2, 'Lamps', 1), (3, 'Lost', 0), (4, 'Odd', 99)")
        Working2009.Execute("INSERT INTO GeneralMeasure (ID, EndUseID) VALUES (1, 3)")
        ' A type-0 measure takes its end use from GeneralMeasure; without a row it gives -2, and
        ' an unmapped type gives -3.
        Assert.Equal(3S, GetEndUseID(1))
        Assert.Equal(1S, GetEndUseID(2))
        Assert.Equal(-2S, GetEndUseID(3))
        Assert.Equal(-3S, GetEndUseID(4))
    End Sub

    <Fact>
    Public Sub EfficiencyConversionsBothWays()
        ' kW/ton and EER are related by 12: 12 EER is 1 kW/ton and back again.
        Assert.Equal(1.0, ConvertEff(12, EfficiencyUnits.EER, EfficiencyUnits.KW_PER_TON), 9)
        Assert.Equal(12.0, ConvertEff(1, EfficiencyUnits.KW_PER_TON, EfficiencyUnits.EER), 9)
        ' SEER 10 is expected to convert to 9 EER; converting a unit to itself returns the value
        ' unchanged.
        Assert.Equal(9.0, ConvertEff(10, EfficiencyUnits.SEER, EfficiencyUnits.EER), 9)
        Assert.Equal(5.0, ConvertEff(5, EfficiencyUnits.EER, EfficiencyUnits.EER))
        ' An unsupported pair such as IPLV to EER gives 0, and so does a zero input.
        Assert.Equal(0.0, ConvertEff(10, EfficiencyUnits.IPLV, EfficiencyUnits.EER))
        Assert.Equal(0.0, ConvertEff(0, EfficiencyUnits.KW_PER_TON, EfficiencyUnits.EER))
    End Sub

    <Fact>
    Public Sub TimeTextEdges()
        ' Fractions of an hour become minutes: 0.75 x 60 = 45; 5.999 gives 59.94 minutes, shown
        ' truncated as 59; negatives give "0:00".
        Assert.Equal("5:45", Float2Time(5.75))
        Assert.Equal("5:59", Float2Time(5.999))
        Assert.Equal("0:00", Float2Time(-1))
        Assert.Equal(5.5, Time2Float("5:30"))
        ' Without a colon the last two digits are minutes, so "530" reads as 5:30 and "45" as 0
        ' hours.
        Assert.Equal(5.5, Time2Float("530"))
        Assert.Equal(0.0, Time2Float("45"))
        ' A single minute digit counts as minutes: 5 + 3 / 60 = 5.05.
        Assert.Equal(5.05, Time2Float("5:3"), 9)
        Assert.Equal(8.0, Time2Float("8:"))
        ' Sixty minutes is accepted and carries into the hour, while 24 hours or more, or 61
        ' minutes, gives -1.
        Assert.Equal(2.0, Time2Float("1:60"))
        Assert.Equal(-1.0, Time2Float("24:30"))
        Assert.Equal(-1.0, Time2Float("1:61"))
    End Sub

    <Fact>
    Public Sub SafeConversionsOfNullField()
        FreshStart()
        ' Row 1 has NULL name and cost so the Safe conversions can be shown returning 0 or "".
        Working2009.Execute("INSERT INTO Measure (ID, Name, Cost) VALUES (1, NULL, NULL), (2, 'Lamps', 2.5)")
        Dim rs As ADODB.Recordset = Working2009.Execute("SELECT Name, Cost FROM Measure ORDER BY ID")
        Assert.Equal(0, SafeCInt(rs.Fields("Cost")))
        Assert.Equal(0.0, SafeCDbl(rs.Fields("Cost")))
        Assert.Equal("", SafeCStr(rs.Fields("Name")))
        rs.MoveNext()
        ' A non-null 2.5 gives 2 as an integer and 2.5 as a double.
        Assert.Equal(2, SafeCInt(rs.Fields("Cost")))
        Assert.Equal(2.5, SafeCDbl(rs.Fields("Cost")))
    End Sub

    <Fact>
    Public Sub BoilerRulesAtBreakpoints()
        Dim space As BoilerApplication = BoilerApplication.REPLACE_SPACE_HEAT_BOILER
        Dim proc As BoilerApplication = BoilerApplication.REPLACE_PROCESS_BOILER
        ' The standard efficiency steps up at 300000 for space heat and 2500000 for process
        ' boilers; the second argument 3 gives 0.
        Assert.Equal(75.0, GetBoilerStdEffccy(space, 1, 299999))
        Assert.Equal(80.0, GetBoilerStdEffccy(space, 1, 300000))
        Assert.Equal(75.0, GetBoilerStdEffccy(proc, 1, 2499999))
        Assert.Equal(80.0, GetBoilerStdEffccy(proc, 1, 2500000))
        Assert.Equal(75.0, GetBoilerStdEffccy(proc, 2, 300000))
        Assert.Equal(0.0, GetBoilerStdEffccy(proc, 3, 300000))
        ' The efficiency type follows the same breakpoint: AFUE below 300000 for space heat,
        ' Combustion at it.
        Assert.Equal("AFUE", GetBoilerEfficiencyTypeStr(space, 1, 299999))
        Assert.Equal("Combustion", GetBoilerEfficiencyTypeStr(space, 1, 300000))
        Assert.Equal("Thermal", GetBoilerEfficiencyTypeStr(proc, 2, 2499999))
        Assert.Equal("", GetBoilerEfficiencyTypeStr(proc, 3, 300000))

        FreshStart()
        ' Rows 1 and 2 share application 3, two boilers and the floor area but differ in output;
        ' row 3 uses application 1.
        Working2009.Execute("INSERT INTO BoilerDetail (ID, Application, OutputBtuP, NumOfBoilerP, BuildingSize) VALUES " &
                            "(1, 3, 40000, 2, 10000), (2, 3, 50000, 2, 10000), (3, 1, 40000, 2, 10000)")
        Dim msg As String = GetBoilerSizeDisparityMsg(1)
        ' The total output shown is 40000 x 2 = 80000 Btu/hr.
        Assert.StartsWith("WARNING: It appears that the designated boiler (" & Format(80000, "#,##0") & " Btu/hr) is undersized", msg)
        Assert.Contains("(" & Format(10000, "#,##0") & " sq.ft.)", msg)
        ' Row 2 at 100000 total, row 3 with another application and the missing row 9 all give no
        ' warning.
        Assert.Null(GetBoilerSizeDisparityMsg(2))
        Assert.Null(GetBoilerSizeDisparityMsg(3))
        Assert.Null(GetBoilerSizeDisparityMsg(9))
    End Sub

    <Fact>
    Public Sub SimplePaybackBothForms()
        ' (10000 - 3000) / 2000 = 3.5 years.
        Assert.Equal(3.5, CalculateSimplePayback(10000, 3000, 2000, MeasureType.TYPE_LIGHTING, CalcMethod.METHOD_MEASURED_SAVINGS), 9)
        ' Here the 6000 incentive counts as 5000, so (10000 - 5000) / 2000 = 2.5, the same 5000
        ' paid in the database case below.
        Assert.Equal(2.5, CalculateSimplePayback(10000, 6000, 2000, MeasureType.TYPE_LIGHTING, CalcMethod.METHOD_MEASURED_SAVINGS), 9)

        FreshStart()
        Working2009.Execute("INSERT INTO Project (ID, Name, ElectricRate) VALUES (5, 'Plant', 0.12)")
        Working2009.Execute("INSERT INTO ProjectMeasure (ProjectID, MeasureID) VALUES (5, 1)")
        Working2009.Execute("INSERT INTO Measure (ID, Name, MeasureTypeID, CalcMethod, Cost, Incentive, SavedKWh) VALUES (1, 'Lamps', 1, 2, 10000, 6000, 50000)")
        ' Savings 50000 kWh x 0.12 = 6000 a year; incentive paid 5000 after the 1000 adjustment.
        Assert.Equal(5000.0 / 6000.0, CalculateSimplePayback(1), 9)
    End Sub

    <Fact>
    Public Sub MD5HashAndVerify()
        ' The well-known MD5 of "abc", given in lowercase hex.
        Dim h As String = GetMD5Hash("abc")
        Assert.Equal("900150983cd24fb0d6963f7d28e17f72", h)
        Assert.True(VerifyMD5Hash("abc", h))
        ' Verification is case-sensitive: the upper-case hex string does not match.
        Assert.False(VerifyMD5Hash("abc", h.ToUpper))
        Assert.False(VerifyMD5Hash("abd", h))
    End Sub

    <Fact>
    Public Sub RunEngageStoresMeasureResults()
        FreshStart()
        Working2009.Execute("INSERT INTO Measure (ID, Name, MeasureTypeID, SavedKWh, SavedKW, SavedTherms) VALUES (1, 'Split AC', 51, 5000, 3, 10)")
        ' The measure type 51 row is run with no form; RunEngage is expected to return True and
        ' zero the three savings fields.
        Assert.True(RunEngage(1, Nothing))
        ' The last argument -1 would be returned if the row were missing, so 0 shows the fields
        ' were reset.
        Assert.Equal(0.0, LookupFloatField("SavedKWh + SavedKW + SavedTherms", "Measure", "ID=1", -1))
    End Sub

    <Fact>
    Public Sub UtilityEconomizerAndTowerFanLookups()
        FreshStart()
        Assert.Equal("BELRAVEL", UtilityIDToName(Utility.BELRAVEL))
        Assert.Equal(Utility.ALMELOR, UtilityNameToID("ALMELOR"))
        Assert.Equal(Utility.JALNORIA, UtilityFullNameToID(UtilityIDToFullName(Utility.JALNORIA)))
        Assert.Equal("http://www.example.com/almelor", UtilityIDToURL(Utility.ALMELOR))
        Assert.Equal("Unknown", UtilityIDToName(Utility.UNKNOWN))
        Assert.Equal("Unknown", UtilityIDToURL(CType(9, Utility)))
        ' Names with an apostrophe are simply unknown rather than breaking the lookup.
        Assert.Equal(Utility.UNKNOWN, UtilityNameToID("O'Brien"))
        Assert.Equal("Integrated", EconomizerTypeToStr(EconomizerType.INTEGRATED))
        Assert.Equal(EconomizerType.NONINTEGRATED, EconomizerStrToType("Nonintegrated"))
        ' Out-of-range enum values and unknown names map to "None" and the NONE member.
        Assert.Equal("None", EconomizerTypeToStr(CType(7, EconomizerType)))
        Assert.Equal(EconomizerType.NONE, EconomizerStrToType("Dual's"))
        Assert.Equal("Squirrel Cage", TowerFanTypeToStr(CoolingTowerFanType.SQUIRREL_CAGE))
        Assert.Equal(CoolingTowerFanType.CENTRIFUGAL, TowerFanStrToType("Centrifugal"))
        Assert.Equal("None", TowerFanTypeToStr(CType(9, CoolingTowerFanType)))
        Assert.Equal(CoolingTowerFanType.NONE, TowerFanStrToType("Belt"))
    End Sub

    <Fact>
    Public Sub ProgramNameByUtilityAndProgram()
        FreshStart()
        iProjectYear = 2009
        iDefaultUtility = Utility.BELRAVEL
        iDefaultIncentiveProgram = IncentiveProgram.BELRAVEL_SPC
        ' The program name follows both the utility and the incentive program, and includes the
        ' project year where shown.
        Assert.Equal("Standard Performance Contract Program 2009", CurrentProgramName())
        iDefaultIncentiveProgram = IncentiveProgram.BELRAVEL_COMMUNITY_BREA
        Assert.Equal("Energy Efficiency Program - Community - Brea", CurrentProgramName())
        iDefaultIncentiveProgram = IncentiveProgram.BELRAVEL_INSTITUTIONAL_CCC
        Assert.Equal("Energy Efficiency Program - CCC", CurrentProgramName())
        iDefaultUtility = Utility.JALNORIA
        iDefaultIncentiveProgram = IncentiveProgram.JALNORIA_SPC
        Assert.Equal("Nonresidential Retrofit - Demand Response 2009", CurrentProgramName())
    End Sub

    <Fact>
    Public Sub NewGUIDLayout()
        Dim g As String = MakeNewGUID()
        ' Upper-case hex in 8-4-4-4-12 groups, with the version digit 4 and a variant digit of 8,
        ' 9, A or B.
        Assert.Matches("^[0-9A-F]{8}-[0-9A-F]{4}-[0-9A-F]{2}4[0-9A-F]-[89AB][0-9A-F]{3}-[0-9A-F]{12}$", g)
        Assert.NotEqual(g, MakeNewGUID())
    End Sub

    <Fact>
    Public Sub ClearCalcResultsZeroesFields()
        ' The structure is boxed so FieldInfo.SetValue changes the boxed copy; setting fields on
        ' an unboxed value would change only a temporary copy.
        Dim boxed As Object = New CalcResults.CALC_RESULTS
        For Each f As Reflection.FieldInfo In GetType(CalcResults.CALC_RESULTS).GetFields()
            f.SetValue(boxed, 5.0)
        Next
        ' Unboxing gives a copy with every field at 5.0, which ClearCalcResults must set back to
        ' zero.
        Dim r As CalcResults.CALC_RESULTS = boxed
        ClearCalcResults(r)
        For Each f As Reflection.FieldInfo In GetType(CalcResults.CALC_RESULTS).GetFields()
            Assert.Equal(0.0, CDbl(f.GetValue(r)))
        Next
    End Sub

End Class
