' Shows live engine and solenoid readings in a read-only grid with three rows. Each enabled item
' takes a name cell and a value cell side by side, and items fill one column pair from top to
' bottom before moving right. setupForm turns the shared engine settings into enable and skip
' flags on the shared real-time records, sizes the grid to fit them, and then calls updateForm and
' moveForm. updateForm recomputes highlight state and writes names and values through drawItem,
' which moves the myRow/myCol cursor, so its two passes must visit items in the same order. The
' first item whose highlight drops is marked yellow until the button clears it, and OnPaint draws
' round stage indicators next to the stage labels.
Option Explicit On

Public Class frmData
    ''' <summary>
    ''' True only while the constructor runs. moveForm returns at once while it is set, so the
    ''' setupForm call inside the constructor builds the grid but leaves sizing and placement to the
    ''' first Resize.
    ''' </summary>
    Private setupFlag As Boolean = True
    ''' <summary>
    ''' Cursor for drawItem. myRow cycles 0, 1, 2, and myCol grows by 2 each time the row wraps back
    ''' to 0. updateForm seeds both before each pass.
    ''' </summary>
    Private myRow As Integer
    Private myCol As Integer

    Private WithEvents dataGrid As DataGridView = New DataGridView
    Private windowNumber As Integer
    Private myLabel(1) As Label
    Private infoLabel As Label
    Private myButton As Button

    ''' <summary>
    ''' Latch shared by every item. Once any item is marked with firstTransitionFlag, no other item
    ''' can be marked until myButtonClick resets this to False.
    ''' </summary>
    Dim firstDisableFlag As Boolean

    Sub New()
        MyBase.New()

        InitializeComponent()

        dataGrid = New DataGridView
        Me.Controls.Add(dataGrid)
        With dataGrid

            .ShowEditingIcon = False
            .ShowRowErrors = False
            .ShowCellToolTips = False
            .ShowCellErrors = False
            .AllowUserToAddRows = False
            .AllowUserToDeleteRows = False
            .AllowUserToResizeColumns = False
            .AllowUserToResizeRows = False

            .ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing
            .RowHeadersWidthSizeMode = DataGridViewRowHeadersWidthSizeMode.DisableResizing
            .ColumnHeadersBorderStyle = DataGridViewHeaderBorderStyle.Single
            .EnableHeadersVisualStyles = False

            .AutoSize = False
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.None
            .AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.None
            .MultiSelect = False
            .ColumnHeadersVisible = False
            .RowHeadersVisible = False
            .ShowCellToolTips = True
            .ReadOnly = True
            ' Three rows match the three-step row cycle in drawItem and the factor of 3 in the
            ' grid height computed by moveForm.
            .RowCount = 3
        End With

        ' Double buffering lets the frequent Refresh calls redraw the indicator circles in OnPaint
        ' without visible flicker.
        Me.DoubleBuffered = True
        Me.SetStyle(ControlStyles.DoubleBuffer, True)
        Me.SetStyle(ControlStyles.AllPaintingInWmPaint, True)

        Me.Text = "Data"
        ' Index into frmGlobal.saveWindow. It matches the value written to windowWithFocus on
        ' activation.
        windowNumber = frmDataWindowNumber
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.StartPosition = Windows.Forms.FormStartPosition.Manual
        Me.DoubleBuffered = True

        ' Two stage labels: index 0 serves stage 1 (or stage 3 when stage 1 is off), and index 1
        ' serves stage 2. updateForm sets their text and visibility, and moveForm places them.
        For i = 0 To UBound(myLabel)
            myLabel(i) = New Label
            Me.Controls.Add(myLabel(i))
            With myLabel(i)
                .AutoSize = True
            End With
        Next

        infoLabel = New Label
        Me.Controls.Add(infoLabel)
        With infoLabel
            .AutoSize = True
            ' Shown only when setupForm counts zero visible items and so builds a grid with no
            ' columns.
            .Text = "No data to display!"
            .Location = New Point(10, 10)
        End With

        myButton = New Button
        Me.Controls.Add(myButton)
        With myButton
            .AutoSize = True
            .Text = "Clear Yellow Block"
            AddHandler .Click, AddressOf myButtonClick
            ' Stays hidden until drawItem draws a name whose firstTransitionFlag is set.
            .Visible = False
        End With

        ' Runs before setupFlag is cleared, so the moveForm call at its end returns without laying
        ' anything out.
        setupForm()

        setupFlag = False

    End Sub


    ''' <summary>
    ''' Acknowledges the yellow block. It hides the button, rearms the latch, and clears the
    ''' transition flags, so the next updateForm draws those names in normal label colors again.
    ''' </summary>
    Public Sub myButtonClick(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim solenoidNum As Integer

        myButton.Visible = False
        firstDisableFlag = False
        frmGlobal.realTimeData.tps.firstTransitionFlag = False
        frmGlobal.realTimeData.map.firstTransitionFlag = False
        frmGlobal.realTimeData.lambda.firstTransitionFlag = False
        frmGlobal.realTimeData.egt.firstTransitionFlag = False
        frmGlobal.realTimeData.rpm.firstTransitionFlag = False
        frmGlobal.realTimeData.speed.firstTransitionFlag = False


        ' Percent items are not cleared here, because this form never calls checkForTransition on
        ' them and so never sets their flag.
        For solenoidNum = 0 To UBound(frmGlobal.realTimeData.solenoidGear)
            frmGlobal.realTimeData.solenoidGear(solenoidNum).firstTransitionFlag = False
        Next
        For solenoidNum = 0 To UBound(frmGlobal.realTimeData.solenoidArm)
            frmGlobal.realTimeData.solenoidArm(solenoidNum).firstTransitionFlag = False
        Next


    End Sub

    ''' <summary>
    ''' Rebuilds the layout from frmGlobal.engineData. It sets the enable and skip flags, counts the
    ''' cells those flags need, sizes and colors the grid, and then fills it and positions the
    ''' controls. updateForm places items using the enable flags set here, which is why the column
    ''' count below has room for them.
    ''' </summary>
    Public Sub setupForm()

        Diagnostics.Debug.Print("frmData: setupForm " & frmGlobal.engineData.stage(0).enable & " " & frmGlobal.engineData.stage(1).enable)

        If frmGlobal.engineData.tpsEnable > 0 Then
            frmGlobal.realTimeData.tps.enable = True
        Else
            frmGlobal.realTimeData.tps.enable = False
        End If

        If frmGlobal.engineData.rpmEnable > 0 Then
            frmGlobal.realTimeData.rpm.enable = True
        Else
            frmGlobal.realTimeData.rpm.enable = False
        End If

        If frmGlobal.engineData.mapEnable > 0 Then
            frmGlobal.realTimeData.map.enable = True
        Else
            frmGlobal.realTimeData.map.enable = False
        End If
        ' lambdaEnable gates both the lambda and EGT readings, and useEgtSensorFlag picks exactly
        ' one of them, so this code never enables both at once.
        If frmGlobal.engineData.lambdaEnable > 0 Then
            If frmGlobal.engineData.useEgtSensorFlag = 0 Then
                frmGlobal.realTimeData.lambda.enable = True
                frmGlobal.realTimeData.egt.enable = False
            Else
                frmGlobal.realTimeData.lambda.enable = False
                frmGlobal.realTimeData.egt.enable = True
            End If
        Else
            frmGlobal.realTimeData.lambda.enable = False
            frmGlobal.realTimeData.egt.enable = False
        End If

        If frmGlobal.engineData.speedEnable > 0 Then
            frmGlobal.realTimeData.speed.enable = True
        Else
            frmGlobal.realTimeData.speed.enable = False
        End If


        ' Each enabled stage adds three items: percent, arm and gear. A skipped arm or gear stays
        ' enabled, so it still takes its cell in the grid but is drawn blank.
        For stageNum = 0 To 2
            If frmGlobal.engineData.stage(stageNum).enable > 0 Then
                frmGlobal.realTimeData.solenoidPercent(stageNum).enable = True
                frmGlobal.realTimeData.solenoidArm(stageNum).enable = True
                frmGlobal.realTimeData.solenoidGear(stageNum).enable = True
                If frmGlobal.engineData.stage(stageNum).armType = ARM_TYPE_NOTHING Then
                    frmGlobal.realTimeData.solenoidArm(stageNum).skipFlag = True
                Else
                    frmGlobal.realTimeData.solenoidArm(stageNum).skipFlag = False
                End If
                If frmGlobal.engineData.stage(stageNum).firstGearEnable > 0 Then
                    frmGlobal.realTimeData.solenoidGear(stageNum).skipFlag = False
                Else
                    frmGlobal.realTimeData.solenoidGear(stageNum).skipFlag = True
                End If

            Else
                frmGlobal.realTimeData.solenoidPercent(stageNum).enable = False
                frmGlobal.realTimeData.solenoidGear(stageNum).enable = False
                frmGlobal.realTimeData.solenoidArm(stageNum).enable = False
            End If

        Next

        ' Counts grid cells rather than shown values: skipped arm or gear items are counted,
        ' because drawItem still advances into a cell for them.
        Dim numVisibleItems, numCols As Integer

        numVisibleItems = 0
        If frmGlobal.realTimeData.solenoidPercent(0).enable Then
            numVisibleItems = numVisibleItems + 3
        End If
        If frmGlobal.realTimeData.solenoidPercent(1).enable Then
            numVisibleItems = numVisibleItems + 3
        End If
        If frmGlobal.realTimeData.solenoidPercent(2).enable Then
            numVisibleItems = numVisibleItems + 3
        End If
        If frmGlobal.realTimeData.map.enable Then
            numVisibleItems = numVisibleItems + 1
        End If
        If frmGlobal.realTimeData.lambda.enable Then
            numVisibleItems = numVisibleItems + 1
        End If
        If frmGlobal.realTimeData.speed.enable Then
            numVisibleItems = numVisibleItems + 1
        End If
        If frmGlobal.realTimeData.tps.enable Then
            numVisibleItems = numVisibleItems + 1
        End If
        If frmGlobal.realTimeData.rpm.enable Then
            numVisibleItems = numVisibleItems + 1
        End If
        If frmGlobal.realTimeData.egt.enable Then
            numVisibleItems = numVisibleItems + 1
        End If

        ' Each column pair holds three items, so the column count is twice the number of items
        ' divided by three, rounded up. For example, two stages (6 items) plus rpm and tps (2)
        ' give 8 items, which need three pairs, so 6 columns. The Else case's 10 columns give 15
        ' cells, and the most this code enables is 3×3 + 5 = 14, since lambda and egt exclude each
        ' other.
        Select Case numVisibleItems
            Case 0
                numCols = 0
            Case 1 To 3
                numCols = 2
            Case 4 To 6
                numCols = 4
            Case 7 To 9
                numCols = 6
            Case 10 To 12
                numCols = 8
            Case Else
                numCols = 10
        End Select

        If numCols = 0 Then
            infoLabel.Visible = True
        Else
            infoLabel.Visible = False
        End If


        With dataGrid
            ' Columns are configured again on every call because changing ColumnCount may have
            ' just added columns with default settings.
            .RowCount = 3
            .ColumnCount = numCols
            Dim col As Integer
            For col = 0 To .ColumnCount - 1
                .Columns(col).SortMode = DataGridViewColumnSortMode.NotSortable
            Next

            .ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            .RowHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            Dim row As Integer
            For col = 0 To .ColumnCount - 1
                For row = 0 To .RowCount - 1
                    .Item(col, row).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                Next
            Next

            ' Steps over column pairs. numCols is always even, so col + 1 always exists. Every
            ' cell starts in label colors, and drawItem recolors only the cells it reaches.
            For col = 0 To .ColumnCount - 2 Step 2
                For row = 0 To .RowCount - 1
                    dataGrid.Item(col, row).Style.ForeColor = frmGlobal.foreColorLabel
                    dataGrid.Item(col, row).Style.BackColor = frmGlobal.backColorLabel
                    dataGrid.Item(col + 1, row).Style.ForeColor = frmGlobal.foreColorLabel
                    dataGrid.Item(col + 1, row).Style.BackColor = frmGlobal.backColorLabel
                Next
            Next
        End With

        ' updateForm fills the new cells for the current data, and moveForm then resizes the grid
        ' and columns.
        updateForm() 'update values after end setup or resize
        moveForm()
    End Sub

    ''' <summary>
    ''' Detects the first falling edge. It is called before highlight is recomputed, so
    ''' data.highlight still holds the previous update's value. If the item was highlighted and now
    ''' is not, and no item is latched yet, the item is marked for the yellow block. Because data is
    ''' passed ByRef, the flag is written back into the frmGlobal record that was passed in.
    ''' </summary>
    Public Sub checkForTransition(ByRef data As realTimeDataSubType)
        If data.highlight Then
            If firstDisableFlag = False Then
                data.firstTransitionFlag = True
                firstDisableFlag = True
            End If
        End If
    End Sub

    Public Sub updateForm()
        Dim row, col, stageNum As Integer

        For row = 0 To dataGrid.RowCount - 1
            For col = 0 To dataGrid.ColumnCount - 1
                ' Blanks every cell first so cells that this update does not reach show nothing
                ' left over from an earlier layout.
                dataGrid.Item(col, row).Value = ""
            Next
        Next

        ' The name pass starts at myCol -2. The first enabled item wraps the row from -1 to 0 and
        ' adds 2 to the column, so it lands at column 0. The value pass later starts at -1, so
        ' values land in column 1, 3 and so on.
        myRow = -1
        myCol = -2

        ' Sensor items are highlighted while validFlag > 0. Each checkForTransition call must come
        ' before highlight is set to False, or the previous state would be lost. egt is cleared
        ' without a check, so it never gets the yellow block here.
        If frmGlobal.realTimeData.map.validFlag > 0 Then
            frmGlobal.realTimeData.map.highlight = True
        Else
            checkForTransition(frmGlobal.realTimeData.map)
            frmGlobal.realTimeData.map.highlight = False
        End If

        If frmGlobal.realTimeData.tps.validFlag > 0 Then
            frmGlobal.realTimeData.tps.highlight = True
        Else
            checkForTransition(frmGlobal.realTimeData.tps)
            frmGlobal.realTimeData.tps.highlight = False
        End If

        If frmGlobal.realTimeData.lambda.validFlag > 0 Then
            frmGlobal.realTimeData.lambda.highlight = True
        Else
            checkForTransition(frmGlobal.realTimeData.lambda)
            frmGlobal.realTimeData.lambda.highlight = False
        End If

        If frmGlobal.realTimeData.egt.validFlag > 0 Then
            frmGlobal.realTimeData.egt.highlight = True
        Else
            frmGlobal.realTimeData.egt.highlight = False
        End If

        If frmGlobal.realTimeData.rpm.validFlag > 0 Then
            frmGlobal.realTimeData.rpm.highlight = True
        Else
            checkForTransition(frmGlobal.realTimeData.rpm)
            frmGlobal.realTimeData.rpm.highlight = False
        End If

        If frmGlobal.realTimeData.speed.validFlag > 0 Then
            frmGlobal.realTimeData.speed.highlight = True
        Else
            checkForTransition(frmGlobal.realTimeData.speed)
            frmGlobal.realTimeData.speed.highlight = False
        End If

        ' Solenoid items are highlighted while their calibrated value is above zero. Percent items
        ' are cleared without a transition check.
        For stageNum = 0 To 2
            If frmGlobal.realTimeData.solenoidArm(stageNum).cal > 0.0F Then
                frmGlobal.realTimeData.solenoidArm(stageNum).highlight = True
            Else
                checkForTransition(frmGlobal.realTimeData.solenoidArm(stageNum))
                frmGlobal.realTimeData.solenoidArm(stageNum).highlight = False
            End If

            If frmGlobal.realTimeData.solenoidGear(stageNum).cal > 0.0F Then
                frmGlobal.realTimeData.solenoidGear(stageNum).highlight = True
            Else
                checkForTransition(frmGlobal.realTimeData.solenoidGear(stageNum))
                frmGlobal.realTimeData.solenoidGear(stageNum).highlight = False
            End If

            If frmGlobal.realTimeData.solenoidPercent(stageNum).cal > 0.0F Then
                frmGlobal.realTimeData.solenoidPercent(stageNum).highlight = True
            Else
                frmGlobal.realTimeData.solenoidPercent(stageNum).highlight = False
            End If
        Next


        ' A single controller disables all of stage 2 at draw time, whatever setupForm decided.
        ' Otherwise only the percent slot's skip flag is cleared, and the arm and gear skip flags
        ' stay as setupForm set them.
        If frmGlobal.engineData.controllerType = CONTROLLER_TYPE_SINGLE Then
            frmGlobal.realTimeData.solenoidArm(1).skipFlag = True
            frmGlobal.realTimeData.solenoidArm(1).enable = False
            frmGlobal.realTimeData.solenoidPercent(1).skipFlag = True
            frmGlobal.realTimeData.solenoidPercent(1).enable = False
            frmGlobal.realTimeData.solenoidGear(1).skipFlag = True
            frmGlobal.realTimeData.solenoidGear(1).enable = False
        Else
            frmGlobal.realTimeData.solenoidPercent(1).skipFlag = False
        End If

        ' The first pass writes item names into the even columns. The item order here must match
        ' the value pass below, or values would land next to the wrong names.
        For stageNum = 0 To 2
            drawItem(frmGlobal.realTimeData.solenoidPercent(stageNum), True)
            drawItem(frmGlobal.realTimeData.solenoidArm(stageNum), True)
            drawItem(frmGlobal.realTimeData.solenoidGear(stageNum), True)
        Next

        drawItem(frmGlobal.realTimeData.rpm, True)
        drawItem(frmGlobal.realTimeData.tps, True)
        drawItem(frmGlobal.realTimeData.map, True)
        drawItem(frmGlobal.realTimeData.lambda, True)
        drawItem(frmGlobal.realTimeData.egt, True)
        drawItem(frmGlobal.realTimeData.speed, True)

        myRow = -1
        myCol = -1
        ' The stage 3 percent slot shows the stage 1 and stage 2 percents together. For example,
        ' cal values 12.34 and 5 give "12.3%  (5.0%)". The on and off strings are equal, so the
        ' text does not depend on stage 3's own cal. It is set between the passes, so this same
        ' update's value pass shows it.
        frmGlobal.realTimeData.solenoidPercent(2).onString = frmGlobal.realTimeData.solenoidPercent(0).cal.ToString("F1") _
            & "%  (" & frmGlobal.realTimeData.solenoidPercent(1).cal.ToString("F1") & "%)"
        frmGlobal.realTimeData.solenoidPercent(2).offString = frmGlobal.realTimeData.solenoidPercent(2).onString


        For stageNum = 0 To 2
            drawItem(frmGlobal.realTimeData.solenoidPercent(stageNum), False)
            drawItem(frmGlobal.realTimeData.solenoidArm(stageNum), False)
            drawItem(frmGlobal.realTimeData.solenoidGear(stageNum), False)
        Next


        drawItem(frmGlobal.realTimeData.rpm, False)
        drawItem(frmGlobal.realTimeData.tps, False)
        drawItem(frmGlobal.realTimeData.map, False)
        drawItem(frmGlobal.realTimeData.lambda, False)
        drawItem(frmGlobal.realTimeData.egt, False)
        drawItem(frmGlobal.realTimeData.speed, False)

        ' Label 0 names stage 1, or stage 3 when stage 1 is off. The solenoid time is appended
        ' only for time-based ramps; for example, 1.5 becomes " (Time 1.50 sec)".
        If frmGlobal.engineData.stage(0).enable > 0 Or frmGlobal.engineData.stage(2).enable > 0 Then
            myLabel(0).Visible = True
            If frmGlobal.engineData.stage(0).enable > 0 Then
                myLabel(0).Text = "Stage #1 Retard "
                If frmGlobal.engineData.stage(0).rampType = RAMP_TYPE_TIME Then
                    myLabel(0).Text = myLabel(0).Text & " (Time " & frmGlobal.realTimeData.solenoidTime(0).ToString("F2") & " sec)"
                End If
            Else
                myLabel(0).Text = "Stage #3 Retard "
                If frmGlobal.engineData.stage(2).rampType = RAMP_TYPE_TIME Then
                    myLabel(0).Text = myLabel(0).Text & " (Time " & frmGlobal.realTimeData.solenoidTime(2).ToString("F2") & " sec)"
                End If
            End If
        Else
            myLabel(0).Visible = False
        End If

        If frmGlobal.engineData.stage(1).enable > 0 Then
            ' On a single controller the stage 2 label is hidden, but its text is still kept up to
            ' date.
            If frmGlobal.engineData.controllerType = CONTROLLER_TYPE_SINGLE Then
                myLabel(1).Visible = False
            Else
                myLabel(1).Visible = True
            End If
            myLabel(1).Text = "Stage #2 Retard "
            If frmGlobal.engineData.stage(1).rampType = RAMP_TYPE_TIME Then
                myLabel(1).Text = myLabel(1).Text & " (Time " & frmGlobal.realTimeData.solenoidTime(1).ToString("F2") & " sec)"
            End If
        Else
            myLabel(1).Visible = False
        End If
    End Sub


    ''' <summary>
    ''' Writes one item into the cell the cursor moves to. Disabled items take no cell and leave the
    ''' cursor alone. Skipped items move the cursor but are drawn blank in label colors.
    ''' drawNameFlag picks the name pass (yellow when a first transition is latched) or the value
    ''' pass.
    ''' </summary>
    Private Sub drawItem(ByVal data As realTimeDataSubType, ByVal drawNameFlag As Boolean)
        If data.enable Then
            If myRow = 0 Then
                myRow = 1
            ElseIf myRow = 1 Then
                myRow = 2
            Else
                myRow = 0
                myCol = myCol + 2
            End If

            If data.skipFlag Then
                dataGrid.Item(myCol, myRow).Value = ""
                dataGrid.Item(myCol, myRow).Style.ForeColor = frmGlobal.foreColorLabel
                dataGrid.Item(myCol, myRow).Style.BackColor = frmGlobal.backColorLabel
            Else
                If drawNameFlag Then
                    dataGrid.Item(myCol, myRow).Value = data.name
                    If data.firstTransitionFlag Then
                        dataGrid.Item(myCol, myRow).Style.ForeColor = Color.Black
                        dataGrid.Item(myCol, myRow).Style.BackColor = Color.Yellow
                        myButton.Visible = True
                    Else
                        dataGrid.Item(myCol, myRow).Style.ForeColor = frmGlobal.foreColorLabel
                        dataGrid.Item(myCol, myRow).Style.BackColor = frmGlobal.backColorLabel
                    End If
                Else
                    ' Items without an onString show the number with their own format and unit.
                    ' Items with one show onString when cal > 0 and offString otherwise.
                    If data.onString = "" Then
                        dataGrid.Item(myCol, myRow).Value = Format(data.cal, data.formatStr) & " " & data.unitStr
                    Else
                        If data.cal > 0.0F Then
                            dataGrid.Item(myCol, myRow).Value = data.onString
                        Else
                            dataGrid.Item(myCol, myRow).Value = data.offString
                        End If
                    End If
                    ' errorFlag takes priority over highlight. Highlighted values without an error
                    ' are black on lime, and all others use the data colors.
                    If data.highlight Then
                        If data.errorFlag Then
                            dataGrid.Item(myCol, myRow).Style.ForeColor = frmGlobal.foreColorError
                            dataGrid.Item(myCol, myRow).Style.BackColor = frmGlobal.backColorError
                        Else
                            dataGrid.Item(myCol, myRow).Style.ForeColor = Color.Black
                            dataGrid.Item(myCol, myRow).Style.BackColor = Color.Lime
                        End If
                    Else
                        If data.errorFlag Then
                            dataGrid.Item(myCol, myRow).Style.ForeColor = frmGlobal.foreColorError
                            dataGrid.Item(myCol, myRow).Style.BackColor = frmGlobal.backColorError
                        Else
                            dataGrid.Item(myCol, myRow).Style.ForeColor = frmGlobal.foreColorData
                            dataGrid.Item(myCol, myRow).Style.BackColor = frmGlobal.backColorData
                        End If
                    End If
                End If

            End If
        End If
    End Sub

    ''' <summary>
    ''' Fits the grid to the current client width and places the labels and button under it. It runs
    ''' on every Resize and at the end of setupForm.
    ''' </summary>
    Private Sub moveForm()
        Dim height As Single
        Dim num As Integer

        If setupFlag Then
            Exit Sub
        End If

        With dataGrid
            ' The height is three rows plus 2 pixels each for borders. With no columns the grid is
            ' hidden and kept 10 pixels tall, so the labels below sit near the top.
            If .ColumnCount > 1 Then
                height = (.Rows(0).Height + 2) * 3
                dataGrid.Visible = True
            Else
                height = 10.0F
                dataGrid.Visible = False

            End If
            .Location = New Point(1, 1)
            .Size = New Point(Me.ClientSize.Width - 2, height)

            Dim colWidth As Single
            ' Splits the grid width evenly after reserving one pixel per column, then clamps it to
            ' 75–200. For example, a grid 800 wide with 6 columns gives (800 − 6) / 6 ≈ 132.3,
            ' which becomes 132 when stored as an integer width.
            colWidth = (.Size.Width - .ColumnCount) / .ColumnCount
            If colWidth < 75 Then colWidth = 75
            If colWidth > 200 Then colWidth = 200
            For num = 0 To .ColumnCount - 1
                .Columns(num).Width = colWidth
            Next
        End With

        ' Label 0 starts at x 30, and label 1 starts 50 pixels past label 0's right edge. This
        ' leaves room for the circle OnPaint draws just left of each label.
        myLabel(0).Location = New Point(30, dataGrid.Height + 10)
        myLabel(1).Location = New Point(myLabel(0).Right + 50, dataGrid.Height + 10)
        myButton.Location = New Point(dataGrid.Right - myButton.Width - 5, dataGrid.Bottom + 5)

    End Sub

    Private Sub frmData_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        ' Records which window has focus, using the same index stored in windowNumber.
        frmGlobal.windowWithFocus = frmDataWindowNumber
    End Sub

    Private Sub frmData_Deactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        frmGlobal.windowWithFocus = frmMainWindowNumber
    End Sub

    ''' <summary>
    ''' A user close marks the window closed in the saved settings, while other close reasons leave
    ''' it marked open. When overrideDisposeFlag is set, the close is cancelled and the form is only
    ''' hidden, so this instance stays usable.
    ''' </summary>
    Private Sub frmData_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If e.CloseReason = CloseReason.UserClosing Then
            frmGlobal.saveWindow(windowNumber).open = False
        End If

        frmGlobal.saveWindow(windowNumber).windowState = Me.WindowState
        If frmGlobal.overrideDisposeFlag Then
            e.Cancel = True
            Me.Visible = False
        End If
    End Sub


    ''' <summary>
    ''' Marks the window open and restores the saved bounds only in normal state. It then applies
    ''' the saved window state, shows the form, and rebuilds the layout from the current settings.
    ''' </summary>
    Public Sub setupWindow()
        frmGlobal.saveWindow(windowNumber).open = True
        If Me.WindowState = FormWindowState.Normal Then
            Me.Top = frmGlobal.saveWindow(windowNumber).top
            Me.Left = frmGlobal.saveWindow(windowNumber).left
            Me.Width = frmGlobal.saveWindow(windowNumber).width
            Me.Height = frmGlobal.saveWindow(windowNumber).height
        End If
        Me.WindowState = frmGlobal.saveWindow(windowNumber).windowState
        Me.Visible = True
        setupForm()
    End Sub

    ''' <summary>
    ''' Saves bounds only in normal state, so the bounds of a minimized or maximized window never
    ''' replace the normal ones.
    ''' </summary>
    Public Sub SaveFormPosition()
        If Me.WindowState = FormWindowState.Normal Then
            frmGlobal.saveWindow(windowNumber).top = Me.Top
            frmGlobal.saveWindow(windowNumber).left = Me.Left
            frmGlobal.saveWindow(windowNumber).width = Me.Width
            frmGlobal.saveWindow(windowNumber).height = Me.Height
        End If
    End Sub

    Private Sub frmData_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        moveForm()
    End Sub

    Private Sub frmData_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ResizeEnd
        Debug.Print(Me.Width & " " & Me.Height)
        SaveFormPosition()
        Me.Refresh()
    End Sub


    Private Sub dataGrid_CellFormatting(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellFormattingEventArgs) Handles dataGrid.CellFormatting
        ' Selection colors copy the cell's own colors, so the selected cell looks like the others
        ' and the highlight colors stay visible.
        e.CellStyle.SelectionBackColor = e.CellStyle.BackColor
        e.CellStyle.SelectionForeColor = e.CellStyle.ForeColor
    End Sub

    ''' <summary>
    ''' Repaints the form so OnPaint redraws the indicator circles from the latest digital output
    ''' values.
    ''' </summary>
    Sub updateDigital()
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' Draws a circle one label-height wide just left of each stage label that is in use: lime when
    ''' its digital output is above zero, gray otherwise. The first circle follows the stage 1 or
    ''' stage 3 output, matching label 0.
    ''' </summary>
    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        Dim diam, x, y As Single

        If frmGlobal.engineData.stage(0).enable > 0 Or frmGlobal.engineData.stage(2).enable > 0 Then
            diam = myLabel(0).Height
            x = myLabel(0).Left - diam
            y = myLabel(0).Top
            If frmGlobal.realTimeData.solenoidDigitalOut(0) > 0 Or frmGlobal.realTimeData.solenoidDigitalOut(2) > 0 Then
                e.Graphics.FillEllipse(Brushes.Lime, x, y, diam, diam)
                e.Graphics.DrawEllipse(Pens.Black, x, y, diam, diam)
            Else
                e.Graphics.FillEllipse(Brushes.Gray, x, y, diam, diam)
                e.Graphics.DrawEllipse(Pens.Black, x, y, diam, diam)
            End If
        End If

        If frmGlobal.engineData.stage(1).enable > 0 Then
            diam = myLabel(1).Height
            x = myLabel(1).Left - diam
            y = myLabel(1).Top
            If frmGlobal.realTimeData.solenoidDigitalOut(1) > 0 Then
                e.Graphics.FillEllipse(Brushes.Lime, x, y, diam, diam)
                e.Graphics.DrawEllipse(Pens.Black, x, y, diam, diam)
            Else
                e.Graphics.FillEllipse(Brushes.Gray, x, y, diam, diam)
                e.Graphics.DrawEllipse(Pens.Black, x, y, diam, diam)
            End If
        End If

        MyBase.OnPaint(e)
    End Sub


End Class
