' Runs the program's MDI main window, which builds its menus, status strip and toolbar in code,
' finds the controller over USB, polls its real-time data every 500 ms and passes updates to the
' child windows that are visible. Configuration moves between three places. The controller is read
' by loadAllData and written by sendDataToECU. Binary tuning files are written by saveDatatoFile
' and read by ReadDataFromFile, and the two must mirror each other field for field. The third is
' the shared engineData structure that the child windows edit. Window bounds and open flags
' persist in saveWindow, which ReadConfigFile loads at Load and WriteConfigFile writes on Dispose.
' Shared flags such as ecuOnline, ecuInBootModeFlag and dataChangedFlag decide what
' updateStatusBar shows, which menus are enabled and whether polling runs.
Imports System.IO


Public Class frmMain
    ''' <summary>
    ''' The three stage windows are created with 0, 1 and 2, the same indexes that sendDataToECU
    ''' passes to writeStage. setupControllerType hides frmStageTwo when it turns stage(1) off.
    ''' </summary>
    Public frmStageOne As New frmStage(0)
    Public frmStageTwo As New frmStage(1)
    Public frmStageThree As New frmStage(2)

    Private myMenuStrip As MenuStrip

    Private menuFile As ToolStripMenuItem
    Private menuSave As ToolStripMenuItem
    Private menuOpen As ToolStripMenuItem
    Private menuExit As ToolStripMenuItem

    Private menuController As ToolStripMenuItem
    Private menuFindEcu As ToolStripMenuItem
    Private menuDiagnostics As ToolStripMenuItem

    Private menuTuning As ToolStripMenuItem
    Private menuConfig As ToolStripMenuItem
    Private menuStageOne As ToolStripMenuItem
    Private menuStageTwo As ToolStripMenuItem
    Private menuStageThree As ToolStripMenuItem

    Private menuDisplay As ToolStripMenuItem
    Private menuData As ToolStripMenuItem

    Private menuHelp As ToolStripMenuItem
    Private menuAbout As ToolStripMenuItem
    Private menuUploadCode As ToolStripMenuItem
    Private menuDataAcq As ToolStripMenuItem
    Private menuExtra As ToolStripMenuItem

    Private myStatusStrip As New StatusStrip
    Private statusOnline As ToolStripStatusLabel
    Private statusBattery As ToolStripStatusLabel
    Private statusBoardTemperature As ToolStripStatusLabel
    Private statusOverCurrent As ToolStripStatusLabel
    Private statusDataAcq As ToolStripStatusLabel

    ''' <summary>
    ''' This is the real-time poll timer. setupForm replaces this instance and sets its interval.
    ''' updateStatusBar and myTimer_tick decide when it runs.
    ''' </summary>
    Public myTimer As New Timer
    ''' <summary>
    ''' Counts 100 ms ticks for Delay, which sets its interval on each call.
    ''' </summary>
    Private delayTimer As New Timer

    ''' <summary>
    ''' Any argument equal to -t, in any letter case, turns on superUserFlag. The flag shows or
    ''' hides the Data Acquisition and Extra menu items, so this must run after setupForm has
    ''' created them, as it does from frmMain_Load.
    ''' </summary>
    Private Sub CheckForCommandLineArgs()
        Dim myArgs As String()
        Dim i As Integer
        Dim temp As String

        myArgs = System.Environment.GetCommandLineArgs()
        superUserFlag = False
        For i = 0 To UBound(myArgs)
            temp = myArgs(i).ToLower
            If (temp = "-t") Then superUserFlag = True
        Next
        menuDataAcq.Visible = superUserFlag
        menuExtra.Visible = superUserFlag
        If (superUserFlag = True) Then myMsgBox("Test Mode Enabled", myMsgBoxType.Ok)

    End Sub

    ''' <summary>
    ''' The construction order matters. The driver checks set usbDriverLoadedFlag and ecuOnline
    ''' first. InitializeComponent then creates the designer controls. The title is chosen from the
    ''' driver state, and setupForm builds the menus and status strip that the later handlers use.
    ''' </summary>
    Public Sub New()

        Dim tempString As String

        ' The managed wrapper is looked for in the program's own folder, where it is loaded from,
        ' whatever the working directory. If it is missing, End terminates the process. A missing
        ' native FTD2XX.DLL in the system folder only blocks communication.
        If My.Computer.FileSystem.FileExists(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "FTD2XX_NET.dll")) Then
            tempString = Environment.GetFolderPath(Environment.SpecialFolder.System)
            If My.Computer.FileSystem.FileExists(tempString + "\FTD2XX.DLL") = True Then
                usbDriverLoadedFlag = True
            Else
                usbDriverLoadedFlag = False
            End If
        Else
            usbDriverLoadedFlag = False
            MsgBox("This software is not installed correclty!", MsgBoxStyle.Critical, "Apex Flow: Maximizer 4 Progressive Controller")
            End
        End If

        ' Without the native driver the program keeps running. ecuOnline is cleared so the status
        ' bar and menus start in the offline state.
        If usbDriverLoadedFlag = False Then
            ecuOnline = False
            MsgBox("The USB driver is not installed! This program will function, but you will not be able to communicate with the controller.", MsgBoxStyle.Critical, "Apex Flow: Maximizer 4 Progressive Controller")
        End If

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' initData runs before setupForm, whose closing call to updateStatusBar reads realTimeData
        ' and the online flags.
        initData()

        If usbDriverLoadedFlag = False Then
            Me.Text = "Apex Flow: Maximizer 4 Progressive Controller - (USB driver not installed!)"
        Else
            Me.Text = "Apex Flow: Maximizer 4 Progressive Controller"
        End If

        setupForm()

    End Sub

    ''' <summary>
    ''' Builds the menus with their shortcut keys and click handlers, parents and hides the MDI
    ''' children, and creates the status strip and both timers. It also sizes and places the
    ''' designer's ToolStrip3 in the top-right corner. Nothing here talks to the controller, and the
    ''' poll timer is created stopped.
    ''' </summary>
    Private Sub setupForm()

        Me.IsMdiContainer = True
        myMenuStrip = New MenuStrip
        Me.Controls.Add(myMenuStrip)

        '==========================================================================================================================
        'File menu
        menuFile = New ToolStripMenuItem
        menuOpen = New System.Windows.Forms.ToolStripMenuItem
        menuSave = New System.Windows.Forms.ToolStripMenuItem
        menuExit = New System.Windows.Forms.ToolStripMenuItem

        With menuFile
            .Text = "&File"
        End With

        With menuOpen
            .Text = "&Open"
            .ShowShortcutKeys = True
            .ShortcutKeys = Keys.Control Or Keys.O
        End With

        With menuSave
            .Text = "&Save"
            .ShowShortcutKeys = True
            .ShortcutKeys = Keys.Control Or Keys.S
        End With

        With menuExit
            .Text = "&Exit"
            .ShowShortcutKeys = True
            .ShortcutKeys = Keys.Alt Or Keys.F4
        End With

        menuFile.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {menuOpen, menuSave, menuExit})
        '==========================================================================================================================
        'Controller menu
        menuController = New ToolStripMenuItem
        menuFindEcu = New System.Windows.Forms.ToolStripMenuItem
        menuDiagnostics = New System.Windows.Forms.ToolStripMenuItem

        With menuController
            .Text = "Controller"
        End With

        With menuFindEcu
            .Text = "Find Controller"
            .ShowShortcutKeys = True
            .ShortcutKeys = Keys.Control Or Keys.F
        End With

        With menuDiagnostics
            .Text = "Solenoid Diagnostics"
            .ShowShortcutKeys = True
            .ShortcutKeys = Keys.Control Or Keys.D
        End With

        menuController.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {menuFindEcu, menuDiagnostics})
        '==========================================================================================================================
        'Tuning menu
        menuTuning = New ToolStripMenuItem
        menuConfig = New System.Windows.Forms.ToolStripMenuItem
        menuStageOne = New System.Windows.Forms.ToolStripMenuItem
        menuStageTwo = New System.Windows.Forms.ToolStripMenuItem
        menuStageThree = New System.Windows.Forms.ToolStripMenuItem

        With menuTuning
            .Text = "Tuning/Configuration"
        End With

        With menuConfig
            .Text = "Input Config"
            .ShowShortcutKeys = True
            .ShortcutKeys = Keys.Control Or Keys.I
        End With

        With menuStageOne
            .Text = "Stage 1"
            .ShowShortcutKeys = True
            .ShortcutKeys = Keys.Control Or Keys.D1
        End With

        With menuStageTwo
            .Text = "Stage 2"
            .ShowShortcutKeys = True
            .ShortcutKeys = Keys.Control Or Keys.D2
        End With

        With menuStageThree
            .Text = "AFR Correction Closed Loop"
            .ShowShortcutKeys = True
            .ShortcutKeys = Keys.Control Or Keys.D3
        End With

        menuTuning.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {menuConfig, menuStageOne, menuStageTwo, menuStageThree})
        '==========================================================================================================================
        'Display menu
        menuDisplay = New ToolStripMenuItem
        menuData = New System.Windows.Forms.ToolStripMenuItem

        With menuDisplay
            .Text = "Display"
        End With

        With menuData
            .Text = "Data Window"
            .ShowShortcutKeys = True
            .ShortcutKeys = Keys.Alt Or Keys.D
        End With

        menuDisplay.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {menuData})
        '==========================================================================================================================
        'Help menu
        menuHelp = New ToolStripMenuItem
        menuAbout = New System.Windows.Forms.ToolStripMenuItem
        menuUploadCode = New System.Windows.Forms.ToolStripMenuItem
        ' Data Acquisition and Extra are added like the other Help items. CheckForCommandLineArgs
        ' then hides them unless -t was given.
        menuDataAcq = New System.Windows.Forms.ToolStripMenuItem
        menuExtra = New System.Windows.Forms.ToolStripMenuItem

        menuHelp.Text = "&Help"
        menuUploadCode.Text = "Update Firmware"
        menuAbout.Text = "&About"
        menuDataAcq.Text = "Data Acquisition"
        menuExtra.Text = "Extra"

        menuHelp.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {menuUploadCode, menuAbout, menuDataAcq, menuExtra})
        menuUploadCode.ShortcutKeys = Keys.F12

        '==========================================================================================================================
        'Build the Menu
        myMenuStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {menuFile, menuController, menuTuning, _
                                                                                menuDisplay, menuHelp})

        '==========================================================================================================================
        'Add handlers
        AddHandler menuExit.Click, AddressOf menuExit_click
        AddHandler menuUploadCode.Click, AddressOf menuUploadCode_click
        AddHandler menuAbout.Click, AddressOf menuAbout_click
        AddHandler menuStageOne.Click, AddressOf openStageOne
        AddHandler menuStageTwo.Click, AddressOf openStageTwo
        AddHandler menuFindEcu.Click, AddressOf findTheEcu_click
        AddHandler menuDiagnostics.Click, AddressOf menuDiagnostics_click
        AddHandler menuConfig.Click, AddressOf openConfig
        AddHandler menuData.Click, AddressOf openData
        AddHandler menuStageThree.Click, AddressOf openStageThree
        AddHandler menuDataAcq.Click, AddressOf openDataAcq
        AddHandler menuExtra.Click, AddressOf openExtra

        AddHandler menuSave.Click, AddressOf menuSave_click
        AddHandler menuOpen.Click, AddressOf menuOpen_click

        '==========================================================================================================================
        'Setup  windows
        frmStageOne.MdiParent = Me
        frmStageOne.Visible = False

        frmStageTwo.MdiParent = Me
        frmStageTwo.Visible = False

        frmStageThree.MdiParent = Me
        frmStageThree.Visible = False

        frmConfig.MdiParent = Me
        frmConfig.Visible = False

        frmData.MdiParent = Me
        frmData.Visible = False

        frmDataAcq.MdiParent = Me
        frmDataAcq.Visible = False

        frmExtra.MdiParent = Me
        frmExtra.Visible = False

        '==========================================================================================================================
        'Status Strip
        myStatusStrip = New System.Windows.Forms.StatusStrip
        Me.Controls.Add(myStatusStrip)

        statusOnline = New ToolStripStatusLabel
        With statusOnline
            .Text = "Offline"
            .BorderStyle = Border3DStyle.Etched
        End With

        statusOverCurrent = New ToolStripStatusLabel
        With statusOverCurrent
            .Text = "OverCurrent"
            .BorderStyle = Border3DStyle.Etched
            .BackColor = Color.Yellow
            .ForeColor = Color.Black
            AddHandler .Click, AddressOf statusOverCurrentClick
        End With

        statusDataAcq = New ToolStripStatusLabel
        With statusDataAcq
            .Text = "DataAcq"
            .BorderStyle = Border3DStyle.Etched
            AddHandler .Click, AddressOf statusOverCurrentClick
        End With


        ' Spring lets the battery label take the strip's spare width, which pushes the temperature
        ' label to the right edge. The battery text is right-aligned against it.
        statusBattery = New ToolStripStatusLabel
        With statusBattery
            .Text = "Battery Voltage"
            .BorderStyle = Border3DStyle.Etched
            .TextAlign = ContentAlignment.MiddleRight
            .Spring = True
        End With

        statusBoardTemperature = New ToolStripStatusLabel
        With statusBoardTemperature
            .Text = "Controller Temperature"
            .BorderStyle = Border3DStyle.Etched
        End With

        myStatusStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {statusOnline, statusOverCurrent, statusDataAcq, statusBattery, statusBoardTemperature})
        '==========================================================================================================================
        'Realtime data timer
        myTimer = New Timer
        ' The 500 ms interval sets both the poll rate and the animation speed. Eight frames at 0.5
        ' s each make one icon cycle every 4 s.
        myTimer.Interval = 500
        AddHandler myTimer.Tick, AddressOf myTimer_tick

        '==========================================================================================================================
        Call updateStatusBar()


        '==========================================================================================================================
        'Delay timer
        delayTimer = New Timer
        AddHandler delayTimer.Tick, AddressOf delayTimer_tick
        '==========================================================================================================================
        'Upper Tool Strip

        With ToolStrip3
            ' ToolStrip3 sits over the menu row at the right. Its height spans ToolStrip1 plus the
            ' menu strip, less one pixel, and frmMain_Resize keeps it aligned to the right edge.
            .Width = 200
            .Height = ToolStrip1.Height + myMenuStrip.Height - 1
            .BackColor = ToolStrip1.BackColor
            .Left = Me.ClientSize.Width - ToolStrip3.Width
            .Top = 0
        End With

        With ToolStripLabel1
            .Text = ""
            .Image = myImageList.Images(7)
            .Height = ToolStrip3.Height
            .Width = .Height
        End With

        With ToolStripLabel2
            .Text = " "
            .AutoSize = True
        End With

        With ToolStripLabel3
            .Text = " "
            .AutoSize = True
        End With

        With ToolStripButton1
            .AutoSize = True
            .BackColor = Color.Black
            .ForeColor = Color.Yellow
            .Text = "Save Data" + vbCrLf + "To The Controller"
            .Height = ToolStrip3.Height
            AddHandler .Click, AddressOf saveButtonClick
        End With

        With ToolStripButton2
            .AutoSize = True
            .BackColor = Color.Black
            .ForeColor = Color.Yellow
            .Text = "Find" + vbCrLf + "The Controller"
            .Height = ToolStrip3.Height
            AddHandler .Click, AddressOf findEcubuttonClick

        End With

        ToolStripLabel1.Image = myImageList.Images(8)

        ' The width is the sum of the five items. It is taken after their texts and images are
        ' set, so the AutoSize widths are already final.
        ToolStrip3.Width = ToolStripButton1.Width + ToolStripLabel1.Width + ToolStripLabel2.Width + ToolStripLabel3.Width + _
                                ToolStripButton2.Width

    End Sub


    ''' <summary>
    ''' Clicking the over-current label calls resetOverCurrent. updateStatusBar hides the label
    ''' again once both solenoid counters read zero.
    ''' </summary>
    Private Sub statusOverCurrentClick(ByVal sender As Object, ByVal e As EventArgs)
        resetOverCurrent()
    End Sub

    ''' <summary>
    ''' When online, each call shows frame animationLoopCounter and then advances it through 0 to 7.
    ''' Counter 6 shows frame 6 and becomes 7; counter 7 shows frame 7 and wraps to 0. When offline
    ''' it shows image 8 and rewinds the counter, so the next connection starts at frame 0.
    ''' </summary>
    Private Sub updateAnimation()

        If (ecuOnline = False) Then
            ToolStripLabel1.Image = myImageList.Images(8)
            animationLoopCounter = 0
        Else
            ToolStripLabel1.Image = myImageList.Images(animationLoopCounter)
            If (animationLoopCounter = 7) Then
                animationLoopCounter = 0
            Else
                animationLoopCounter += 1
            End If

        End If
    End Sub

    ''' <summary>
    ''' Runs one poll cycle. The timer is stopped first because myMsgBox below is modal, and the
    ''' Forms timer would keep firing into this handler while the message is up. It is restarted at
    ''' the end only if the controller is still online.
    ''' </summary>
    Private Sub myTimer_tick(ByVal sender As Object, ByVal e As EventArgs)
        Dim myFlag As Boolean
        Dim myString As String

        myTimer.Enabled = False
        ' While waitForBytesFlag is set, the read and all refreshes inside this block are skipped
        ' for this tick. The stage graphs below are still redrawn.
        If waitForBytesFlag = False Then
            myFlag = readRealTime()
            If myFlag = False Then
                ' The message appears only on the change from online to offline, so failed reads
                ' do not stack dialogs.
                If (ecuOnline = True) Then myMsgBox("Controller connection lost!", myMsgBoxType.Critical)
                ecuOnline = False
            Else
                ecuOnline = True
                ' A nonzero systemLockOut takes the program offline and hides all child windows.
                ' updateStatusBar then shows Offline and stops the timer.
                If (realTimeData.systemLockOut > 0) Then
                    myString = "System LockOut due to solenoid on time!" & vbCrLf & "Please cycle the power."
                    myMsgBox(myString, myMsgBoxType.Critical)
                    ecuOnline = False
                    closeAllWindows()
                End If

            End If

            ' updateStatusBar runs first because its online branch resets the icon to image 8.
            ' updateAnimation then replaces that image with the current frame.
            updateStatusBar()
            updateAnimation()

            If (frmData.Visible = True) Then
                Call frmData.updateForm()
            End If

            If (frmConfig.Visible = True) Then
                Call frmConfig.updateRealTime()
            End If
            If (frmDiagnostics.Visible = True) Then
                Call frmDiagnostics.updateWindow()
            End If

        End If

        ' After a failed read or a lockout, polling stays off until updateStatusBar later finds
        ' ecuOnline set again.
        If (ecuOnline = True) Then myTimer.Enabled = True

        ' The stage graphs refresh on every tick, outside the waitForBytesFlag check.
        If (frmStageOne.Visible = True) Then
            frmStageOne.updateGraph()
        End If

        If (frmStageTwo.Visible = True) Then
            frmStageTwo.updateGraph()
        End If

        If (frmStageThree.Visible = True) Then
            frmStageThree.updateGraph()
        End If

    End Sub

    ''' <summary>
    ''' Calls loadData only on the stage windows that are visible; hidden ones are left as they are.
    ''' </summary>
    Public Sub updateStageUnits()
        If (frmStageOne.Visible = True) Then
            frmStageOne.loadData()
        End If

        If (frmStageTwo.Visible = True) Then
            frmStageTwo.loadData()
        End If

        If (frmStageThree.Visible = True) Then
            frmStageThree.loadData()
        End If
    End Sub

    '==========================================================================================================================================================
    'Tool bar buttons
    '==========================================================================================================================================================
    Private Sub saveButtonClick(ByVal sender As Object, ByVal e As EventArgs)
        ' The toolbar Save button calls saveData, the same call CheckDataChanged makes when the
        ' user agrees to save on close.
        saveData()
    End Sub


    ''' <summary>
    ''' Brings the status strip, menu state, poll timer and Save button caption into line with
    ''' ecuOnline, ecuInBootModeFlag, dataChangedFlag and realTimeData. Online and out of boot mode,
    ''' it shows the battery voltage to one decimal, reports solenoid over-current, enables the
    ''' menus and starts the timer. In boot mode it stops the timer and disables the tuning menus.
    ''' Offline, it stops the timer but leaves those menus enabled.
    ''' </summary>
    Public Sub updateStatusBar()
        Dim isOnlineFlag As Boolean = True
        Dim tempString As String = ""

        If ecuOnline = True Then
            If (ecuInBootModeFlag = False) Then
                statusOnline.Text = "    Online    "
                statusOnline.BackColor = Color.Lime

                statusBattery.Visible = True
                statusBattery.Text = ("Battery Voltage " & realTimeData.batteryVoltage.cal.ToString("F1"))

                statusBoardTemperature.Visible = False

                ' Both counters above zero give the Solenoid #1 text joined by and to the Solenoid
                ' #2 text, then the click-to-clear hint. Only counter 1 above zero gives the
                ' Solenoid #2 text alone.
                If (realTimeData.solenoidOverCurrentCounter(0) > 0) Then
                    tempString = "Solenoid #1 Over Current "
                End If

                If (realTimeData.solenoidOverCurrentCounter(1) > 0) Then
                    If (tempString = "") Then
                        tempString = "Solenoid #2 Over Current "
                    Else
                        tempString = tempString + "and Solenoid #2 Over Current "
                    End If

                End If

                If (tempString <> "") Then
                    statusOverCurrent.Visible = True
                    tempString = tempString & " - (click to clear)"
                    statusOverCurrent.Text = tempString
                Else
                   statusOverCurrent.Visible = False
                End If

                ' Starting the timer here is what begins polling after a successful search. Any
                ' call made while online and out of boot mode resumes it.
                myTimer.Enabled = True
                enableMenus(True)
                ToolStripLabel1.Image = myImageList.Images(8)

            Else
                statusOnline.Text = " Boot Load Mode "
                statusOnline.BackColor = Color.Cyan
                myTimer.Enabled = False
                enableMenus(False)
                statusBoardTemperature.Visible = False
                statusBattery.Visible = False
                statusOverCurrent.Visible = False
                ' Only boot mode clears isOnlineFlag, which hides the data-acquisition label
                ' below. When offline, that label still follows the last
                ' realTimeData.dataAcqEvent.
                isOnlineFlag = False

            End If
            ToolStripLabel1.Visible = True
        Else
            ToolStripLabel1.Image = myImageList.Images(8)

            myTimer.Enabled = False
            statusBoardTemperature.Visible = False
            statusOverCurrent.Visible = False

            statusBattery.Visible = False

            statusOnline.Text = "    Offline    "
            statusOnline.BackColor = Color.Red

            enableMenus(True)

        End If

        ' An asterisk on the toolbar Save button marks unsaved changes, following dataChangedFlag.
        If (dataChangedFlag = True) Then
            ToolStripButton1.Text = "* Save Data *" + vbCrLf + "To The Controller"
        Else
            ToolStripButton1.Text = "Save Data" + vbCrLf + "To The Controller"
        End If


        '--------------------------------------------------------------------------------------------------------------------
        'Data Acq Status
        tempString = ""
        ' A value that matches none of these cases leaves tempString empty, so the label is hidden
        ' just as for DATA_ACQ_EVENT_NOT_AVALIBLE.
        Select Case realTimeData.dataAcqEvent
            Case DATA_ACQ_EVENT_NOT_AVALIBLE : tempString = ""
            Case DATA_ACQ_EVENT_READ_DIRECTORY : tempString = "Write Directory 1 "
            Case DATA_ACQ_EVENT_WRITE_DIRECTORY : tempString = "Write Directory 2 "
            Case DATA_ACQ_EVENT_RUNNING : tempString = "Running "
            Case DATA_ACQ_EVENT_WAIT_FOR_FORMAT : tempString = "Wait for Format "
            Case DATA_ACQ_EVENT_FORMAT : tempString = "Format "
            Case DATA_ACQ_EVENT_WAIT_FOR_START : tempString = "Wait for Start "
            Case DATA_ACQ_EVENT_WRITE_STOP_1 : tempString = "Stop 1 "
            Case DATA_ACQ_EVENT_WRITE_STOP_2 : tempString = "Stop 2 "
            Case DATA_ACQ_EVENT_NONE : tempString = "none "
        End Select

        If (tempString = "") Or (isOnlineFlag = False) Then
            statusDataAcq.Text = ""
            statusDataAcq.Visible = False
        Else
            statusDataAcq.Text = " Data Acquisition: " & tempString
            statusDataAcq.Visible = True
        End If

    End Sub

    ''' <summary>
    ''' Covers only Input Config, the three stage items and Data Window. The File, Controller and
    ''' Help menus stay available in every state.
    ''' </summary>
    Private Sub enableMenus(ByVal myFlag As Boolean)
        menuConfig.Enabled = myFlag
        menuStageOne.Enabled = myFlag
        menuStageTwo.Enabled = myFlag
        menuStageThree.Enabled = myFlag
        menuData.Enabled = myFlag

    End Sub

    Private Sub openTest()

    End Sub

    ''' <summary>
    ''' Each open method calls the child's setupWindow and brings it to the front. setupAllWindows
    ''' uses these same methods to reopen windows recorded as open.
    ''' </summary>
    Private Sub openConfig()
        frmConfig.setupWindow()
        frmConfig.BringToFront()
    End Sub

    Private Sub openStageOne()
        frmStageOne.setupWindow()
        frmStageOne.BringToFront()
    End Sub

    ''' <summary>
    ''' On a single-stage controller the Stage 2 window is not opened. Its saveWindow open flag is
    ''' cleared, so setupAllWindows does not try to reopen it. The warning appears only if stage(1)
    ''' is still enabled.
    ''' </summary>
    Private Sub openStageTwo()

        If (engineData.controllerType = CONTROLLER_TYPE_SINGLE) Then
            If (engineData.stage(1).enable > 0) Then myMsgBox("Do not configure Stage 2 when using a single 120 Amp stage!", myMsgBoxType.Critical)
            saveWindow(frmStageTwoWindowNumber).open = False
        Else
            frmStageTwo.setupWindow()
            frmStageTwo.BringToFront()
        End If
    End Sub

    Private Sub openStageThree()

        frmStageThree.setupWindow()
        frmStageThree.BringToFront()

    End Sub

    Private Sub openData()
        frmData.setupWindow()
        frmData.BringToFront()
    End Sub

    ''' <summary>
    ''' The data-acquisition window is shown with Show and has no case in setupAllWindows, so its
    ''' open state is not restored at start-up.
    ''' </summary>
    Private Sub openDataAcq()
        frmDataAcq.Show()
        frmDataAcq.BringToFront()
    End Sub

    Private Sub openExtra()
        frmExtra.setupWindow()
        frmExtra.BringToFront()
    End Sub

    '==========================================================================================================================================================
    'Open button
    '==========================================================================================================================================================
    Private Sub OpenToolStripButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles OpenToolStripButton.Click
        ' The toolbar Open button and File > Open both go through OpenEcuFile.
        OpenEcuFile()
    End Sub

    Private Sub menuOpen_click(ByVal sender As Object, ByVal e As EventArgs)
        OpenEcuFile()
    End Sub

    ''' <summary>
    ''' Loads a tuning file into engineData and, if a controller is online and the file read
    ''' cleanly, offers to send it. Any exception while reading counts as a failed read. A Yes hides
    ''' the child windows, writes the config and all three stages, then searches again with
    ''' findTheEcu(False). A No takes the program offline and leaves the file's values in
    ''' engineData.
    ''' </summary>
    Private Sub OpenEcuFile()
        Dim openFileDialog1 As New OpenFileDialog()
        Dim fileName As String
        Dim success As Boolean
        Dim myAnswer As myMsgBoxAnswer

        openFileDialog1.InitialDirectory = startUpDirectory
        openFileDialog1.Filter = "nxd Files (*.nxd)|*.nxd|All Files (*.*)|*.*"

        If openFileDialog1.ShowDialog(Me) = System.Windows.Forms.DialogResult.OK Then
            fileName = openFileDialog1.FileName
            ' The chosen folder becomes startUpDirectory, so the next Open or Save dialog starts
            ' there and WriteConfigFile stores it.
            startUpDirectory = Path.GetDirectoryName(fileName)

            Try
                success = ReadDataFromFile(fileName)
            Catch
                success = False
            End Try
            ' The file's stages reach the controller only if the user sends them below.
            checkForBadData(False)

            ' The windows are set up now so the file's values show while the send question is up,
            ' and again at the end after any send or change of state.
            setupAllWindows()

            ' While offline, nothing is offered, and the loaded values simply stay in engineData.
            If (ecuOnline = True) Then
                If (success = True) Then
                    myAnswer = myMsgBox("Send Data to the Controller?", myMsgBoxType.YesNo)
                    If (myAnswer = myMsgBoxAnswer.Yes) Then
                        closeAllWindows()
                        sendDataToECU()
                        findTheEcu(False)
                    Else
                        ' Declining marks the program offline, so updateStatusBar below stops
                        ' polling and shows Offline.
                        ecuOnline = False
                    End If
                Else
                    ' A failed read while online also goes offline. The status bar is redrawn
                    ' before the error dialog, so it already shows Offline.
                    ecuOnline = False
                    updateStatusBar()
                    myAnswer = myMsgBox("Data Error!", myMsgBoxType.Critical)
                End If
            End If
            setupAllWindows()
            updateStatusBar()
        End If
    End Sub

    '==========================================================================================================================================================
    'Ecu Comm
    '==========================================================================================================================================================
    Private Sub sendDataToECU()
        Dim status As Boolean = True

        ' Writes the config and then stages 0, 1 and 2 in that order, stopping at the first write
        ' that returns False. One error message covers whichever step failed. For example, if
        ' writeStage(1) fails, stage 2 is never sent.
        status = com.writeConfig()
        If (status = True) Then status = com.writeStage(0)
        If (status = True) Then status = com.writeStage(1)
        If (status = True) Then status = com.writeStage(2)
        If (status = False) Then myMsgBox("Data Write Error!", myMsgBoxType.Critical)

    End Sub

    '==========================================================================================================================================================
    'Save To Ecu
    '==========================================================================================================================================================
    Private Sub SaveToolStripButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles SaveToolStripButton.Click
        getSaveFileNameAndSaveFile()
    End Sub

    Private Sub getSaveFileNameAndSaveFile()
        Dim fileName As String

        Dim saveFileDialog1 As New SaveFileDialog()

        saveFileDialog1.InitialDirectory = startUpDirectory
        saveFileDialog1.Filter = "nxd Files (*.nxd)|*.nxd|All Files (*.*)|*.*"
        ' AddExtension appends .nxd to a name typed without an extension, because the first filter
        ' entry is the default.
        saveFileDialog1.AddExtension = True

        If saveFileDialog1.ShowDialog(Me) = System.Windows.Forms.DialogResult.OK Then
            fileName = saveFileDialog1.FileName
            startUpDirectory = Path.GetDirectoryName(fileName)
            saveDatatoFile(fileName)
            updateStatusBar()
        End If

    End Sub

    ''' <summary>
    ''' Writes the tuning file in this order: a 50-character text tag, a Char 26, major and minor
    ''' version bytes and an &amp;HAA marker. Every engineData field follows in a fixed order, then
    ''' the stage records, the EGT block, 256 zero bytes and the closing &amp;H55 &amp;HAA pair.
    ''' Each value takes the width of its engineData field, while ReadData_V_1 reads them back in
    ''' the same order with fixed Int16 or Byte widths. Any field added, moved or retyped here must
    ''' be changed there too.
    ''' </summary>
    Private Sub saveDatatoFile(ByVal FileName As String)
        Dim myTag As String
        Dim blankByte As Byte
        Dim x, y As Integer

        ' -------------  setup  ---------------

        Dim fs As FileInfo = New FileInfo(FileName)

        Try
            ' Create the file 
            Using w As BinaryWriter = New BinaryWriter(fs.OpenWrite())

                ' The trailing spaces pad the tag past 50 characters, because Write(chars, 0, 50)
                ' needs at least 50 and drops anything beyond. ReadDataFromFile compares only the
                ' first 25 characters, which end with the major version digit and its dot.
                myTag = "Nitrous Express File (" & "V" & PED_FILE_VERSION_MAJOR & "." & PED_FILE_VERSION_MINOR & ") " & "v" & versionString & "                           "
                w.Write(myTag.ToCharArray(), 0, 50)

                'Fill out remainder of tag, etc
                w.Write(ChrW(26))
                ' With the Char 26 just written, the header text is 51 characters.
                ' ReadDataFromFile reads exactly 51 characters, then these two version bytes and
                ' the &HAA byte.
                w.Write(CByte(PED_FILE_VERSION_MAJOR)) 'file version
                w.Write(CByte(PED_FILE_VERSION_MINOR)) 'file sub version
                w.Write(CByte(&HAA))

                w.Write(engineData.tpsArmPercent)
                w.Write(engineData.tpsClosedVoltage)
                w.Write(engineData.tpsEnable)
                w.Write(engineData.tpsOpenVoltage)
                w.Write(engineData.tpsTimeOut)

                w.Write(engineData.mapCalHigh)
                w.Write(engineData.mapCalLow)
                w.Write(engineData.mapEnable)
                w.Write(engineData.mapRangeHigh)
                w.Write(engineData.mapRangeLow)
                w.Write(engineData.mapTimeOut)
                w.Write(engineData.mapType)
                w.Write(engineData.mapUnits)

                w.Write(engineData.rpmEnable)
                w.Write(engineData.rpmMax)
                w.Write(engineData.rpmMin)
                w.Write(engineData.rpmMult)
                w.Write(engineData.rpmTimeOut)

                w.Write(engineData.lambdaCal_0V)
                w.Write(engineData.lambdaCal_5V)
                w.Write(engineData.lambdaEnable)
                w.Write(engineData.lambdaFuelType)
                w.Write(engineData.lambdaRangeHigh)
                w.Write(engineData.lambdaRangeLow)
                w.Write(engineData.lambdaStochRatio)
                w.Write(engineData.lambdaTimeOut)
                w.Write(engineData.lambdaUnits)

                w.Write(engineData.speedEnable)
                w.Write(engineData.speedMax)
                w.Write(engineData.speedMin)
                w.Write(engineData.speedPulsesPerMile)
                w.Write(engineData.speedTimeOut)
                w.Write(engineData.speedUnits)

                w.Write(engineData.controllerType)

                ' A record is written for every element of engineData.stage, with each array
                ' written in full. The reader loops over its own in-memory array bounds, so array
                ' sizes must match between the program that saved a file and the one that loads
                ' it.
                For x = 0 To UBound(engineData.stage)

                    w.Write(engineData.stage(x).armType)
                    w.Write(engineData.stage(x).closedLoopEnable)
                    w.Write(engineData.stage(x).closedLoopGain)
                    w.Write(engineData.stage(x).closedLoopSetPoint)
                    w.Write(engineData.stage(x).digitalOutputPercent)
                    w.Write(engineData.stage(x).enable)
                    w.Write(engineData.stage(x).firstGearEnable)
                    w.Write(engineData.stage(x).firstGearResetType)
                    w.Write(engineData.stage(x).firstGearRpm)
                    w.Write(engineData.stage(x).firstGearRpmDrop)

                    For y = 0 To UBound(engineData.stage(x).percentArray)
                        w.Write(engineData.stage(x).percentArray(y))
                    Next

                    w.Write(engineData.stage(x).percentEnd)
                    w.Write(engineData.stage(x).percentStart)
                    For y = 0 To UBound(engineData.stage(x).rampArray)
                        w.Write(engineData.stage(x).rampArray(y))
                    Next
                    w.Write(engineData.stage(x).rampEnd)
                    w.Write(engineData.stage(x).rampStart)
                    w.Write(engineData.stage(x).rampTimeType)
                    w.Write(engineData.stage(x).rampType)
                    w.Write(engineData.stage(x).solenoidFreqType)
                    w.Write(engineData.stage(x).timeResetType)

                Next

                ' This is the EGT block. ReadData_V_1 reads it only when the file's minor version
                ' byte is above zero.
                w.Write(engineData.useEgtSensorFlag)
                w.Write(engineData.egtUnits)
                w.Write(engineData.egtCal_5V)
                w.Write(engineData.egtCal_0V)
                w.Write(engineData.egtRangeHigh)
                w.Write(engineData.egtRangeLow)
                w.Write(engineData.egtTimeOut)

                ' 256 zero bytes of reserved space come next, then &H55 &HAA. The reader skips the
                ' 256 bytes and accepts the file only if those two bytes follow.
                blankByte = 0
                For x = 0 To 255
                    w.Write(blankByte)
                Next
                blankByte = &H55
                w.Write(blankByte)
                blankByte = &HAA
                w.Write(blankByte)

            End Using
            ' Success is reported through myMsgBox, while an exception goes to a plain MsgBox
            ' showing Err.Description.
            myMsgBox("Data saved to: " + vbCrLf + Path.GetFileName(FileName), myMsgBoxType.Ok)
        Catch

            MsgBox(Err.Description, , msgBoxTitle)

        End Try

    End Sub

    ''' <summary>
    ''' Reads the body written by saveDatatoFile straight into engineData, field by field.
    ''' versionFlag is the file's minor version, and at 0 the file has no EGT block, so initTemp
    ''' fills those fields instead. The result is True only if the 256 reserved bytes are followed
    ''' by &amp;H55 &amp;HAA. A short or damaged file raises an exception, which is caught, shown to
    ''' the user and turned into False. Fields read before a failure keep their new values.
    ''' </summary>
    Private Function ReadData_V_1(ByVal bReader As BinaryReader, ByVal versionFlag As Byte) As Boolean
        Dim error1 As String
        Dim y As Integer
        Dim inputArray As Short()
        Dim returnFlag As Boolean
        Dim tempByte1, tempByte2 As Byte
        Dim x As Integer

        ReDim inputArray(20)

        returnFlag = True
        Try

            engineData.tpsArmPercent = bReader.ReadInt16()
            engineData.tpsClosedVoltage = bReader.ReadInt16()
            engineData.tpsEnable = bReader.ReadByte()
            engineData.tpsOpenVoltage = bReader.ReadInt16()
            engineData.tpsTimeOut = bReader.ReadInt16()

            engineData.mapCalHigh = bReader.ReadInt16()
            engineData.mapCalLow = bReader.ReadInt16()
            engineData.mapEnable = bReader.ReadByte()
            engineData.mapRangeHigh = bReader.ReadInt16()
            engineData.mapRangeLow = bReader.ReadInt16()
            engineData.mapTimeOut = bReader.ReadInt16()
            engineData.mapType = bReader.ReadByte()
            engineData.mapUnits = bReader.ReadByte()

            engineData.rpmEnable = bReader.ReadByte()
            engineData.rpmMax = bReader.ReadInt16()
            engineData.rpmMin = bReader.ReadInt16()
            engineData.rpmMult = bReader.ReadInt16()
            engineData.rpmTimeOut = bReader.ReadInt16()

            engineData.lambdaCal_0V = bReader.ReadInt16()
            engineData.lambdaCal_5V = bReader.ReadInt16()
            engineData.lambdaEnable = bReader.ReadByte()
            engineData.lambdaFuelType = bReader.ReadByte()
            engineData.lambdaRangeHigh = bReader.ReadInt16()
            engineData.lambdaRangeLow = bReader.ReadInt16()
            engineData.lambdaStochRatio = bReader.ReadInt16()
            engineData.lambdaTimeOut = bReader.ReadInt16()
            engineData.lambdaUnits = bReader.ReadByte()

            engineData.speedEnable = bReader.ReadByte()
            engineData.speedMax = bReader.ReadInt16()
            engineData.speedMin = bReader.ReadInt16()
            engineData.speedPulsesPerMile = bReader.ReadInt16()
            engineData.speedTimeOut = bReader.ReadInt16()
            engineData.speedUnits = bReader.ReadByte()

            engineData.controllerType = bReader.ReadByte()

            For x = 0 To UBound(engineData.stage)
                engineData.stage(x).armType = bReader.ReadByte()
                engineData.stage(x).closedLoopEnable = bReader.ReadByte()
                engineData.stage(x).closedLoopGain = bReader.ReadByte()
                engineData.stage(x).closedLoopSetPoint = bReader.ReadInt16()
                engineData.stage(x).digitalOutputPercent = bReader.ReadInt16()
                engineData.stage(x).enable = bReader.ReadByte()
                engineData.stage(x).firstGearEnable = bReader.ReadByte()
                engineData.stage(x).firstGearResetType = bReader.ReadByte()
                engineData.stage(x).firstGearRpm = bReader.ReadInt16()
                engineData.stage(x).firstGearRpmDrop = bReader.ReadInt16()

                For y = 0 To UBound(engineData.stage(x).percentArray)
                    engineData.stage(x).percentArray(y) = bReader.ReadInt16()
                Next

                engineData.stage(x).percentEnd = bReader.ReadInt16()
                engineData.stage(x).percentStart = bReader.ReadInt16()

                For y = 0 To UBound(engineData.stage(x).rampArray)
                    engineData.stage(x).rampArray(y) = bReader.ReadInt16()
                Next

                engineData.stage(x).rampEnd = bReader.ReadInt16()
                engineData.stage(x).rampStart = bReader.ReadInt16()
                engineData.stage(x).rampTimeType = bReader.ReadByte()
                engineData.stage(x).rampType = bReader.ReadByte()
                engineData.stage(x).solenoidFreqType = bReader.ReadByte()
                engineData.stage(x).timeResetType = bReader.ReadByte()

            Next

            If (versionFlag > 0) Then
                engineData.useEgtSensorFlag = bReader.ReadByte()
                engineData.egtUnits = bReader.ReadByte()
                engineData.egtCal_5V = bReader.ReadInt16()
                engineData.egtCal_0V = bReader.ReadInt16()
                engineData.egtRangeHigh = bReader.ReadInt16()
                engineData.egtRangeLow = bReader.ReadInt16()
                engineData.egtTimeOut = bReader.ReadInt16()
            Else
                initTemp()
            End If

            ' The reserved bytes are skipped without checking their values.
            For y = 0 To 255
                tempByte1 = bReader.ReadByte
            Next

            tempByte1 = bReader.ReadByte
            tempByte2 = bReader.ReadByte

            If (tempByte1 = &H55) And (tempByte2 = &HAA) Then
                returnFlag = True
            Else
                returnFlag = False
            End If

        Catch
            error1 = "An error has occured while reading your file." & vbCrLf & "Please resave the file and try to load it again."
            myMsgBox(error1, myMsgBoxType.Critical)
            returnFlag = False
        End Try

        Return returnFlag

    End Function

    ''' <summary>
    ''' Checks the header, then passes the open reader to the body reader. Only major version 1 is
    ''' accepted: the 25-character prefix already holds the major digit, and the version byte must
    ''' also be 1. Exceptions from opening the file or reading the header are not caught here;
    ''' OpenEcuFile catches them.
    ''' </summary>
    Private Function ReadDataFromFile(ByVal FileName As String) As Boolean
        Dim fs As New FileInfo(FileName)

        Dim tagString As String
        Dim returnFlag As Boolean = True
        Dim ctrlZ As Byte
        Dim nxVersion, nxSubVersion As Byte

        ' Create the reader for data.
        Using r As BinaryReader = New BinaryReader(fs.OpenRead())

            ' The 51 characters are the 50-character tag plus the Char 26 written after it.
            tagString = New String(r.ReadChars(51))
            tagString = Strings.Left(tagString, 25)
            If (StrComp("Nitrous Express File (V1.", tagString) = 0) Then

                nxVersion = r.ReadByte()
                nxSubVersion = r.ReadByte()
                ' This third byte is the &HAA marker that saveDatatoFile writes after the version
                ' bytes. It is read only to step past it and is not checked.
                ctrlZ = r.ReadByte()

                Select Case nxVersion
                    Case 1 : returnFlag = ReadData_V_1(r, nxSubVersion)
                    Case Else : returnFlag = False
                End Select
            Else
                returnFlag = False
            End If

        End Using

        Return returnFlag

    End Function

    Private Sub menuSave_click(ByVal sender As Object, ByVal e As EventArgs)
        getSaveFileNameAndSaveFile()
    End Sub

    Private Sub menuExit_click(ByVal sender As Object, ByVal e As EventArgs)
        Me.Close()
    End Sub

    ''' <summary>
    ''' Polling stops and the child windows are hidden before the firmware loader runs modally.
    ''' Disposing frmLoad afterwards means the next use gets a new default instance.
    ''' </summary>
    Private Sub menuUploadCode_click(ByVal sender As Object, ByVal e As EventArgs)

        myTimer.Enabled = False
        closeAllWindows()
        frmLoad.ShowDialog(Me)
        frmLoad.Dispose()

    End Sub

    Private Sub menuAbout_click(ByVal sender As Object, ByVal e As EventArgs)

        frmAbout.ShowDialog(Me)
        frmAbout.Dispose()

    End Sub

    ''' <summary>
    ''' saveWindow(frmMainWindowNumber) is the main form. Bounds are stored only in the Normal
    ''' state, so a maximized or minimized window keeps its last normal size and position.
    ''' </summary>
    Private Sub frmMain_Disposed(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Disposed
        saveWindow(frmMainWindowNumber).open = True
        saveWindow(frmMainWindowNumber).windowState = Me.WindowState

        If (Me.WindowState = FormWindowState.Normal) Then
            saveWindow(frmMainWindowNumber).top = Me.Top
            saveWindow(frmMainWindowNumber).left = Me.Left
            saveWindow(frmMainWindowNumber).width = Me.Width
            saveWindow(frmMainWindowNumber).height = Me.Height
        End If

        ' Disposed follows FormClosing and FormClosed, so the config file is written last, after
        ' any save prompt.
        WriteConfigFile()

    End Sub

    ''' <summary>
    ''' Asks whether to save changed controller data once the form has closed, before Disposed
    ''' writes the config file.
    ''' </summary>
    Private Sub frmMain_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        CheckDataChanged()
    End Sub

    ''' <summary>
    ''' overrideDisposeFlag is cleared before the stage windows are disposed; frmMain_Load set it to
    ''' True at start-up.
    ''' </summary>
    Private Sub frmMain_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        overrideDisposeFlag = False
        frmStageOne.Dispose()
        frmStageTwo.Dispose()
        frmStageThree.Dispose()
        closeAllWindows()
        e.Cancel = False
    End Sub

    ''' <summary>
    ''' The start-up order is: read the saved layout, restore the main window's bounds and then its
    ''' state, set the default file folder, apply the command-line options, and finally offer a
    ''' controller search. Bounds are set before WindowState, so a maximized window still has its
    ''' saved normal bounds to return to.
    ''' </summary>
    Private Sub frmMain_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        overrideDisposeFlag = True
        ReadConfigFile()

        'Restore window size and position
        Me.Top = saveWindow(frmMainWindowNumber).top
        Me.Left = saveWindow(frmMainWindowNumber).left
        Me.Width = saveWindow(frmMainWindowNumber).width
        Me.Height = saveWindow(frmMainWindowNumber).height
        Me.WindowState = saveWindow(frmMainWindowNumber).windowState

        startUpDirectory = My.Application.Info.DirectoryPath

        CheckForCommandLineArgs()

        ' At start-up and from the Controller menu, the user is asked before a search. The toolbar
        ' button below searches without asking.
        FindEcu(True, True)
    End Sub


    Private Sub findEcubuttonClick(ByVal sender As Object, ByVal e As EventArgs)
        FindEcu(True, False)
    End Sub

    Private Sub findTheEcu_click(ByVal sender As Object, ByVal e As EventArgs)
        FindEcu(True, True)
    End Sub

    '==========================================================================================================================================================

    Private Sub menuDiagnostics_click(ByVal sender As Object, ByVal e As EventArgs)
        ' Child windows are hidden first, and the diagnostics window runs modally. While it is up,
        ' myTimer_tick still refreshes it through updateWindow.
        closeAllWindows()

        ' The diagnostic command is sent only when the driver is loaded and the controller is
        ' online; otherwise the window opens without it.
        If (usbDriverLoadedFlag = True) And (ecuOnline = True) Then
            writeDiagnosticMode(DIAGNOSTIC_COMMAND_SET_STATES, 0, 0)
        End If

        frmDiagnostics.ShowDialog(Me)

    End Sub

    ''' <summary>
    ''' Searches for the controller, then loads its config, stages and extra data into engineData.
    ''' With askFlag True it asks first, and with no USB driver it goes offline without asking or
    ''' searching. With askFlag False it searches at once. Boot-load mode is only reported, not
    ''' loaded, and the saved window layout is reapplied at the end in every case.
    ''' </summary>
    Public Sub FindEcu(ByVal displayFoundFlag As Boolean, ByVal askFlag As Boolean)
        Dim ecuState As comStatus
        Dim myReturn As myMsgBoxAnswer

        ' Boot mode is cleared and the status bar redrawn before searching, so an earlier Boot
        ' Load Mode display does not remain during the search.
        ecuInBootModeFlag = False
        updateStatusBar()

        If (askFlag = True) Then
            If (usbDriverLoadedFlag = True) Then
                myReturn = myMsgBox("Search for the controller?", myMsgBoxType.YesNo)
                If (myReturn = myMsgBoxAnswer.Yes) Then
                    findTheEcu(True)
                End If
            Else
                ecuOnline = False
            End If

        Else
             findTheEcu(True)
        End If

        ' A No to the question searches nothing, so nothing is read either.
        If (ecuOnline = True) And (myReturn <> myMsgBoxAnswer.No) Then

            If (ecuInBootModeFlag = True) Then
                myMsgBox("Controller found, but in Bootload mode!", myMsgBoxType.Ok)
            Else


                ecuState = loadAllData()

                If ecuState <> comStatus.ok Then
                    myMsgBox("Load Fail!", myMsgBoxType.Critical)
                    ecuOnline = False
                End If

            End If

        End If

        setupAllWindows()

    End Sub

    ''' <summary>
    ''' Reads the config, three stages and extra data in that order. Each read runs only if every
    ''' earlier one returned comStatus.ok, and the first failure's status is returned. For example,
    ''' if readStage(1) fails, readStage(2) and readExtra are skipped and that failure comes back.
    ''' checkForBadData runs, and may write corrected stages, even after a failed read. Visible
    ''' windows then reload, and setupControllerType applies the single-stage rule.
    ''' </summary>
    Private Function loadAllData() As comStatus
        Dim ecuState As comStatus

        ecuState = readConfig()
        If ecuState = comStatus.ok Then ecuState = readStage(0)
        If ecuState = comStatus.ok Then ecuState = readStage(1)
        If ecuState = comStatus.ok Then ecuState = readStage(2)
        If ecuState = comStatus.ok Then ecuState = readExtra()

        'Do bad data check
        checkForBadData()

        If (frmConfig.Visible = True) Then frmConfig.loadData()

        If (frmStageOne.Visible = True) Then frmStageOne.loadData()

        If (frmStageTwo.Visible = True) Then frmStageTwo.loadData()

        If (frmStageThree.Visible = True) Then frmStageThree.loadData()

        If (frmExtra.Visible = True) Then frmExtra.loadData()

        ' On failure the program goes offline here, and FindEcu also shows Load Fail.
        If (ecuState <> comStatus.ok) Then
            ecuOnline = False
            updateStatusBar()
        End If

        setupControllerType()

        Return ecuState

    End Function

   '==========================================================================================================================================================

    Public Sub setupAllWindows()
        Dim x As Integer

        ' Reopens every window whose saveWindow open flag is set, walking the numbers from
        ' frmStageOneWindowNumber to frmExtraWindowNumber. A number in that range without a case
        ' shows a not-defined message, so a new window needs both a number in range and a case
        ' here.
        For x = frmStageOneWindowNumber To frmExtraWindowNumber
            If (saveWindow(x).open = True) Then
                Select Case x
                    Case frmStageOneWindowNumber : openStageOne()
                    Case frmStageTwoWindowNumber : openStageTwo()
                    Case frmStageThreeWindowNumber : openStageThree()
                    Case frmConfigWindowNumber : openConfig()
                    Case frmDataWindowNumber : openData()
                    Case frmExtraWindowNumber : openExtra()
                    Case Else : MsgBox("Window " & CStr(x) & " not defined!")

                End Select

            End If
        Next

    End Sub

    ''' <summary>
    ''' The layout is four Int32 values (versionMajor, versionMinor, 0, monitor count), then 7
    ''' records of five Int32 values and a Boolean. That is 16 + 7 × 21 = 163 bytes, followed by
    ''' two length-prefixed strings.
    ''' </summary>
    Public Sub ReadConfigFile()
        Dim fileName As String
        Dim siVersionMajor, siVersionMinor, siReserved As Integer
        Dim monitorCount As Integer
        Dim x As Integer

        Try

            fileName = iniDirectory & "\" & CFG_FILE_NAME
            Dim fs As New FileInfo(fileName)

            ' Create the reader for data.
            Using r As BinaryReader = New BinaryReader(fs.OpenRead())

                siVersionMajor = r.ReadInt32()
                siVersionMinor = r.ReadInt32()
                siReserved = r.ReadInt32()

                ' A version or reserved-field mismatch skips the rest without an error, leaving
                ' saveWindow and the paths unchanged. Only an exception, such as a missing or
                ' short file, resets them.
                If (siVersionMajor = versionMajor) And (siVersionMinor = versionMinor) And (siReserved = 0) Then

                    monitorCount = r.ReadInt32()

                    ' A different monitor count skips the saved positions and paths in the same
                    ' way.
                    If (monitorCount = System.Windows.Forms.SystemInformation.MonitorCount) Then
                        For x = 0 To 6
                            saveWindow(x).windowState = r.ReadInt32()
                            saveWindow(x).top = r.ReadInt32()
                            saveWindow(x).left = r.ReadInt32()
                            saveWindow(x).height = r.ReadInt32()
                            saveWindow(x).width = r.ReadInt32()
                            saveWindow(x).open = r.ReadBoolean()
                        Next
                        startUpDirectory = r.ReadString()
                        firmwareUpdateFileName = r.ReadString()

                        ' Any stored windowState other than Maximized, Minimized or Normal becomes
                        ' Normal, so an out-of-range value never reaches Form.WindowState.
                        For x = 0 To 6
                            If saveWindow(x).windowState <> FormWindowState.Maximized And _
                               saveWindow(x).windowState <> FormWindowState.Minimized And _
                               saveWindow(x).windowState <> FormWindowState.Normal Then
                                saveWindow(x).windowState = FormWindowState.Normal
                            End If
                        Next

                    End If

                End If

            End Using

        Catch
            Debug.Print("----------  cfg File Error  -----------")
            resetWindowPositions()
            resetConfig()
        End Try
    End Sub

    ''' <summary>
    ''' Writes the layout that ReadConfigFile expects, in the same order: version major and minor, a
    ''' zero reserved value, the monitor count, seven window records and two strings. The record
    ''' count of seven is fixed here and in the reader, and the two must agree.
    ''' </summary>
    Private Sub WriteConfigFile()
        Dim FileName As String = iniDirectory & "\" & CFG_FILE_NAME
        Dim x As Integer

        Dim fs As New FileInfo(FileName)

        ' Create the writer for data.
        Using w As BinaryWriter = New BinaryWriter(fs.OpenWrite())

            w.Write(versionMajor)
            w.Write(versionMinor)
            w.Write(0)

            w.Write(System.Windows.Forms.SystemInformation.MonitorCount)
            For x = 0 To 6
                w.Write(saveWindow(x).windowState)
                w.Write(saveWindow(x).top)
                w.Write(saveWindow(x).left)
                w.Write(saveWindow(x).height)
                w.Write(saveWindow(x).width)
                w.Write(saveWindow(x).open)
            Next
            w.Write(startUpDirectory)

            If firmwareUpdateFileName = "" Then firmwareUpdateFileName = " "
            w.Write(firmwareUpdateFileName)

        End Using

    End Sub

    ''' <summary>
    ''' Hides the six tuning and data windows without disposing them. frmDataAcq and frmDiagnostics
    ''' are not touched.
    ''' </summary>
    Public Sub closeAllWindows()

        frmStageOne.Visible = False
        frmStageTwo.Visible = False
        frmStageThree.Visible = False
        frmConfig.Visible = False
        frmData.Visible = False
        frmExtra.Visible = False

    End Sub

    Private Sub delayTimer_tick(ByVal sender As Object, ByVal e As EventArgs)
        delayTimerCount += 1 ' 0.1 Second Timer
    End Sub

    ''' <summary>
    ''' Waits in steps of 100 ms while pumping messages. delayTimer raises delayTimerCount every 100
    ''' ms, and the loop spins on Application.DoEvents until the count is reached, so Delay(5) waits
    ''' about half a second. Because DoEvents dispatches other events, myTimer_tick and menu clicks
    ''' can run during the wait. A value of 0 or less returns at once.
    ''' </summary>
    Public Sub Delay(ByVal delayTimeInTenthsOfSeconds As Integer)

        delayTimer.Interval = 100

        delayTimerCount = 0
        delayTimer.Enabled = True

        While (delayTimerCount < delayTimeInTenthsOfSeconds)
            Application.DoEvents()
        End While

        delayTimer.Enabled = False

    End Sub

    ''' <summary>
    ''' Keeps ToolStrip3 flush with the right edge of the client area.
    ''' </summary>
    Private Sub frmMain_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        ToolStrip3.Left = Me.ClientSize.Width - ToolStrip3.Width
    End Sub

    ''' <summary>
    ''' Shows frmMsg modally, centred on this form, and returns its answer. The answer is read
    ''' before Dispose, so the next call gets a new default instance. If showing fails, the error
    ''' goes only to debug output and the enum's default value is returned.
    ''' </summary>
    Public Function myMsgBox(ByVal myMessage As String, ByVal myType As myMsgBoxType) As myMsgBoxAnswer
        Dim myReturn As myMsgBoxAnswer

        Try
            frmMsg.StartPosition = FormStartPosition.CenterParent
            frmMsg.myMessageString = myMessage
            frmMsg.myMessageType = myType

            frmMsg.ShowDialog(Me)
            myReturn = frmMsg.myMessageAnswer
            frmMsg.Dispose()
        Catch
            Debug.Print("myMsgbox Error")
        End Try

        Return myReturn


    End Function

    ''' <summary>
    ''' Asks only when dataChangedFlag is set. Yes calls saveData; any other answer returns with
    ''' nothing saved.
    ''' </summary>
    Public Sub CheckDataChanged()
        Dim myReturn As myMsgBoxAnswer

        If (dataChangedFlag = True) Then
            myReturn = myMsgBox("Controller data has changed! Save it?", myMsgBoxType.YesNo)
            If (myReturn = myMsgBoxAnswer.Yes) Then
                saveData()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Works like Delay but uses Timer3 at a 1 ms interval. The loop counts Timer3 ticks rather
    ''' than measured time, so the real wait depends on how often the Forms timer can tick.
    ''' </summary>
    Public Sub DelayMs(ByVal delayTimeInMs As Integer)

        Timer3.Interval = 1

        timer3Count = 0
        Timer3.Enabled = True

        While (timer3Count < delayTimeInMs)
            Application.DoEvents()
        End While
        Timer3.Enabled = False

    End Sub

    Private Sub Timer3_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer3.Tick
        timer3Count += 1 ' 0.001 Second Timer
    End Sub

    Private Sub frmMain_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ResizeEnd

    End Sub


    ''' <summary>
    ''' For a single-stage controller, stage(1) is forced off. If it was enabled, it is set to 0 and
    ''' written to the controller at once. A visible Stage 2 window is hidden and the data window is
    ''' set up again. Other controller types are left unchanged.
    ''' </summary>
    Public Sub setupControllerType()

        If (engineData.controllerType = CONTROLLER_TYPE_SINGLE) Then
            Debug.Print("Fix " & CStr(engineData.stage(1).enable))

            If (engineData.stage(1).enable > 0) Then
                engineData.stage(1).enable = 0
                frmCom.writeStage(1)
            End If
            If (frmStageTwo.Visible = True) Then
                frmStageTwo.Visible = False
                Call frmData.setupForm()
            End If

        End If
    End Sub

    ''' <summary>
    ''' A ramp type beyond rampTypeArray is reset to 0, and that stage is written to the controller
    ''' at once, unless writeFlag is False, as for data from a file.
    ''' </summary>
    Private Sub checkForBadData(Optional ByVal writeFlag As Boolean = True)
        Dim updateFlag As Boolean
        Dim x As Integer

        Debug.Print("CheckForBadData")

        ' If rampTypeArray ended at index 3, a stage with rampType 4 would be set to 0 and written
        ' to the controller, while 3 would stay as it is.
        For x = 0 To UBound(engineData.stage)
            updateFlag = False

            If (engineData.stage(x).rampType > UBound(rampTypeArray)) Then
                engineData.stage(x).rampType = 0
                updateFlag = True
                Debug.Print("checkForBadData: RampType " & CStr(x))
            End If

            If (updateFlag = True And writeFlag) Then frmCom.writeStage(x)

        Next

    End Sub

End Class
