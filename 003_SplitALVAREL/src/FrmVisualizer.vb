Imports System.IO
Imports System.Windows.Forms.DataVisualization.Charting


Public Class FrmVisualizer


    ''' <summary>
    ''' Initialize the form
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub FrmVisualizer_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' The match is case-insensitive on the stored path, so a stored R location preselects
        ' R.exe.
        If InStr(LCase(Setup.DaemonLocation), "r.exe") > 0 Then
            CmbEXE.Text = "R.exe"
        End If
        If Setup.VizGroups = "" Then
            ' The sixteen cages on one line form a single group.
            TxtGroup.Text = "1,2,3,4,5,6,7,8,9,10,11,12,13,14,15,16"
        Else
            Dim tg As String = Setup.VizGroups
            ' Stored groups use "|" as the line separator.
            tg = Replace(tg, "|", vbCrLf)
            TxtGroup.Text = tg
        End If

    End Sub

    ''' <summary>
    ''' If there is an"automatic setup" in App.Config,
    ''' then use the settings from that. Otherwise, use the 
    ''' path variable, or, if the path variable isn't available either,
    ''' ask the user. NOTE that the user must ensure that
    ''' the correct version of python is in the path, because if the
    ''' wrong version of python exe/ executable script combination is
    ''' used, the visualization will fail!
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub BtnLocateExecutable_Click(sender As Object, e As EventArgs) Handles BtnLocateExecutable.Click
        Dim Msg As String
        Dim response As MsgBoxResult
        Dim exefile As String
        Dim exe As String

        Msg = "You can search for the executable file (e.g. Python.exe) automatically" & vbCrLf
        Msg += "or manually. NOTE that the Python version MUST be 3.5 or above." & vbCrLf
        Msg += "If you have multiple versions of the program (e.g. Python 2.7 & 3.5)" & vbCrLf & vbCrLf
        Msg += "you will need to find the appropriate program manually." & vbCrLf & vbCrLf
        Msg += "Find the executable manually?"

        ' in case you already have a setting (DaemonLocation in App.Config,
        ' offer that as the default to avoid a file search!
        ' CHECK IF THE LOCATION IN App.Config MATCHES THE DESIRED EXE!
        response = MsgBox(Msg, MsgBoxStyle.YesNoCancel)
        If response = MsgBoxResult.Cancel Then Exit Sub

        exefile = Setup.DaemonLocation
        exe = CmbEXE.Text
        If response = MsgBoxResult.No Then
            If exefile <> "" Then
                ' A stored location is reused only if it contains the chosen program name.
                ' Otherwise the PATH search runs.
                If InStr(LCase(exefile), LCase(exe)) < 1 Then exefile = ""
            End If
            If exefile = "" Then exefile = FindInPath(exe)
            If exefile <> "" Then
                If Not File.Exists(exefile) Then exefile = ""
            End If
        Else
            ' Yes means a manual search, so the file dialog is always shown.
            exefile = ""
        End If
        If exefile = "" Then
            OpenFileDialog1.Filter = "*.exe|*.exe"
            OpenFileDialog1.Title = "Select executable program To run script"
            ' FileName is cleared first so that a cancelled dialog is seen as "".
            OpenFileDialog1.FileName = ""
            OpenFileDialog1.ShowDialog()
            If OpenFileDialog1.FileName = "" Then
                MsgBox("Can't proceed with an executable to run the script!", MsgBoxStyle.Exclamation)
                Exit Sub
            End If
            exefile = OpenFileDialog1.FileName
        End If
        ' This check applies to stored, searched and picked paths alike.
        If Not File.Exists(exefile) Then
            MsgBox("Can't proceed with an executable to run the script!", MsgBoxStyle.Exclamation)
        Else
            Setup.DaemonLocation = exefile
            Macro.Daemon_Executable = exefile
            BtnLocateScript.Enabled = True
            ' The package test exists only for Python, so it stays disabled for R.exe.
            If CmbEXE.Text = "Python.exe" Then
                BtnPyTest.Enabled = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Check for presence of script. Note that
    ''' if present in the Appdata\roaming\zalroria folder,
    ''' the main program will automatically load it from there, 
    ''' but we need the path to it because we're trying to run it as an executable
    ''' So we need to locate it and get the path!
    ''' newer method, w/ app.config settings
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub BtnLocateScript_Click(sender As Object, e As EventArgs) Handles BtnLocateScript.Click
        Dim scriptPath As String = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\ZalroRia"
        Dim scriptfile, script_name, scriptFolder As String
        Dim i As Integer
        If Setup.VizScriptName <> "" Then    ' app.config
            ' Only the file name part of the stored script is looked for in the ZalroRia folder,
            ' but the stored value is used as it stands.
            If File.Exists(Path.Combine(scriptPath, IO.Path.GetFileName(Setup.VizScriptName))) Then
                Dim response As MsgBoxResult = MsgBox("Run script:" & vbCrLf & Setup.VizScriptName & "    ?", MsgBoxStyle.YesNo + MsgBoxStyle.Question)
                If response = MsgBoxResult.Yes Then
                    Macro.Daemon_Script = Setup.VizScriptName
                    BtnLocateData.Enabled = True
                    ' The instruction file name is fixed regardless of the script chosen.
                    Macro.Daemon_Instructions = "PromethionDaemon.txt"
                    Exit Sub
                End If
            End If
        End If

        OpenFileDialog1.InitialDirectory = scriptPath
        OpenFileDialog1.Title = "Select visualization script"
        OpenFileDialog1.Filter = "*.py|*.py|*.r|*.r"
        OpenFileDialog1.FileName = Setup.VizScriptName
        ' FileName is preset to the stored script name, so a cancelled dialog clears it here.
        If OpenFileDialog1.ShowDialog() <> System.Windows.Forms.DialogResult.OK Then OpenFileDialog1.FileName = ""

        If OpenFileDialog1.FileName = "" Then
            MsgBox("Can't proceed without a script to run!", MsgBoxStyle.Exclamation)
            Exit Sub
        End If
        scriptfile = OpenFileDialog1.FileName
        i = InStrRev(Replace(scriptfile, "/", "\"), "\")
        scriptFolder = Mid(scriptfile, 1, i - 1)
        ' This is a case-insensitive substring test. Any folder whose path appears inside
        ' scriptPath counts as already in place, and nothing is copied.
        If InStr(LCase(scriptPath), LCase(scriptFolder)) < 1 Then      'not in the scriptpath, copy to it
            Dim sr As StreamReader = File.OpenText(scriptfile)
            Dim script As String = sr.ReadToEnd
            sr.Close()
            i = InStrRev(Replace(scriptfile, "/", "\"), "\")
            ' Mid starts at the backslash, so script_name keeps it: "C:\x\viz.py" gives "\viz.py",
            ' and the destination becomes "...\ZalroRia\viz.py".
            script_name = Mid(scriptfile, i, Len(scriptfile))
            scriptfile = scriptPath & script_name       ' the "destination file"
            Dim tw As StreamWriter = File.CreateText(scriptfile)
            ' The script is copied as text, and WriteLine adds a trailing line break to the copy.
            tw.WriteLine(script)
            tw.Flush()
            tw.Close()
            MsgBox("File " & script_name & "has been copied to the AppData/roaming/ZalroRia folder.")
        End If
        If Not File.Exists(scriptfile) Then
            MsgBox("Visualization script file " & scriptfile & vbCrLf &
                   "not found. Cannot proceed without a script to run.")
            Exit Sub
        End If
        Setup.VizScriptName = scriptfile
        Macro.Daemon_Script = Setup.VizScriptName
        Macro.Daemon_Instructions = "PromethionDaemon.txt"
        BtnLocateData.Enabled = True
    End Sub

    ''' <summary>
    ''' Select the exported data (in csv format) to visualize
    ''' Assumes remotedata (and exported data) will be in /home on Promethion.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub BtnLocateData_Click(sender As Object, e As EventArgs) Handles BtnLocateData.Click
        Dim scriptPath As String = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\ZalroRia"
        Dim datafile As String
        Dim data_suffix As String

        OpenFileDialog1.InitialDirectory = ALVAREL.PathName
        OpenFileDialog1.Title = "Select exported data (*.csv) to visualize"
        OpenFileDialog1.Filter = "*.csv|*.csv"
        OpenFileDialog1.FileName = ""
        OpenFileDialog1.ShowDialog()

        If OpenFileDialog1.FileName = "" Then
            MsgBox("Can't proceed without a script to run!", MsgBoxStyle.Exclamation)
            Exit Sub
        End If
        datafile = OpenFileDialog1.FileName
        ' The last four characters are compared in lower case, so "Run1.CSV" passes. The dialog
        ' filter alone does not stop other typed names.
        data_suffix = LCase(Mid(datafile, Len(datafile) - 3, 4))
        If data_suffix <> ".csv" Then
            MsgBox("Only files ending with the suffix '.csv' can be specified.", MsgBoxStyle.Exclamation)
            Exit Sub
        End If
        If Not File.Exists(datafile) Then
            MsgBox("Visualization data file " & datafile & vbCrLf &
                   "not found. Cannot proceed without data to visualize.")
            Exit Sub
        End If
        BtnDestination.Enabled = True
        Macro.Daemon_Source_Data = datafile
    End Sub

    ''' <summary>
    ''' User specifies a name for the destination folder
    ''' By default, takes the name of the folder in the datafile 
    ''' Later, viz program will check if that folder exists, and, if so,
    ''' break having specified that error. Otherwise sets up a folder with
    ''' that name & writes the data interpretations etc. there.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub BtnDestination_Click(sender As Object, e As EventArgs) Handles BtnDestination.Click
        '
        ' locn MUST be of the form root:\xx\yy\..\name.csv 
        '
        Dim locn As String = Macro.Daemon_Source_Data
        Dim i As Integer
        Dim foldername As String
        Dim chosenFolderName As String
        Dim problems As Integer
        Dim response As MsgBoxResult

        '
        ' get the experiment name and make that the default folder name
        i = InStrRev(Replace(locn, "/", "\"), "\")
        ' Example: "C:\data\exp 1.csv" gives "exp 1.csv", then "exp 1", then "exp 1_vis", then
        ' "exp_1_vis". The .csv suffix is guaranteed by the data step.
        foldername = Mid(locn, i + 1, Len(locn))
        i = InStrRev(LCase(foldername), ".csv")
        foldername = Mid(foldername, 1, i - 1)
        foldername += "_vis"
        foldername = Replace(foldername, " ", "_")
        Do While True
            problems = 0
            chosenFolderName = foldername
            '
            ' get user feedback on folder name - can change it if desired
            '
            chosenFolderName = InputBox("Name of visualization folder:",
                            "Folder name", chosenFolderName)
            If chosenFolderName = "" Then Exit Sub    ' Cancel or an empty name
            If InStr(chosenFolderName, " ") > 0 Then problems += 1    ' check the name
            If InStr(chosenFolderName, "\") > 0 Then problems += 1    ' no slash
            If InStr(chosenFolderName, "/") > 0 Then problems += 1    ' no slash
            If InStr(chosenFolderName, "?") > 0 Then problems += 1    ' check the name
            If InStr(chosenFolderName, "*") > 0 Then problems += 1    ' no wildcard chars for filenames!
            If InStr(chosenFolderName, ":") > 0 Then problems += 1
            If InStr(chosenFolderName, ">") > 0 Then problems += 1    ' no < or >
            If InStr(chosenFolderName, "<") > 0 Then problems += 1
            If InStr(chosenFolderName, "|") > 0 Then problems += 1
            If InStr(chosenFolderName, Chr(34)) > 0 Then problems += 1    ' no " in name

            If problems > 0 Then
                response = MsgBox(" The following characters are not allowed:space, *, ?, \, /, >, <, " & Chr(34) & ", | and :" & vbCrLf &
                        "Try again?", MsgBoxStyle.OkCancel + MsgBoxStyle.Question + MsgBoxStyle.Information)
                If response = MsgBoxResult.Cancel Then
                    Exit Sub
                End If
            End If
            ' The prompt repeats until the name has no forbidden character or the user cancels.
            If problems = 0 Then
                Exit Do
            End If
        Loop
        Macro.Daemon_Destination = chosenFolderName
        TxtGroup.Enabled = True
    End Sub

    Private Sub BtnCancel_Click(sender As Object, e As EventArgs) Handles BtnCancel.Click
            Me.Close()
    End Sub


    ''' <summary>
    ''' previous selection (ifany) is ovewritten whenever
    ''' the groups text is modified.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub TxtGroup_TextChanged(sender As Object, e As EventArgs) Handles TxtGroup.TextChanged
        ' OK is enabled by any change to the groups text.
        BtnOK.Enabled = True
    End Sub
    Private Sub TxtGroup_MouseDown(sender As Object, e As MouseEventArgs) Handles TxtGroup.MouseDown
        ' Clicking into the box enables OK even when the groups are accepted unchanged.
        BtnOK.Enabled = True
    End Sub

    ''' <summary>
    ''' Define parameters for mining the data, store them in app.config
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub BtnOK_Click(sender As Object, e As EventArgs) Handles BtnOK.Click
        Dim str As String
        Dim i As Integer
        Dim folder, file As String

        str = "' This file is required by the Python data visualizer. Its location & name are fixed." & vbCrLf
        str += "' At the start of a visualization, this file is written to \appdata\roaming." & vbCrLf
        str += "' When the PV is initialized, it loads this file & updates its current working directory to:" & vbCrLf

        ' With "C:\data\run1.csv", folder is "C:\data\" (trailing backslash kept) and file is
        ' "run1.csv". Without a backslash nothing is written.
        i = InStrRev(Replace(Macro.Daemon_Source_Data, "/", "\"), "\")
        If i < 1 Then Exit Sub
        folder = Mid(Macro.Daemon_Source_Data, 1, i)
        file = Mid(Macro.Daemon_Source_Data, i + 1, Len(Macro.Daemon_Source_Data))

        str = str & "data_folder = " & folder & vbCrLf
        str = str & "data_file = " & file & vbCrLf
        str = str & "destination_folder = " & Macro.Daemon_Destination & vbCrLf
        str = str & "destination_document = " & Macro.Daemon_Destination & ".docx" & vbCrLf
        str += "' groups are assigned in ascending order (1,2,3 etc.) in order of listing in this file" & vbCrLf
        If Trim(TxtGroup.Text) = "" Then
            Dim response As MsgBoxResult
            ' OkCancel (1) plus AbortRetryIgnore (2) gives the Yes/No/Cancel buttons, which is why
            ' the cases below test Yes and No.
            response = MsgBox("No groups are assigned. Do you want to treat all cages as a single group?",
                              MsgBoxStyle.OkCancel + MsgBoxStyle.AbortRetryIgnore + MsgBoxStyle.Question)
            Select Case response
                Case MsgBoxResult.Yes
                    ' The single all-cages line is added here. The group loop below adds nothing,
                    ' because the box is empty.
                    str = str & "1,2,3,4,5,6,7,8,9,10,11,12,13,14,15,16" & vbCrLf
                Case MsgBoxResult.No
                    MsgBox("Please use the textbox to define the groups.")
                    Exit Sub
                Case Else
                    Exit Sub
            End Select

        End If

        Dim vg As String = Replace(TxtGroup.Text, vbCrLf, vbLf)
        ' Line breaks are stored as "|". Load reverses this when the dialog opens again.
        vg = Replace(vg, vbLf, "|")
        Setup.VizGroups = vg

        ' Split keeps empty entries. Blank lines are dropped below after spaces are removed.
        Dim groups() As String = Split(vg, "|") ' discard blank/empty lines
        Dim group As String

        For i = 0 To UBound(groups)
            group = groups(i)
            ' "1, 2, 3" becomes "1,2,3". Each non-blank line becomes one numbered group.
            group = Replace(group, " ", "")
            If group <> "" Then
                str = str & "group = " & group & vbCrLf
            End If
        Next
        Macro.MacroString2 = str
        Interpret_Save_Daemon_Instructions(Macro.Daemon_Instructions)
        Interpret_Invoke("OK")
        Close()
    End Sub

    ''' <summary>
    ''' Interpret the PromethionDaemon script, then run it on the currently-specified
    ''' datafile.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub BtnPyTest_Click(sender As Object, e As EventArgs) Handles BtnPyTest.Click
        ' The prompt is shown before any Python process starts, because the process windows follow
        ' it.
        ShowTestPrompt()
        Dim failedPackages As List(Of String)

        ' a list of dependencies, and how to load them. Key = package name, Value = list of python commands
        Dim requiredPackages As Dictionary(Of String, String()) = New Dictionary(Of String, String()) From {
                {"matplotlib", {
                    "import matplotlib",
                    "from matplotlib import pyplot",
                    "from matplotlib.pyplot import cm"
                }},
                {"numpy", {
                    "import numpy as np"
                }},
                {"math", {
                    "import math"
                }},
                {"datetime", {
                    "from datetime import datetime"
                }},
                {"python-docx", {
                    "from docx import Document",
                    "from docx.shared import Inches"
                }},
                {"os", {
                    "import os"
                }},
                {"sys", {
                    "import sys"
                }},
                {"pathlib", {
                    "import pathlib",
                    "from pathlib import Path"
                }}
            }

        ' This starts one Python process per import line (12 for this list), one after another.
        failedPackages = GetFailedPackages(requiredPackages)
        If failedPackages.Count > 0 Then
            MsgBox("Failed to load the following packages: " & String.Join(",", failedPackages) & vbCrLf &
                   "You will need to go to the command prompt for that version" & vbCrLf &
                   "and load the packages. Use the command" & vbCrLf &
                   "(e.g.) pip3 install python-docx.")
        Else
            MsgBox("Python test succeeded, all packages loaded successfully")
        End If
    End Sub

    Private Sub ShowTestPrompt()
        Dim str As String
        str = "A Python process will now start." & vbCrLf &
            "It tests to see whether all required libraries are available." & vbCrLf
        str += "If all is well, a black process window will open, and" & vbCrLf &
            "you will be prompted to hit a key to continue. The window will close." & vbCrLf
        str += vbCrLf &
            "If all is NOT well, a process window will open" & vbCrLf &
            "momentarily & close immediately." & vbCrLf
        str += "In that case, you are missing an essential library, probably the docx library."
        str += vbCrLf &
            "If so, at the Python command line, enter 'pip3 install python-docx'."
        MsgBox(str, MsgBoxStyle.Information)
    End Sub

    ' a list of names of packages in the list which failed to load
    Private Shared Function GetFailedPackages(requiredPackages As Dictionary(Of String, String())) As List(Of String)
        Dim names As New List(Of String)()
        ' The print line runs only if the import before it succeeded. $cmd becomes the package
        ' key, e.g. "python-docx".
        Dim script As String = "print(""MacroInterpreter python visualizer test: $cmd"")"
        For Each k In requiredPackages.Keys
            Dim failed As Boolean = False
            ' Every command for a package runs even after one fails. The package name is listed
            ' only once.
            For commandIndex = 0 To requiredPackages(k).Length - 1
                Dim commandline = requiredPackages(k)(commandIndex)
                ' add the test statement
                commandline += vbCrLf
                commandline += script.Replace("$cmd", k)
                ' Python exits with a nonzero code when an import raises, so any positive exit
                ' code counts as a failed load. Each command starts its own Python process.
                If ExecutePythonScript(Macro.Daemon_Executable, commandline) > 0 Then
                    failed = True
                End If
            Next
            If failed Then
                names.Add(k)
            End If
        Next
        Return names
    End Function

    Private Shared Function ExecutePythonScript(exe As String, script As String) As Integer
        Dim pyproc As New Process()
        pyproc.StartInfo.FileName = exe
        ' The whole multi-line script is passed as one quoted argument to "-c", so any double
        ' quote inside it is escaped as \" to keep the quoting intact.
        pyproc.StartInfo.Arguments = $"-c ""{script.Replace("""", "\""")}"""
        pyproc.Start()
        ' This blocks the dialog until each process ends.
        pyproc.WaitForExit()
        Return pyproc.ExitCode
    End Function


End Class
