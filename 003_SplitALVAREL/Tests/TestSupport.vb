Imports System.Drawing

''' <summary>
''' Shared set-up for the program's tests: shows the main form once (its Load reads the config),
''' writes small data files with LibExpeData's writer, opens them through File > Reopen and
''' closes any message box the program raises, so no test waits on a user.
''' </summary>
<TestClass>
Public Class TestSetup

    <AssemblyInitialize>
    Public Shared Sub Init(context As TestContext)
        Environment.CurrentDirectory = Path.GetDirectoryName(GetType(TestSetup).Assembly.Location)
        WorkDir = Path.Combine(Path.GetTempPath(), "alvarel-tests-" & Process.GetCurrentProcess().Id)
        Directory.CreateDirectory(WorkDir)
        DismissTimer = New Timer With {.Interval = 200}
        AddHandler DismissTimer.Tick, AddressOf DismissMessageBoxes
        DismissTimer.Start()
        FrmSplitALVAREL.Show()
        Application.DoEvents()
    End Sub

    <AssemblyCleanup>
    Public Shared Sub Cleanup()
        DismissTimer.Stop()
        Macro.Cancel = False
        FrmSplitALVAREL.Close()
    End Sub

    ''' <summary>Message boxes shown while a test runs are closed, which answers Cancel.</summary>
    Private Shared Sub DismissMessageBoxes(sender As Object, e As EventArgs)
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
            If f.GetType().Name = "MessageBoxForm" Then
                LastMessage = MessageText(f)
                f.Close()
            End If
        Next
    End Sub
End Class

Public Module TestSupport

    Public WorkDir As String

    ''' <summary>Closes message boxes; a test that answers them itself stops it meanwhile.</summary>
    Public DismissTimer As Timer

    ''' <summary>The program's main form, its default instance as the modules use it.</summary>
    Public ReadOnly Property FrmSplitALVAREL As Global.SplitALVAREL.FrmSplitALVAREL
        Get
            Return Global.SplitALVAREL.My.MyProject.Forms.FrmSplitALVAREL
        End Get
    End Property

    ''' <summary>The text of the last message box that was closed.</summary>
    Public LastMessage As String

    ''' <summary>The menu item at a dotted path of a form's menu.</summary>
    Public Function Item(form As Form, path As String) As ToolStripMenuItem
        Dim items = form.Controls.OfType(Of MenuStrip)().First().Items
        Dim found As ToolStripMenuItem = Nothing
        For Each part In path.Split("."c)
            found = items.OfType(Of ToolStripMenuItem)().First(Function(i) i.Text = part)
            items = found.DropDownItems
        Next
        Return found
    End Function

    ''' <summary>When a T (of the named type, if given) is shown, lets fill set its controls and clicks the button.</summary>
    Public Sub Answer(Of T As Form)(fill As Action(Of T), Optional button As String = "OK_Button", Optional type As String = Nothing)
        Dim tm As New Timer With {.Interval = 100}
        AddHandler tm.Tick, Sub()
                                Dim f = Application.OpenForms.OfType(Of T)().FirstOrDefault(Function(x) x.Visible AndAlso (type Is Nothing OrElse x.GetType().Name = type))
                                If f Is Nothing Then Return
                                tm.Dispose()
                                fill(f)
                                CType(f.Controls.Find(button, True)(0), Button).PerformClick()
                            End Sub
        tm.Start()
    End Sub

    ''' <summary>The text a message box of Mono's shows.</summary>
    Public Function MessageText(box As Form) As String
        Return CStr(box.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(box))
    End Function

    ''' <summary>
    ''' Writes a data file of the given channels; value(channel, sample) gives each sample.
    ''' markers are (sample, key) pairs; notes, where given, are the markers' notes in turn.
    ''' </summary>
    Public Function MakeDataFile(name As String, channels As String(), samples As Integer,
                                        value As Func(Of Integer, Integer, Single),
                                        Optional markers As (Sample As Integer, Key As Char)() = Nothing,
                                        Optional notes As String() = Nothing) As String
        Dim file = Path.Combine(WorkDir, name & ".exp")
        Using writer As New ExpeDataWriter()
            writer.SetFileInfo(file)
            writer.SampleInterval = 1
            For Each ch In channels
                writer.WriteChannel(ch, "", "")
            Next
            writer.Initialize()
            For s = 0 To samples - 1
                writer.NewSample()
                For c = 0 To channels.Length - 1
                    writer.WriteSample(c, value(c, s))
                Next
            Next
            If markers IsNot Nothing Then
                For i = 0 To markers.Length - 1
                    writer.WriteMarker(New Marker With {.Sample = CUInt(markers(i).Sample), .Key = AscW(markers(i).Key), .Note = notes?(i)})
                Next
            End If
            writer.End()
        End Using
        Return file
    End Function

    ''' <summary>Opens a data file as File > Reopen does.</summary>
    Public Sub OpenDataFile(file As String)
        ALVAREL.Name = file
        FrmSplitALVAREL.ReopenToolStripMenuItem.PerformClick()
    End Sub

    ''' <summary>
    ''' Runs macro text through the interpreter as Run does, its lines ending with LF alone as
    ''' Mono's macro box gives them; returns its result.
    ''' </summary>
    Public Function RunMacro(text As String) As Integer
        Macro.Cancel = False
        Macro.JumpToEnd = False
        Return InterpretThisMacro(text, True)
    End Function

    ''' <summary>The samples of a channel of the open data.</summary>
    Public Function Channel(index As Integer) As Single()
        Return zData(index).Take(ALVAREL.Samples).ToArray()
    End Function
End Module
