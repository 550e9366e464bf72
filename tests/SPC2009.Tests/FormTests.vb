''' <summary>
''' Exercises the program's form helpers against a small form built here: TestEntryForm carries a
''' header frame holding five named labels, required-field controls in enabled, disabled and hidden
''' states, and a two-element txtQty control array kept in QtyArray's index-keyed list. Most tests
''' begin with FreshStart, then set shared globals such as the project year, utility or incentive
''' program and insert rows through Working2009.Execute before calling the code under test. Message
''' boxes are answered by AnswerNextDialog, which arms a reply and returns a function giving the
''' text that box showed, while WhenShown drives the controls of a matched dialog. Shared default
''' form instances are disposed at the end of a test so later tests do not meet them.
''' </summary>
Public Class QtyArray
    Inherits Microsoft.VisualBasic.Compatibility.VB6.BaseControlArray
End Class

''' <summary>
''' A data-entry form with the header controls, required fields and a control array txtQty(1..2).
''' </summary>
Public Class TestEntryForm
    Inherits Form

    ''' <summary>
    ''' The 600 width gives SetFormHeader a frame to place its labels in; the header label positions
    ''' checked later depend on it.
    ''' </summary>
    Public fraHeader As New GroupBox With {.Name = "fraHeader", .Width = 600}
    Public txtName As New TextBox With {.Name = "txtName"}
    Public txtNote As New TextBox With {.Name = "txtNote"}
    ''' <summary>
    ''' Disabled on purpose: the required-field check is expected to pass over it even though its
    ''' StepByStep row marks it required.
    ''' </summary>
    Public cboType As New ComboBox With {.Name = "cboType", .Enabled = False}
    ''' <summary>
    ''' Hidden on purpose, so the required-field check also skips it despite its row being required.
    ''' </summary>
    Public txtHidden As New TextBox With {.Name = "txtHidden", .Visible = False}
    ''' <summary>
    ''' Holds the two quantity boxes by index so the form can expose them as a control array named
    ''' txtQty.
    ''' </summary>
    Private m_txtQty As New QtyArray

    ''' <summary>
    ''' Lets callers write f.txtQty(1), which goes through the default Item property of
    ''' BaseControlArray.
    ''' </summary>
    Public ReadOnly Property txtQty() As QtyArray
        Get
            Return m_txtQty
        End Get
    End Property

    Public Sub New()
        Name = "frmTestEntry"
        ' These are the label names the header code looks up by name; each is 200 wide, which
        ' feeds the expected Left positions.
        For Each s As String In New String() {"lblFormTitle", "lblSheetID", "lblProjName", "lblProjSponsor", "lblSubmitLevel"}
            fraHeader.Controls.Add(New Label With {.Name = s, .Width = 200})
        Next
        ' The quantity boxes are added separately below so they stay unnamed and are reached only
        ' through the control array.
        Controls.AddRange(New Control() {fraHeader, txtName, txtNote, cboType, txtHidden})
        ' Indices start at 1, so the array's LBound is 1 and UBound is 2.
        For i As Short = 1 To 2
            Dim t As New TextBox
            Controls.Add(t)
            m_txtQty.SetIndex(t, i)
        Next
    End Sub

End Class

