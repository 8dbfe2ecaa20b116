Public Class frmDataAcq

    Private dataAcqStartPage As UInt16
    Private dataAcqCurrentPage As UInt16
    Private dataAcqData(,) As Byte

    Private Sub readPage(ByVal page As UInt16, Optional ByVal printFlag As Boolean = False)
        Dim i As Integer
        Dim x As Integer
        Dim y As Integer

        Dim myFlag As Boolean

        myFlag = readDataAcqPage(page)
        If (myFlag) Then
            If (printFlag) Then
                i = 0
                ' This prints 16 rows of 16 bytes, which covers the full 256-byte page.
                For y = 0 To 15
                    For x = 0 To 15
                        TextBox1.AppendText(hex1(dataAcqPage(i)) & " ")
                        i = i + 1
                    Next
                    TextBox1.AppendText(vbCrLf)
                Next
                TextBox1.AppendText(vbCrLf)
            End If
        Else
            ' A failed read leaves ecuOnline False, which stops getFile from writing the file.
            ecuOnline = False
            MsgBox("DataAcq Error")
            TextBox1.AppendText("DataError" & vbCrLf)
        End If

        If (printFlag) Then TextBox1.AppendText(vbCrLf)

    End Sub

    Private Function createHeader() As String
        Dim s As String
        s = "Time,Rpm,Speed,TPS,Pressure,Lambda/AFR,"
        s = s + "Solenoid 1 Percent, Solenoid 1 OverCurrent, Solenoid 1 Status,"
        s = s + "Solenoid 2 Percent, Solenoid 2 OverCurrent, Solenoid 2 Status,"
        s = s + "battery,Temp,Solenoid 1 Time,Solenoid 2 Time,Lambda/AFR Factor,Sensor Status"
        s = s + vbCrLf
        Return s
    End Function

    'take the current dataAcqData(x,index) and decode it into the csv file format
    'each page is 256 bytes long - 8 lines of 32 bytes each
    'the page has a 256 length array. Each page has 8 different data sets
    'so decode each dataset one to eight by going through pageData array by increments of 32
    Private Function decodepage(ByVal initTimeFlag As Boolean, ByVal index As Integer) As String
        Dim decodeData As Single
        Dim ScaleData As Single
        Dim i As Integer
        Dim pageData(255) As Single

        Dim TimeFlag As Boolean

        Dim outputString As String
        Dim x As Integer

        'take the pages value from the global array
        For i = 0 To 255
            pageData(i) = dataAcqData(i, index)
        Next

        outputString = ""

        TimeFlag = initTimeFlag
        For x = 0 To 7 'each page has 8 seperate data sets

            ' Two-byte fields are high byte first. For example, bytes 3 and 232 give 3 * 256 + 232
            ' = 1000.
            ScaleData = pageData((x * 32)) * 256 + pageData((x * 32) + 1)    'dataAcqTcnt
            If (TimeFlag) Then
                TimeFlag = False
                ' The time is reset only for the first data set of the oldest page. The counters
                ' carry over between decodepage calls, so each later page continues the running
                ' time.
                dataAcquisitionTime = 0
                dataAcquisitionTcnt = ScaleData
                dataAcquisitionTcntOld = dataAcquisitionTcnt
            Else
                dataAcquisitionTcnt = ScaleData
                ' The tick counter is 16 bits wide and wraps. For example, old 65000 and new 500
                ' give -64500 + 65536 = 1036 ticks, which is 1036 / 375000 ≈ 0.0028 s added.
                ScaleData = dataAcquisitionTcnt - dataAcquisitionTcntOld
                dataAcquisitionTcntOld = dataAcquisitionTcnt
                If (ScaleData < 0) Then
                    ScaleData = 65536 + ScaleData
                End If
                dataAcquisitionTime = dataAcquisitionTime + (ScaleData / 375000.0)
            End If
            outputString = outputString + Format(dataAcquisitionTime, "0.000") + ","

            decodeData = pageData((x * 32) + 2) * 256 + pageData((x * 32) + 3)    'Rpm
            outputString = outputString + Format(decodeData, "F0") + ","

            decodeData = pageData((x * 32) + 4) * 256 + pageData((x * 32) + 5)    'Vss
            ScaleData = decodeData / 10
            outputString = outputString + Format(ScaleData, "F1") + ","

            decodeData = SignedIntConversion(pageData((x * 32) + 6), (pageData((x * 32) + 7)))    'Tps
            ScaleData = decodeData / 10
            outputString = outputString + Format(ScaleData, "F1") + ","

            decodeData = SignedIntConversion(pageData((x * 32) + 8), (pageData((x * 32) + 9)))    'Pressure 
            outputString = outputString + Format(decodeData, "F0") + ","

            ' lambda
            decodeData = SignedIntConversion(pageData((x * 32) + 10), (pageData((x * 32) + 11)))    'Lambda 
            ScaleData = decodeData / 100
            outputString = outputString + Format(ScaleData, "F2") + ","

            decodeData = SignedIntConversion(pageData((x * 32) + 12), (pageData((x * 32) + 13)))    'Map
            ScaleData = decodeData / 10
            outputString = outputString + Format(ScaleData, "F1") + ","

            decodeData = pageData((x * 32) + 14)    'Tgs
            outputString = outputString + Format(decodeData, "F0") + ","

            decodeData = pageData((x * 32) + 15)    'HallEffect
            outputString = outputString + Format(decodeData, "F0") + ","

            decodeData = SignedIntConversion(pageData((x * 32) + 16), (pageData((x * 32) + 17)))    'BaroCompensationFactor 
            ScaleData = decodeData / 10
            outputString = outputString + Format(ScaleData, "F1") + ","

            decodeData = pageData((x * 32) + 18)    'Status 
            outputString = outputString + Format(decodeData, "F0") + ","

            decodeData = pageData((x * 32) + 19)    'VersionCount 
            outputString = outputString + Format(decodeData, "F0") + ","

            decodeData = pageData((x * 32) + 20)    'mode
            ScaleData = decodeData / 10
            outputString = outputString + Format(ScaleData, "F1") + ","

            decodeData = pageData((x * 32) + 21)    'lambdaState 
            outputString = outputString + Format(decodeData, "F0") + ","

            decodeData = pageData((x * 32) + 22) * 256 + pageData((x * 32) + 23)    'soLenoid(0)] 
            ScaleData = decodeData / 100
            outputString = outputString + Format(ScaleData, "F2") + ","

            decodeData = pageData((x * 32) + 24) * 256 + pageData((x * 32) + 25)    'soLenoid(1)]
            ScaleData = decodeData / 100
            outputString = outputString + Format(ScaleData, "F2") + ","

            decodeData = pageData((x * 32) + 26) * 256 + pageData((x * 32) + 27)    'Stepper Position
            ScaleData = decodeData / 10
            outputString = outputString + Format(ScaleData, "F1") + ","

            decodeData = pageData((x * 32) + 28)    'SensorStatus 
            ' Each 32-byte set yields 18 fields, matching the 18 header columns. Offsets 29 to 31
            ' are never read.
            outputString = outputString + Format(decodeData, "F0")

            outputString = outputString + vbCrLf

        Next x

        Return outputString
    End Function

    Private Function checkPageForValue(ByVal value As Byte) As Boolean
        Dim myFlag As Boolean
        Dim i As Integer

        myFlag = True
        For i = 0 To UBound(dataAcqPage)
            ' The result is True only when every byte of the page equals value.
            If (dataAcqPage(i) <> value) Then
                myFlag = False
            End If
        Next

        Return myFlag
    End Function

    Private Sub getFile(ByVal firstFileFlag As Boolean)
        Dim foundFirstPageFlag As Boolean
        Dim foundSecondPageFlag As Boolean
        Dim dataAcqDataPointer As Integer
        Dim i As Integer
        Dim myFlag As Boolean

        Dim oldTimerState As Boolean

        oldTimerState = frmMain.myTimer.Enabled
        ' The timer is restored to whatever state it had before, not forced on.
        frmMain.myTimer.Enabled = False

        flushUsbBuffer()

        ' get the Directory pointer info
        ' only get data access directory once unless "Get Data" is selected
        If (firstFileFlag) Then
            ' The directory is read only for the newest run. Later runs reuse dataAcqCurrentPage.
            myFlag = readDataAcqDirectory()
        Else
            myFlag = True
        End If
        ' if first file is clicked, start at the beginning of the data aquisition and find it
        ' if get data is presssed, go back one page
        If (myFlag) Then
            If (firstFileFlag) Then
                ' get the start point of the data acq
                ' 16 bit pointer

                dataAcqStartPage = (dataAcqDirectory(0) * 256) + dataAcqDirectory(1)

                'start dataacq search at the end of data acq
                dataAcqCurrentPage = dataAcqStartPage

                'read the starting point page and check to see if it is free
                TextBox1.AppendText("Last page: " & dataAcqCurrentPage & vbCrLf)
                readPage(dataAcqCurrentPage)
                ' From the directory's start page, the run end is expected as a page filled with
                ' 255. The page before it must be filled with 85, and the page before that with
                ' 170. Only when all three match does the backward search start.
                myFlag = checkPageForValue(255)
                If (myFlag) Then
                    'if not free, check the previous page to see 
                    getPreviousPage()
                    'read the starting point page and check to see if it is free
                    readPage(dataAcqCurrentPage)
                    myFlag = checkPageForValue(85)
                End If
                If (myFlag) Then
                    getPreviousPage()
                    readPage(dataAcqCurrentPage)
                    myFlag = checkPageForValue(170)
                End If
            Else 'not first file
                ' dataAcqCurrentPage still points at the 85-filled start page left by the previous
                ' search. That page, then a 170-filled page before it, must match again for the
                ' search to start. Button2 stays disabled until Button1 has run once, so this
                ' value and the directory are set.
                TextBox1.AppendText("Last page: " & dataAcqCurrentPage & "   ")
                readPage(dataAcqCurrentPage)
                myFlag = checkPageForValue(85)
                If (myFlag) Then
                    'if not free, check the previous page to see
                    getPreviousPage()
                    readPage(dataAcqCurrentPage)
                    myFlag = checkPageForValue(170)
                End If
            End If 'not firstFile

            If (myFlag) Then
                TextBox1.AppendText("Searching   ")
                foundFirstPageFlag = False
                foundSecondPageFlag = False

                dataAcqDataPointer = 0
                ReDim dataAcqData(255, dataAcqDataPointer)
                ' The loop stops as soon as either flag is set, or once a failed read has taken the
                ' controller offline. If page 0 is reached before a page filled with 85 is found,
                ' foundSecondPageFlag stays set and no file is written.
                Do While ((Not foundFirstPageFlag) And (Not foundSecondPageFlag) And ecuOnline)
                    getPreviousPage()
                    readPage(dataAcqCurrentPage)
                    For i = 0 To 255
                        dataAcqData(i, dataAcqDataPointer) = dataAcqPage(i)
                    Next
                    dataAcqDataPointer = dataAcqDataPointer + 1
                    ' ReDim Preserve may only grow the last dimension, so pages are stored as
                    ' columns, with 256 bytes per column.
                    ReDim Preserve dataAcqData(255, dataAcqDataPointer)

                    myFlag = checkPageForValue(85)
                    If (myFlag) Then
                        TextBox1.AppendText("Start Page: " & dataAcqCurrentPage & vbCrLf)
                        foundFirstPageFlag = True
                    End If
                    If (dataAcqCurrentPage = 0) Then
                        foundSecondPageFlag = True
                    End If
                Loop ' not found the start of the datalog        

                'if both not found, then dataLog start page found
            End If 'control over written pages found
        End If

        ' Only a run whose start page was found is written; a failed directory read or marker
        ' check finds none.
        If (foundFirstPageFlag And Not foundSecondPageFlag) Then
            If (ecuOnline) Then
                readFile()
            End If
        End If

        flushUsbBuffer()

        frmMain.myTimer.Enabled = oldTimerState

    End Sub

    Private Sub readFile()
        Dim abortFlag As Boolean
        Dim errorFlag As Boolean
        Dim fileName As String
        Dim outputString As String
        Dim firstPageFlag As Boolean

        Dim dataAcqDataPointer As Integer

        Dim saveFileDialog As New SaveFileDialog
        Dim Stream As IO.StreamWriter

        Dim myFlag As Boolean

        Dim _myAnswer As myMsgBoxAnswer

        fileName = ""
        outputString = ""

        saveFileDialog.InitialDirectory = My.Application.Info.DirectoryPath
        saveFileDialog.Filter = "CSV Files (*.csv)|*.csv|All Files (*.*)|*.*"
        saveFileDialog.DefaultExt = ".csv"
        ' The built-in overwrite prompt is turned off because FileExists and myMsgBox ask instead.
        saveFileDialog.OverwritePrompt = False
        saveFileDialog.FilterIndex = 1

        If saveFileDialog.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
            If saveFileDialog.FileName <> "" Then
                abortFlag = False
                fileName = saveFileDialog.FileName

                myFlag = True
                ' check to see if file exists
                If (FileExists(fileName)) Then
                    _myAnswer = frmMain.myMsgBox("File " & fileName & " already exists!" & vbCrLf & "Do you want to replace it?", myMsgBoxType.YesNo)
                    If (_myAnswer <> myMsgBoxAnswer.Yes) Then
                        myFlag = False ' dont write the file
                        abortFlag = True
                    End If
                End If

                firstPageFlag = True
                If (myFlag) Then
                    frmMain.Cursor = Cursors.WaitCursor
                    Stream = New System.IO.StreamWriter(fileName)
                    Using (Stream)

                        Stream.Write(createHeader)
                        ' Columns are filled newest-first while walking back through memory, and
                        ' the loop always leaves one empty column after the last page read. The
                        ' last page read is the start-marker page, filled with 85. Starting at
                        ' UBound - 2 skips both, so the output runs from the oldest page to the
                        ' newest and time accumulates forward.
                        For dataAcqDataPointer = UBound(dataAcqData, 2) - 2 To 0 Step -1
                            outputString = decodepage(firstPageFlag, dataAcqDataPointer)
                            Stream.Write(outputString)
                            firstPageFlag = False
                        Next

                        Stream.Close()

                    End Using

                End If ' myflag writefile
                ' The cursor is reset even when the user declines to replace an existing file.
                frmMain.Cursor = Cursors.Default
                If (abortFlag) Then
                    frmMain.myMsgBox("File Transfer Canceled!", myMsgBoxType.Critical)
                Else
                    If (errorFlag) Then
                        frmMain.myMsgBox("File Transfer Error!" & vbCrLf & "Possible loss of data", myMsgBoxType.Critical)
                    Else
                        frmMain.myMsgBox("File Transfer Success!", myMsgBoxType.Ok)
                    End If
                End If
            End If
        End If

    End Sub

    Public Sub New()

        ' The array is created with two columns so it exists before any search has run.
        ReDim dataAcqData(255, 1)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Button2.Enabled = False
        Me.Text = "Data Acquisition"

    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        getFile(False)
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        getFile(True)
        Button2.Enabled = True
    End Sub

    Private Sub getPreviousPage()
        If (dataAcqCurrentPage = 0) Then
            ' Pages wrap backwards from 0 to 32767, so the search walks memory as a ring.
            dataAcqCurrentPage = 32767
        Else
            dataAcqCurrentPage = dataAcqCurrentPage - 1
        End If
    End Sub


End Class
