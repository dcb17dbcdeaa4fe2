Imports System.Globalization
Imports System.IO
Imports System.Reflection

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class FrmSplitALVAREL
    Inherits System.Windows.Forms.Form

    Private _uiTimer As Timers.Timer
    Private _fileLog As NLog.Logger
    Private PyVal As String
    Private components As System.ComponentModel.IContainer

    Public Sub New()
        'This call is required by the designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.
    End Sub

    ''' <summary>
    ''' Polls every 2 seconds, so the buttons can lag the macro state by up to 2 seconds.
    ''' </summary>
    Private Sub InitializeUIUpdateTimer()
        _uiTimer = New Timers.Timer
        _uiTimer.Interval = 2000
        ' Without this, Elapsed runs on a thread-pool thread and setting Enabled on the buttons
        ' would be a cross-thread control access. With it, the handler runs on the form's UI
        ' thread.
        _uiTimer.SynchronizingObject = Me
        AddHandler _uiTimer.Elapsed, Sub() Update_Macro_RunStop_Buttons()
        _uiTimer.Start()
        ' Sets the buttons at once instead of leaving them in their designer state until the first
        ' tick.
        Update_Macro_RunStop_Buttons()
    End Sub

    ''' <summary>
    ''' The buttons are in one of three states. While running, only Stop is enabled; when a macro
    ''' can run, only Run is enabled; otherwise both are off. Run and Stop are never enabled
    ''' together.
    ''' </summary>
    Private Sub Update_Macro_RunStop_Buttons()
        If Macro.Running Then
            BtnMacroStop.Enabled = True
            BtnMacroRun.Enabled = False
        ElseIf CanRunMacro() Then
            BtnMacroRun.Enabled = True
            BtnMacroStop.Enabled = False
        Else
            BtnMacroStop.Enabled = False
            BtnMacroRun.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Needs loaded data with at least one sample and non-empty macro text. Text made only of
    ''' whitespace still counts as runnable.
    ''' </summary>
    Private Function CanRunMacro() As Boolean
        Return ALVAREL.Samples > 0 AndAlso Not String.IsNullOrEmpty(TxtMacro.Text)
    End Function

    ''' <summary>
    ''' ReDim without Preserve creates a fresh array of 51 elements, indices 0 to 50, and discards
    ''' any earlier user variables. The culture is set for the current thread only.
    ''' </summary>
    Private Sub FrmSplitALVAREL_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim VersionInfo As Version
        Dim SetupReader As StreamReader
        Dim SetupString As String
        Dim SetupFilename As String
        Dim AppDir As String

        'define array of user variables
        ReDim ALVAREL.UserVars(50)

        'define transformation local variables
        ALVAREL.Delimiter = vbTab
        'create 1000 rows and 100 columns in the spreadsheet
        DGV1.ColumnCount = 100
        DGV1.RowCount = 1000
        DGV1.RowHeadersWidth = 60

        SpreadSheet.Row = 0
        SpreadSheet.Col = -1

        ' Placeholder name used until a macro file is loaded.
        Macro.FileName = "[No Macro Loaded]"

        'set language/region to american to make sure formats work correctly
        System.Threading.Thread.CurrentThread.CurrentCulture = New CultureInfo("en-US", False)

        'Get the version information of the running libary and show it in titlebar
        VersionInfo = Assembly.GetExecutingAssembly().GetName().Version
        ' A relative icon path is resolved against the current working directory, not the program
        ' folder. If the file is missing, the constructor throws and the rest of Load, including
        ' reading the configuration, does not run.
        Me.Icon = New Icon("favicon.ico")
        Me.Text = String.Format("ZalroRia Macro Interpreter v{0}.{1}",
            VersionInfo.Major, VersionInfo.Minor)

        ' Packs the version into one number as Major plus Minor/100, so 2.5 gives 2.05 and 2.15
        ' gives 2.15. A minor number of 100 or more spills into the whole part, so 1.100 gives
        ' 2.0.
        ProgramVersion = CSng(VersionInfo.Major + VersionInfo.Minor / 100)

        'Get file stream logger
        _fileLog = NLog.LogManager.GetLogger("File")
        _fileLog.Trace(Me.Text)

        ' Sets the buttons from the current macro state before the configuration is read, then
        ' keeps them following it.
        InitializeUIUpdateTimer()

        'check if application data directories are present and create them if they do not exist
        AppDir = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\ZalroRia"
        If Not Directory.Exists(AppDir) Then Directory.CreateDirectory(AppDir)

        'set application directories
        Setup.AppDir = AppDir
        ' The config file is per user, under the roaming application data folder.
        SetupFilename = AppDir & "\config.txt"

        Setup.SetupFile = SetupFilename
        'if setup file does not exist, populate the default setup values
        If Not File.Exists(SetupFilename) Then
            ' Each line holds a key, a space and its value, which is empty here. The last line has
            ' no newline. These keys match the ones read in the Else branch, so a new setting must
            ' be added in both places.
            SetupString = "LastFileName " & vbNewLine
            SetupString = SetupString & "LastFilePath " & vbNewLine
            SetupString = SetupString & "LastMacroName " & vbNewLine
            SetupString = SetupString & "LastMacroPath " & vbNewLine
            SetupString = SetupString & "DaemonLocation " & vbNewLine
            SetupString = SetupString & "VizScriptName " & vbNewLine
            SetupString = SetupString & "VizGroups "
            File.WriteAllText(SetupFilename, SetupString)

            ' The defaults are empty strings, matching the empty values in the default setup
            ' string.
            Setup.LastFileName = ""
            Setup.LastFilePath = ""
            Setup.LastMacroName = ""
            Setup.LastMacroPath = ""
            Setup.DaemonLocation = ""
            Setup.VizScriptName = ""
            Setup.VizGroups = ""

        Else
            ' The whole file is read and the reader closed before any value is extracted, so the
            ' file is not kept open.
            SetupReader = File.OpenText(SetupFilename)
            SetupString = SetupReader.ReadToEnd()
            SetupReader.Close()
            'make the full setup information available in the form of a string
            Setup.SetupString = SetupString

            'try to extract last filename
            Setup.LastFileName = GetSetupParameter("LastFileName")
            'try to extract last filepath
            Setup.LastFilePath = GetSetupParameter("LastFilePath")
            'try to extract last macro name
            Setup.LastMacroName = GetSetupParameter("LastMacroName")
            'try to extract last macro path
            Setup.LastMacroPath = GetSetupParameter("LastMacroPath")
            'try to extract last data daemon file location
            Setup.DaemonLocation = GetSetupParameter("DaemonLocation")
            'try to extract last used viz script name
            Setup.VizScriptName = GetSetupParameter("VizScriptName")
            'try to extract last selected channels for vis server
            Setup.VizGroups = GetSetupParameter("VizGroups")
        End If

    End Sub

    ''' <summary>
    ''' Reruns the whole Load handler, which ignores sender and e. This clears the user variables
    ''' again, resets the grid size, spreadsheet position and macro name, and rereads the
    ''' configuration file.
    ''' </summary>
    Public Sub LoadForm()
        FrmSplitALVAREL_Load(Nothing, Nothing)
    End Sub

End Class