''' <summary>
''' Jobs that rest on the forms and form helpers.
''' </summary>
Public Class FormTests

    <Fact>
    Public Sub ManualSectionsOpenInHelpViewer()
        ' Resets shared state before globals such as the project year and utility are set for the
        ' manual lookups.
        FreshStart()
        iProjectYear = 2009
        iDefaultUtility = Utility.JALNORIA
        Dim list() As String = ManualSectionToStrArr()
        Assert.Equal(16, list.Length)
        Assert.Equal("S1. NRR Program Overview and Policies", list(0))
        iDefaultUtility = Utility.BELRAVEL
        Assert.Equal(15, ManualSectionToStrArr().Length)
        ' A year with no manual gives a one-element placeholder list rather than an empty array.
        Assert.Equal(New String() {"<Currently no manual available>"}, ManualSectionToStrArr(2008))

        Dim f As New Form
        iDefaultUtility = Utility.JALNORIA
        getManualSection("Index", f)
        ' getManualSection opens the shared help viewer instance, so its file name, caption and
        ' visibility are read from DefInstance.
        Dim viewer As frmHelpViewer = frmHelpViewer.DefInstance
        Assert.Equal(sManualDir & "JALNORIA\VELLALIX Index.pdf", viewer.FileName)
        ' The stored path uses backslashes; they are turned into forward slashes so File.Exists
        ' can resolve it where '/' is the separator.
        Assert.True(File.Exists(viewer.FileName.Replace("\", "/")))
        Assert.Equal("VELLALIX Index.pdf", viewer.Text)
        Assert.True(viewer.Visible)

        ' Arms an automatic OK for the next message box; the returned function later yields the
        ' text that box displayed.
        Dim shown = AnswerNextDialog("OK")
        ' An unknown section name leads to a message instead of opening a file.
        getManualSection("Z. No such section", f)
        Assert.Contains("This manual section is not yet available", shown())

        iDefaultUtility = Utility.BELRAVEL
        ' For this utility the help button opens the software instructions manual, whatever
        ' control name is passed.
        HandleHelpButton(f, "txtName")
        Assert.Equal(sManualDir & "BELRAVEL\BELRAVEL 4.0 Software Instructions.pdf", viewer.FileName)
        Assert.True(File.Exists(viewer.FileName.Replace("\", "/")))
        viewer.Dispose()
        f.Dispose()
    End Sub

    <Fact>
    Public Sub RequiredFieldsListedAndConfirmed()
        FreshStart()
        ' Registers the test form by its Name so its StepByStep rows below can be matched to its
        ' controls.
        Working2009.Execute("INSERT INTO Forms (ID, Name) VALUES (900, 'frmTestEntry')")
        ' The doubled ampersand and the '#' in the descriptions are expected to come back as a
        ' single '&' and as the control array index respectively.
        Working2009.Execute("INSERT INTO StepByStep (ID, FormID, Name, Description, Required) VALUES " & _
            "(1, 900, 'txtName', 'Owner && site', 1), (2, 900, 'txtNote', 'Note', 0), (3, 900, 'cboType', 'Type', 1), " & _
            "(4, 900, 'txtHidden', 'Hidden', 1), (5, 900, 'txtQty', 'Quantity #', 1)")
        Dim f As New TestEntryForm
        ' Only the second quantity box is left empty, so the array reports just "Quantity 2".
        f.txtQty(1).Text = "5"
        ' Optional txtNote, disabled cboType and hidden txtHidden are all left out; the two
        ' missing descriptions are joined by a comma.
        Assert.Equal("Owner & site,Quantity 2", GetMissingFields(f))
        ' Building the list must not show the form.
        Assert.False(f.Visible)

        Dim shown = AnswerNextDialog("Yes")
        ' Answering Yes to the missing-fields prompt lets CheckRequired return True despite the
        ' gap.
        Assert.True(CheckRequired(f))
        Assert.Contains("Owner & site", shown())

        ' Nothing missing: no dialog, so the "No" answerer stays armed for the last call.
        f.txtName.Text = "Harbor"
        f.txtQty(2).Text = "3"
        shown = AnswerNextDialog("No")
        Assert.True(CheckRequired(f))
        Assert.Null(shown())
        ' Emptying the name again makes the prompt appear and take the armed No, so CheckRequired
        ' returns False.
        f.txtName.Text = ""
        Assert.False(CheckRequired(f))
        Assert.Contains("Owner & site", shown())
        f.Dispose()
    End Sub

    <Fact>
    Public Sub FormHeaderShowsProjectAndSponsor()
        FreshStart()
        ' The incentive program decides the window caption prefix; the submit level decides the
        ' lblSubmitLevel text.
        iDefaultIncentiveProgram = IncentiveProgram.JALNORIA_SPC
        iSubmitLevel = SubmittalLevel.SUBMIT_APP
        Working2009.Execute("INSERT INTO Project (ID, Name) VALUES (1, 'Smith & Sons')")
        Working2009.Execute("INSERT INTO Sponsor (ID, Name) VALUES (1, 'A & B Energy')")
        Dim f As New TestEntryForm
        SetFormHeader(f, "Lighting Measure", "Sheet 3")
        ' Looks up the header labels by name even though they sit inside fraHeader rather than
        ' directly on the form.
        Dim lbl = Function(s As String) GetControlByName(f, s)
        Assert.Equal("SPC2009 - " & sCurrentDatabaseFile, f.Text)
        Assert.Equal("Lighting Measure", lbl("lblFormTitle").Text)
        ' 200 matches the 200-wide label centred in the 600-wide frame: (600 - 200) / 2 = 200.
        Assert.Equal(200, lbl("lblFormTitle").Left)
        Assert.Equal("Sheet 3", lbl("lblSheetID").Text)
        ' The ampersand is doubled so the label shows a literal '&' instead of treating it as a
        ' mnemonic prefix.
        Assert.Equal("Smith && Sons", lbl("lblProjName").Text)
        Assert.Equal(396, lbl("lblProjName").Left)
        Assert.Equal("A && B Energy", lbl("lblProjSponsor").Text)
        Assert.Equal("Application", lbl("lblSubmitLevel").Text)

        iDefaultIncentiveProgram = IncentiveProgram.BELRAVEL_COMMUNITY_BREA
        SetFormHeader(f, "Lighting Measure", "Sheet 3")
        ' Switching the incentive program changes only the caption; the program name is inserted
        ' before the database file name.
        Assert.Equal("SPC2009 - Energy Efficiency Partnership " & sCurrentDatabaseFile, f.Text)
        ' Header setup can bring up the shared start screen instance, so it is disposed to keep
        ' later tests clear of it.
        frmStartScreen.DefInstance.Dispose()
        f.Dispose()
    End Sub

    <Fact>
    Public Sub AbleAndEnableControlSetStateAndColours()
        Dim f As New Form
        ' The check box starts yellow so the later call can show that its back colour is left
        ' alone.
        Dim cmd As New Button, cbo As New ComboBox, txt As New TextBox, chk As New CheckBox With {.BackColor = Drawing.Color.Yellow}
        Dim pnl As New Panel, cmdInner As New Button
        pnl.Controls.Add(cmdInner)
        f.Controls.AddRange(New Control() {cmd, cbo, txt, chk, pnl})
        ' Able(False) is expected to disable buttons and combo boxes on the form itself but leave
        ' text boxes enabled and not reach the button inside the panel.
        Able(f, False)
        Assert.False(cmd.Enabled)
        Assert.False(cbo.Enabled)
        Assert.True(txt.Enabled)
        Assert.True(cmdInner.Enabled)
        Able(f, True)
        Assert.True(cmd.Enabled)

        EnableControl(txt, False, Drawing.Color.Red)
        Assert.False(txt.Enabled)
        Assert.Equal(Drawing.Color.Red, txt.BackColor)
        EnableControl(txt, True)
        Assert.True(txt.Enabled)
        ' Compared by ARGB value because a named colour and an equal unnamed colour are not Equal
        ' in System.Drawing.
        Assert.Equal(Drawing.Color.White.ToArgb, txt.BackColor.ToArgb)
        EnableControl(txt, False)
        ' With no colour given, a disabled text box is expected to turn Gainsboro.
        Assert.Equal(Drawing.Color.Gainsboro, txt.BackColor)
        EnableControl(chk, False, Drawing.Color.Red)
        Assert.False(chk.Enabled)
        ' A check box keeps its own back colour even when a colour is passed; only its enabled
        ' state changes.
        Assert.Equal(Drawing.Color.Yellow, chk.BackColor)
        f.Dispose()
    End Sub

    <Fact>
    Public Sub PositionFormCentresOrKeepsPlacement()
        FreshStart()
        Dim f As New Form With {.StartPosition = FormStartPosition.Manual, .Size = New Drawing.Size(300, 200)}
        iPromptCenterX = 500
        iPromptCenterY = 400
        ' Centring on the prompt point: (500 - 300 / 2, 400 - 200 / 2) = (350, 300).
        PositionForm(f, True)
        Assert.Equal(New Drawing.Point(350, 300), f.Location)

        ' A showCmd of -1 is taken as no saved placement, so the form is centred on the primary
        ' screen's working area.
        iMainPlacement.showCmd = -1
        PositionForm(f, False)
        Dim wa As Drawing.Rectangle = Screen.PrimaryScreen.WorkingArea
        ' Mirrors the centring arithmetic so the expectation holds on any screen size.
        Assert.Equal(New Drawing.Point(wa.X + CInt((wa.Width - f.Width) / 2), wa.Y + CInt((wa.Height - f.Height) / 2)), f.Location)

        ' A saved placement goes to SetWindowPlacement (the stand-in moves nothing), not the centre.
        iMainPlacement.showCmd = 1
        f.Location = New Drawing.Point(10, 20)
        PositionForm(f, False)
        Assert.Equal(New Drawing.Point(10, 20), f.Location)
        f.Dispose()
    End Sub

    <Fact>
    Public Sub ExitConfirmationGoesToMainWindow()
        FreshStart()
        Dim f As New Form
        f.Show()
        Dim shown = AnswerNextDialog("Cancel")
        ' Cancel on the exit prompt keeps the form open and returns False.
        Assert.False(HandleQueryUnload(f))
        Assert.Contains("Are you sure you wish to exit?", shown())
        Assert.True(f.Visible)

        Dim main As frmStartScreen = frmStartScreen.DefInstance
        ' With unsaved changes the form is expected to be hidden and the main window shown
        ' instead, and HandleQueryUnload still returns False.
        bModified = True
        AnswerNextDialog("OK")
        Assert.False(HandleQueryUnload(f))
        Assert.False(f.Visible)
        Assert.True(main.Visible)

        ' With nothing modified, OK closes out: True is returned, the form is hidden and the main
        ' window disposed.
        bModified = False
        f.Show()
        AnswerNextDialog("OK")
        Assert.True(HandleQueryUnload(f))
        Assert.False(f.Visible)
        Assert.True(main.IsDisposed)
        f.Dispose()
    End Sub

    <Fact>
    Public Sub TypedInputFilters()
        Dim k As Short = Asc("7")
        ' k is passed by reference and is set to 0 when the keystroke is rejected; a digit passes
        ' unchanged.
        TBIntegerOnly("12", k)
        Assert.Equal(Asc("7"), k)
        k = Asc("a")
        TBIntegerOnly("12", k)
        Assert.Equal(0, k)
        ' ASCII 8 is backspace, which passes so the user can still edit.
        k = 8
        TBIntegerOnly("12", k)
        Assert.Equal(8, k)

        k = Asc("0")
        ' "20:0" still has room for a last minute digit; once "20:00" is complete any further
        ' digit is refused.
        TBTimeOnly("20:0", k)
        Assert.Equal(Asc("0"), k)
        TBTimeOnly("20:00", k)
        Assert.Equal(0, k)

        k = Asc(".")
        ' A first decimal point is accepted on empty text; a second one after "1." is refused.
        TBDoubleOnly("", k)
        Assert.Equal(Asc("."), k)
        TBDoubleOnly("1.", k)
        Assert.Equal(0, k)
    End Sub

    <Fact>
    Public Sub SubmittalFileChosenWhenThereIsRoom()
        FreshStart()
        Dim sChosen As String = Path.Combine(Path.GetTempPath, "spc_submittal_test.mdb")
        ' Removes any file left by an earlier run at the chosen path.
        File.Delete(sChosen)
        Dim sShownName As String = Nothing
        ' Waits for the dialog titled "Generate Submittal...", records the default name shown in
        ' its combo box, replaces it with the temp path and presses Save.
        WhenShown(Function(d) d.Text = "Generate Submittal...",
                  Sub(d)
                      Dim box As Control = d.Controls.OfType(Of ComboBox).First(Function(c) c.Text = "Blank2009.MDB")
                      sShownName = box.Text
                      box.Text = sChosen
                      d.Controls.OfType(Of Button).First(Function(b) b.Text = "Save").PerformClick()
                  End Sub)
        Assert.Equal(sChosen, getSubmittalFile("Blank2009.MDB"))
        Assert.Equal("Blank2009.MDB", sShownName)
        ' The dialog can leave a start screen instance behind, which is disposed here.
        frmStartScreen.DefInstance.Dispose()
    End Sub

    <Fact>
    Public Sub SubmittalReportNamesProjectAndMeasures()
        FreshStart()
        iProjectYear = 2009
        iDefaultUtility = Utility.JALNORIA
        ' The project, one measure and their link give the report a project name and a measure row
        ' to print.
        Working2009.Execute("INSERT INTO Project (ID, Name, ElectricRate) VALUES (5, 'Harbor Offices', 0.12)")
        Working2009.Execute("INSERT INTO Measure (ID, Name, MeasureTypeID, Cost, Incentive, SavedKWh) VALUES (1, 'Lamps', 1, 10000, 6000, 50000)")
        Working2009.Execute("INSERT INTO ProjectMeasure (ProjectID, MeasureID) VALUES (5, 1)")
        Dim f As New Form
        Dim sFile As String = Path.Combine(Path.GetTempPath, "spc_report_test.htm")
        ' The report viewer's message box is answered Close; its text should name the measure.
        Dim shown = AnswerNextDialog("Close")
        ShowSubmittal(f, sFile, 5)
        Dim sReport As String = File.ReadAllText(sFile)
        Assert.Contains("Nonresidential Retrofit - Demand Response 2009", sReport)
        Assert.Contains("Harbor Offices", sReport)
        Assert.Contains("<td>Lamps</td>", sReport)
        ' The saved kWh are printed with a thousands separator.
        Assert.Contains("50,000", sReport)
        Assert.Contains("Lamps", shown())
        ' The form's cursor must be back to default once the report is done.
        Assert.Equal(Cursors.Default, f.Cursor)
        File.Delete(sFile)
        frmSubmitViewer.DefInstance.Dispose()
        f.Dispose()
    End Sub

    <Fact>
    Public Sub FileNameCharacterChecks()
        ' Full paths with a drive colon are allowed, but a colon elsewhere or a '|' is not.
        Assert.False(bMyBadChars("C:\Projects\Plant 1.mdb"))
        Assert.True(bMyBadChars("C:\Projects\a:b.mdb"))
        Assert.True(bMyBadChars("Plant|1"))
        ' For bHasIllegalChars a plain file name passes, while a backslash or any colon fails.
        Assert.False(bHasIllegalChars("Plant 1.mdb"))
        Assert.True(bHasIllegalChars("Projects\Plant.mdb"))
        Assert.True(bHasIllegalChars("C:Plant"))
    End Sub

    <Fact>
    Public Sub ProjectTypeNamesAndValidity()
        ' The short project type name depends on the project year, so the year is set before each
        ' lookup.
        iProjType = ProjectType.PROJECT_LARGE
        iProjectYear = 2002
        Assert.Equal("Large Customer", getProjectTypeToStr())
        iProjectYear = 2009
        Assert.Equal(">=500 kW or 250,000 therms/year", getProjectTypeToStrFull())
        Assert.True(bIsValidProjectType())
        Assert.True(bIsValidProjectType(ProjectType.PROJECT_SMALL))
        ' PROJECT_NONE is invalid and has the name "Unknown".
        iProjType = ProjectType.PROJECT_NONE
        Assert.False(bIsValidProjectType())
        Assert.Equal("Unknown", getProjectTypeToStr())
    End Sub

    <Fact>
    Public Sub ProjectSizePromptReturnsChoice()
        FreshStart()
        iProjectYear = 2009
        Dim sPrompt As String = Nothing
        ' Answers the option dialog by picking the second option and pressing OK, keeping its
        ' prompt text for the check below.
        WhenShown(Function(d) TypeOf d Is frmOptionInput,
                  Sub(d)
                      Dim dlg As frmOptionInput = d
                      sPrompt = dlg.lblPrompt.Text
                      dlg.optOption2.Checked = True
                      dlg.cmdOK.PerformClick()
                  End Sub)
        Dim f As New Form
        Dim bOpt1 As Boolean = True
        Dim iResult As Short
        ' bOpt1 comes back False because the second option was chosen, and the OK result is both
        ' returned and written to iResult.
        Assert.Equal(CShort(MsgBoxResult.Ok), PrompProjectSize(bOpt1, f, "Index", iResult))
        Assert.False(bOpt1)
        Assert.Equal(CShort(MsgBoxResult.Ok), iResult)
        Assert.StartsWith("Enter Service Account/Agreement size", sPrompt)
        f.Dispose()
    End Sub

    <Fact>
    Public Sub NewerVersionAndDownloadsFromLoopback()
        ' Version strings are compared with the program's own version: "0.9" is older, "1.0.1"
        ' newer.
        Assert.False(NewerVersion("0.9"))
        Assert.True(NewerVersion("1.0.1"))

        ' Binding to port 0 makes the system pick a free loopback port; the listener is stopped at
        ' once and only its port number is kept.
        Dim probe As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        probe.Start()
        Dim sUrl As String = "http://127.0.0.1:" & CType(probe.LocalEndpoint, Net.IPEndPoint).Port & "/"
        probe.Stop()
        Dim data(2999) As Byte
        ' A fixed seed gives the same 3000 bytes each run, so the downloaded file can be compared
        ' byte for byte.
        Call New Random(1).NextBytes(data)
        Dim listener As New Net.HttpListener
        listener.Prefixes.Add(sUrl)
        listener.Start()
        Dim server As New Threading.Thread(Sub()
                                               Try
                                                   ' Serves exactly two requests, one per download
                                                   ' below; the empty Catch takes the exception raised
                                                   ' when the listener is stopped while waiting.
                                                   For i As Integer = 1 To 2
                                                       Dim ctx As Net.HttpListenerContext = listener.GetContext()
                                                       ' Only /version.txt gets the version text; any other
                                                       ' path gets the random bytes.
                                                       Dim body() As Byte = If(ctx.Request.Url.AbsolutePath = "/version.txt", Text.Encoding.UTF8.GetBytes("1.0.1"), data)
                                                       ctx.Response.OutputStream.Write(body, 0, body.Length)
                                                       ctx.Response.Close()
                                                   Next
                                               Catch
                                               End Try
                                           End Sub) With {.IsBackground = True}
        server.Start()
        Dim sDest As String = Path.Combine(Path.GetTempPath, "spc_download_test.bin")
        Try
            Assert.True(NewerVersion(DownloadFile(sUrl & "version.txt")))
            Assert.True(DownloadFile2(sUrl & "setup.bin", sDest))
            Assert.Equal(data, File.ReadAllBytes(sDest))
        Finally
            ' Stopping the listener ends a pending GetContext so the thread can finish; Join waits
            ' at most five seconds.
            listener.Stop()
            server.Join(5000)
        End Try

        ' With nothing listening, the text download gives an empty string and the file download
        ' gives False.
        Assert.Equal("", DownloadFile(sUrl & "version.txt", 2))
        Assert.False(DownloadFile2(sUrl & "setup.bin", sDest, 2))
        File.Delete(sDest)
    End Sub

End Class
