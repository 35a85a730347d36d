Imports System.Threading

''' <summary>
''' Starts the operator program once per test run, as start.sh does: the read-only drive is the
''' build's drive/ folder, the writable drive a new temporary folder, and the bus reaches the B310
''' module stand-in (stubs/B310Modules, in-process) over B310_BUS. frmMain runs with its own message
''' loop on an STA thread of its own; tests reach it through OnUi. Every message box the program
''' shows is recorded in Boxes ("caption: text") and closed, and so is every dialog a test names in
''' CloseDialogs, so no test waits on a modal window.
''' Screen tests use it with &lt;Collection("App")&gt; on their class and a constructor taking AppFixture.
''' </summary>
Public Class AppFixture
    Implements IDisposable

    Public ReadOnly WriteDrive As String = IO.Path.Combine(IO.Path.GetTempPath(), "dorvonia" & Guid.NewGuid().ToString("N")) & IO.Path.DirectorySeparatorChar
    Public ReadOnly Inputs As String
    Public ReadOnly Unit As B310Modules.clsSimUnit
    Public ReadOnly Boxes As New List(Of String)
    ''' <summary>
    ''' The message boxes shown while the program started.
    ''' </summary>
    Public StartBoxes As List(Of String)
    Public Main As frmMain
    Private ReadOnly oUiThread As Thread
    Private ReadOnly oStarted As New ManualResetEvent(False)

    Public Sub New()
        Dim sReadDrive As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "drive") & IO.Path.DirectorySeparatorChar
        IO.Directory.CreateDirectory(WriteDrive & "Active")
        IO.Directory.CreateDirectory(WriteDrive & "RECIPES")
        Inputs = WriteDrive & "inputs.txt"
        IO.File.WriteAllText(Inputs, "unit0=0,1,2,3,4,5,8,10" & vbLf & "unit8=7" & vbLf & "online=1" & vbLf & "rtd_c=37.0" & vbLf & "ambient_c=25.0" & vbLf & "din=1,1,0,0,0,0,0,0" & vbLf)
        Unit = New B310Modules.clsSimUnit("127.0.0.1:0", Inputs, WriteDrive & "outputs.txt")
        Unit.Start()
        Environment.SetEnvironmentVariable("B310_BUS", "127.0.0.1:" & Unit.Port)
        Environment.SetEnvironmentVariable("DORVONIA_READDRIVE", sReadDrive)
        Environment.SetEnvironmentVariable("DORVONIA_WRITEDRIVE", WriteDrive)
        ' The removable (USB) drive is a folder of the write drive.
        IO.Directory.CreateDirectory(WriteDrive & "USB")
        Environment.SetEnvironmentVariable("DORVONIA_USBDRIVE", WriteDrive & "USB")
        oUiThread = New Thread(AddressOf RunProgram)
        oUiThread.SetApartmentState(ApartmentState.STA)
        oUiThread.IsBackground = True
        oUiThread.Start()
        If Not oStarted.WaitOne(90000) Then Throw New TimeoutException("frmMain did not start")
        ' Load has run; give the first timer ticks (controller status, alarm scan) their time.
        Thread.Sleep(2500)
        StartBoxes = BoxesSeen()
    End Sub

    ' The program's start (Program.Main) on the fixture's UI thread, with the box closer beside it.
    Private Sub RunProgram()
        Dim tmrClose As New System.Windows.Forms.Timer With {.Interval = 200}
        AddHandler tmrClose.Tick, AddressOf CloseBoxes
        tmrClose.Start()
        ' An exception that a screen leaves unhandled is recorded like a message box (Windows shows
        ' its exception dialog) instead of ending the test host.
        Application.SetUnhandledExceptionMode(UnhandledExceptionMode.CatchException)
        AddHandler Application.ThreadException, Sub(o, ev)
                                                    SyncLock Boxes
                                                        Boxes.Add("Unhandled: " & ev.Exception.ToString())
                                                    End SyncLock
                                                End Sub
        Main = New frmMain
        AddHandler Main.Shown, Sub() oStarted.Set()
        Application.Run(Main)
    End Sub

    ''' <summary>
    ''' Type names of dialogs that are closed like message boxes (a test may add its own).
    ''' </summary>
    Public ReadOnly CloseDialogs As New List(Of String) From {"MessageBoxForm"}

    Private Sub CloseBoxes(ByVal sender As Object, ByVal e As EventArgs)
        For Each oForm As Form In Application.OpenForms.Cast(Of Form).ToList()
            If CloseDialogs.Contains(oForm.GetType().Name) AndAlso oForm.Visible Then
                Dim oText = oForm.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                SyncLock Boxes
                    Boxes.Add(oForm.Text & ": " & If(oText Is Nothing, "", CStr(oText.GetValue(oForm))))
                End SyncLock
                oForm.Close()
            End If
        Next
    End Sub

    ''' <summary>
    ''' Runs f on the program's UI thread and returns its result.
    ''' </summary>
    Public Function OnUi(Of T)(ByVal f As Func(Of T)) As T
        Return CType(Main.Invoke(f), T)
    End Function

    Public Sub OnUi(ByVal a As Action)
        Main.Invoke(a)
    End Sub

    ''' <summary>
    ''' Starts a on the UI thread without waiting (for actions that open a modal dialog).
    ''' </summary>
    Public Sub OnUiLater(ByVal a As Action)
        Main.BeginInvoke(a)
    End Sub

    ''' <summary>
    ''' Starts a on the UI thread without waiting, like OnUiLater, and returns an event that is set
    ''' once a has returned. Mono hides a closed dialog before the ShowDialog that opened it returns
    ''' and runs queued calls meanwhile, so a test that reads what a tap stores after its dialog
    ''' closes waits on this event, not on the dialog's Visible.
    ''' </summary>
    Public Function OnUiLaterDone(ByVal a As Action) As ManualResetEvent
        Dim oDone As New ManualResetEvent(False)
        Main.BeginInvoke(Sub()
                             Try
                                 a()
                             Finally
                                 oDone.Set()
                             End Try
                         End Sub)
        Return oDone
    End Function

    ''' <summary>
    ''' Taps oField, types sValue on the number pad it opens and presses Enter; unless the value is
    ''' refused (the pad stays open), waits until the tap's call has returned. Returns the pad.
    ''' </summary>
    Public Function Pad(ByVal oField As Control, ByVal sValue As String, Optional ByVal bRefused As Boolean = False) As frmInNumber
        Dim oDone = OnUiLaterDone(Sub() Tap(oField))
        Dim oPad = WaitForForm(Of frmInNumber)()
        Assert.NotNull(oPad)
        OnUi(Sub()
                 oPad.txtNumber.Text = sValue
                 Tap(oPad.btnEnter)
             End Sub)
        If Not bRefused Then Assert.True(oDone.WaitOne(10000))
        Return oPad
    End Function

    ''' <summary>
    ''' Runs aTap, fills the first fields of the keyboard it opens with sFields, presses Enter and
    ''' waits until aTap has returned.
    ''' </summary>
    Public Sub Keyboard(ByVal aTap As Action, ByVal ParamArray sFields() As String)
        Dim oDone = OnUiLaterDone(aTap)
        Dim kbd = WaitForForm(Of frmkbd)()
        OnUi(Sub()
                 For i = 0 To sFields.Length - 1
                     kbd.txtField(i).Text = sFields(i)
                 Next
                 Tap(kbd.btnEnter)
             End Sub)
        Assert.True(oDone.WaitOne(10000))
    End Sub

    ''' <summary>
    ''' The value of sKey in loop iLp's block of the unit's CONTROL0.CFG, read from the file.
    ''' </summary>
    Public Function Cfg(ByVal iLp As Integer, ByVal sKey As String) As String
        Dim sFile = IO.File.ReadAllText(WriteDrive & "Active" & IO.Path.DirectorySeparatorChar & "CONTROL0.CFG")
        Dim sBlock = sFile.Substring(sFile.IndexOf("[" & iLp.ToString("00") & "]"))
        sBlock = sBlock.Substring(0, sBlock.IndexOf("[", 1))
        Return sBlock.Split({vbCrLf, vbLf}, StringSplitOptions.RemoveEmptyEntries).First(Function(s) s.StartsWith(sKey & "=")).Substring(sKey.Length + 1)
    End Function

    ''' <summary>
    ''' Sets (or, with Nothing, removes) one reading of the stand-in's inputs file.
    ''' </summary>
    Public Sub SetInput(ByVal sKey As String, ByVal sValue As String)
        Dim lines = IO.File.ReadAllLines(Inputs).Where(Function(s) Not s.StartsWith(sKey & "=")).ToList()
        If sValue IsNot Nothing Then lines.Add(sKey & "=" & sValue)
        IO.File.WriteAllLines(Inputs, lines)
    End Sub

    ''' <summary>
    ''' Waits up to iSeconds for cond (checked on the UI thread).
    ''' </summary>
    Public Function WaitFor(ByVal cond As Func(Of Boolean), Optional ByVal iSeconds As Integer = 10) As Boolean
        Dim dEnd As Date = Now.AddSeconds(iSeconds)
        Do
            If OnUi(cond) Then Return True
            Thread.Sleep(100)
        Loop Until Now > dEnd
        Return False
    End Function

    ''' <summary>
    ''' The open form of type T (a dialog shown by the program), waiting for it up to 10 s.
    ''' </summary>
    Public Function WaitForForm(Of T As Form)() As T
        Dim oForm As T = Nothing
        WaitFor(Function()
                    oForm = Application.OpenForms.OfType(Of T)().FirstOrDefault(Function(f) f.Visible)
                    Return oForm IsNot Nothing
                End Function)
        Return oForm
    End Function

    ''' <summary>
    ''' Clicks a button as a tap on the panel does (its Click event, whatever control has the focus).
    ''' Call it on the UI thread.
    ''' </summary>
    Public Shared Sub Tap(ByVal oButton As Control)
        GetType(Control).GetMethod("OnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(oButton, {EventArgs.Empty})
    End Sub

    Public Function BoxesSeen() As List(Of String)
        SyncLock Boxes
            Return New List(Of String)(Boxes)
        End SyncLock
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Closing frmMain ends the process (EndProgram), so the fixture only ends the message loop
        ' and releases what runs beside it: the data logger and the bus.
        Try
            OnUi(Sub()
                     If gobjLogger IsNot Nothing Then gobjLogger.Dispose()
                     gobjLogger = Nothing
                     If objControlBus IsNot Nothing Then objControlBus.Dispose()
                     objControlBus = Nothing
                     Application.ExitThread()
                 End Sub)
        Catch ex As Exception
        End Try
        oUiThread.Join(20000)
        Unit.Stop()
        Try
            IO.Directory.Delete(WriteDrive, True)
        Catch ex As Exception
        End Try
    End Sub
End Class

<CollectionDefinition("App")>
Public Class AppCollection
    Implements ICollectionFixture(Of AppFixture)
End Class
