Imports System.Collections.Concurrent
Imports System.Runtime.ExceptionServices
Imports System.Threading

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Runs the program on one thread, as the program itself does, and answers its dialogs as a user
''' would.
''' </summary>
Module Ui

    Private ReadOnly work As New BlockingCollection(Of Action)
    Private ReadOnly formsThread As Thread = StartFormsThread()

    Private Function StartFormsThread() As Thread
        Dim thread As New Thread(Sub()
                                     For Each item As Action In work.GetConsumingEnumerable()
                                         item()
                                     Next
                                 End Sub)
        thread.IsBackground = True
        thread.SetApartmentState(ApartmentState.STA)
        thread.Start()
        Return thread
    End Function

    ''' <summary>
    ''' Runs a test on the program's thread and hands back what it threw.
    ''' </summary>
    Public Sub Run(ByVal test As Action)
        Dim failure As ExceptionDispatchInfo = Nothing
        Using done As New ManualResetEventSlim()
            work.Add(Sub()
                         Try
                             test()
                         Catch ex As Exception
                             failure = ExceptionDispatchInfo.Capture(ex)
                         End Try
                         done.Set()
                     End Sub)
            done.Wait()
        End Using
        If failure IsNot Nothing Then failure.Throw()
    End Sub

    Public Function NewFolder() As String
        Dim folder As String = Path.Combine(Path.GetTempPath(), "telletra-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Return folder
    End Function

    Public ReadOnly Property Main As frmMain
        Get
            Return Forms.frmMain
        End Get
    End Property

    ''' <summary>
    ''' Closes what the test before left open, offering no save, plugs in the controller of the
    ''' unit folder and opens the main window as the program does at start.
    ''' </summary>
    Public Function Start(ByVal unit As String, ByVal ParamArray replies() As Object) As List(Of String)
        ' The program keeps its window layout under the user's application data.
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", NewFolder())
        Environment.SetEnvironmentVariable("TELLETRA_UNIT_DIR", unit)
        dataChangedFlag = False
        CloseMain()
        ReDim saveWindow(NUMBER_OF_WINDOWS)
        Return Answering(Sub() Main.Show(), replies)
    End Function

    ''' <summary>
    ''' Closes the main window as File > Exit does. The program ends with it; here its live
    ''' readings timer has to be stopped.
    ''' </summary>
    Public Sub CloseMain()
        Dim closing As frmMain = Main
        closing.Close()
        closing.myTimer.Enabled = False
        Forms.frmMain = Nothing
    End Sub

    ''' <summary>
    ''' A controller holding the program's defaults, as changed by configure, in its memory.
    ''' </summary>
    Public Function DefaultUnit(Optional ByVal configure As Action = Nothing) As String
        Dim unit As String = Path.Combine(NewFolder(), "unit")
        Start(unit, "Yes", "Ok")
        If configure IsNot Nothing Then configure()
        Directory.CreateDirectory(unit)
        findTheEcu(False)
        com.writeConfig()
        For stage As Byte = 0 To 2
            com.writeStage(stage)
        Next
        writeExtra()
        Answering(Sub() saveData(), "Ok")
        Return unit
    End Function

    ''' <summary>
    ''' The same controller after a power cycle: a new unit with the memory the old one saved.
    ''' </summary>
    Public Function PowerCycled(ByVal unit As String) As String
        Dim cycled As String = NewFolder()
        File.Copy(Path.Combine(unit, "memory.bin"), Path.Combine(cycled, "memory.bin"))
        Return cycled
    End Function

    ''' <summary>
    ''' Gives the unit a readings frame with the given bytes, as index and value pairs.
    ''' </summary>
    Public Sub Readings(ByVal unit As String, ByVal ParamArray indexAndValue() As Integer)
        Dim frame(63) As Byte
        frame(0) = Asc("P")
        frame(1) = Asc("E")
        frame(62) = Asc("E")
        frame(63) = Asc("P")
        For i As Integer = 0 To UBound(indexAndValue) Step 2
            frame(indexAndValue(i)) = CByte(indexAndValue(i + 1))
        Next
        File.WriteAllBytes(Path.Combine(unit, "readings.bin"), frame)
    End Sub

    ''' <summary>
    ''' Runs action and answers each modal window it opens with the next reply: the text of the
    ''' button to press, a file name for a file dialog, or an Action(Of Form) that works the window.
    ''' Returns the messages shown, or the window titles where there is no message; a window with
    ''' no reply left is closed and listed as unexpected.
    ''' </summary>
    Public Function Answering(ByVal action As Action, ByVal ParamArray replies() As Object) As List(Of String)
        Dim shown As New List(Of String)
        Dim pending As New Queue(Of Object)(replies)
        Dim answered As New HashSet(Of Form)
        Using timer As New System.Windows.Forms.Timer With {.Interval = 20}
            AddHandler timer.Tick, Sub()
                                       answered.RemoveWhere(Function(form) Not form.Visible)
                                       For Each dialog As Form In Application.OpenForms.Cast(Of Form)().ToList()
                                           If dialog.Modal AndAlso dialog.Visible AndAlso answered.Add(dialog) Then
                                               Dim message As frmMsg = TryCast(dialog, frmMsg)
                                               shown.Add(If(message Is Nothing, dialog.Text, message.myMessageString))
                                               If pending.Count = 0 Then
                                                   shown.Add("unexpected")
                                                   dialog.Close()
                                               Else
                                                   ' Replied from the window's message loop: a tick does not run while
                                                   ' another is still running, so a window the reply opens is answered too.
                                                   Dim answer As Object = pending.Dequeue()
                                                   dialog.BeginInvoke(New Action(Sub() Reply(dialog, answer)))
                                               End If
                                           End If
                                       Next
                                   End Sub
            timer.Start()
            action()
        End Using
        Return shown
    End Function

    Private Sub Reply(ByVal dialog As Form, ByVal answer As Object)
        Dim worker As Action(Of Form) = TryCast(answer, Action(Of Form))
        If worker IsNot Nothing Then
            worker(dialog)
            Return
        End If
        Dim fileName As ComboBox = Controls(Of ComboBox)(dialog).FirstOrDefault(Function(box) box.DropDownStyle = ComboBoxStyle.DropDown)
        If fileName IsNot Nothing Then
            fileName.Text = CStr(answer)
            Press(dialog, "Save", "Open")
        Else
            Press(dialog, CStr(answer))
        End If
    End Sub

    ''' <summary>
    ''' Clicks the first shown button of the window with one of the given texts.
    ''' </summary>
    Public Sub Press(ByVal window As Control, ByVal ParamArray texts() As String)
        Controls(Of Button)(window).First(Function(button) button.Visible And texts.Contains(button.Text)).PerformClick()
    End Sub

    Public Function Controls(Of T As Control)(ByVal parent As Control) As IEnumerable(Of T)
        Return parent.Controls.Cast(Of Control)().SelectMany(Function(child) {child}.Concat(Controls(Of Control)(child))).OfType(Of T)()
    End Function

    ''' <summary>
    ''' Clicks a menu item of the main window, given by its path of texts without the ampersands.
    ''' </summary>
    Public Function Menu(ByVal ParamArray path() As String) As ToolStripMenuItem
        Dim items As ToolStripItemCollection = Controls(Of MenuStrip)(Main).First().Items
        Dim item As ToolStripMenuItem = Nothing
        For Each text As String In path
            item = items.OfType(Of ToolStripMenuItem)().First(Function(i) i.Text.Replace("&", "") = text)
            items = item.DropDownItems
        Next
        Return item
    End Function

    ''' <summary>
    ''' The labels of the main window's status bar: online state, over-current, data acquisition,
    ''' battery and temperature.
    ''' </summary>
    Public Function Status() As ToolStripItemCollection
        Return Controls(Of StatusStrip)(Main).First().Items
    End Function

    ''' <summary>
    ''' Lets the program's timers run until the condition holds, for at most five seconds.
    ''' </summary>
    Public Function WaitFor(ByVal condition As Func(Of Boolean)) As Boolean
        Dim limit As Date = Date.Now.AddSeconds(5)
        Do Until condition() Or Date.Now > limit
            Application.DoEvents()
            Thread.Sleep(10)
        Loop
        Return condition()
    End Function

    ''' <summary>
    ''' Types text into a box and moves on, as a user leaving the box would.
    ''' </summary>
    Public Sub Type(ByVal box As TextBox, ByVal text As String)
        box.Text = text
        Raise(box, "OnLostFocus", EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Raises an event of a control, such as OnMouseDown, as Windows Forms does.
    ''' </summary>
    Public Sub Raise(ByVal target As Control, ByVal handler As String, ByVal e As EventArgs)
        target.GetType().GetMethod(handler, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(target, {e})
    End Sub

    ''' <summary>
    ''' A button of the main window's tool bars, by its text on one line.
    ''' </summary>
    Public Function Tool(ByVal text As String) As ToolStripItem
        Return Controls(Of ToolStrip)(Main).SelectMany(Function(bar) bar.Items.Cast(Of ToolStripItem)()).First(Function(item) item.Text.Replace(vbCrLf, " ").Contains(text))
    End Function

    Public ReadOnly Property Forms As Global.telletra.My.MyProject.MyForms
        Get
            Return Global.telletra.My.MyProject.Forms
        End Get
    End Property

End Module
