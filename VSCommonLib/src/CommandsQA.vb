' Runs an analysis, or shows stored results, for the C and C++ files selected in the active Visual
' C++ project, driving qaw.exe once per product (QAC or QACPP). AnalyseFile reads DoAction and
' clears stale temp files. It then calls CreateFileList to write one list file per product, and
' for each list it sets that product's environment, optionally compiles through CompileAndAnalyse,
' locks a licence and streams qaw output into the product's output pane. The read loop runs only
' while ToolBar.thrRunning is true, so StopAnalysis, which kills the tool processes and clears
' that flag, ends a run early. Shared fields carry state between the calls: the long-path lists
' filled by CreateFileList are read by WriteFileListLongPath, and isAnalysing and tskNo are shared
' with the toolbar and output code.
Imports System
Imports EnvDTE
Imports EnvDTE80
Imports System.Diagnostics
Imports System.IO
Imports System.Timers
Imports System.Threading
Imports System.Windows.Forms
Imports Microsoft.VisualStudio.CommandBars
Imports Microsoft
Imports Microsoft.VisualStudio.VCProjectEngine
Imports VCProjectWCEPlatformLibrary
Imports System.Text
Imports System.Runtime.InteropServices


Public Class CommandsQA

    ''' <summary>
    ''' True only while a real analysis (not a results display) is running. AnalyseFile sets it
    ''' before Licence.Lock and passes it on, and both AnalyseFile and OnProcessExit set it back to
    ''' False.
    ''' </summary>
    Public Shared isAnalysing As Boolean
    ' Action on current file is to AnalyseFile or ResultsFile
    Private Shared m_action As String = ""

    Private Declare Auto Function OleLoadPictureFile Lib "oleaut32.dll" Alias "OleLoadPictureFile" (ByVal fileName As Object, <MarshalAs(UnmanagedType.IDispatch)> ByRef iPictrueDisp As Object) As Integer

    'file list
    Private Shared qcFileListLongPath, qpFileListLongPath As ArrayList
    ''' <summary>
    ''' Reset to 0 at the start of every CreateFileList call; AnalyseFile abandons the run when it
    ''' equals 1.
    ''' </summary>
    Private Shared resLists As Integer

    ''' <summary>
    ''' AnalyseFile resets this to 0 before reading qaw output. After a -disp run, a value above 0
    ''' makes the Error List open.
    ''' </summary>
    Public Shared tskNo As Integer

    ''' <summary>
    ''' Writes _QACvs.lst and _QACPPvs.lst under the user Temp folder and returns one entry per
    ''' non-empty list, such as QAC  "&lt;list path&gt;"", which AnalyseFile splits at the quote
    ''' characters. Each selected file adds two lines: an -op line with its output directory and the
    ''' quoted source path. A product whose version string is empty gets no writer and no entry. On
    ''' any exception the toolbar is re-enabled and the entries gathered so far are returned.
    ''' </summary>
    Private Shared Function CreateFileList() As ArrayList
        Dim qcWriter As StreamWriter = Nothing
        Dim qppWriter As StreamWriter = Nothing
        Dim lineQC, lineQP As Integer
        Dim qacVersion, qacppVersion, userAppDir, Product As String
        Dim selItems As EnvDTE.SelectedItems
        Dim activeProj As VCProject
        Dim outPath, qacFileList, qacppFileList As String
        Dim copyFileList As New ArrayList()

        lineQC = 0
        lineQP = 0
        ' Paths are collected here per product when a file's output directory comes back empty;
        ' WriteFileListLongPath reports them after the run. Both lists are rebuilt on every call.
        qcFileListLongPath = New ArrayList()
        qpFileListLongPath = New ArrayList()
        resLists = 0

        activeProj = VsUtills.GetActiveVCProject("")

        qacVersion = VSObvitorEnv.Get_QACVersion()
        qacppVersion = VSObvitorEnv.Get_QACPPVersion()

        userAppDir = VSObvitorEnv.GetUserAppFolder() & "Temp"

        If (Not Directory.Exists(userAppDir)) Then
            Directory.CreateDirectory(userAppDir)
            LogFile.WriteLog("Create Dir\ CreateFileList: " & userAppDir)
        End If

        qacFileList = userAppDir & "\_QACvs.lst"
        qacppFileList = userAppDir & "\_QACPPvs.lst"

        Try
            ' Old lists are removed first, so a product with no selected files this time leaves no
            ' stale list for qaw.
            If (File.Exists(qacFileList)) Then
                File.Delete(qacFileList)
            End If
            If (File.Exists(qacppFileList)) Then
                File.Delete(qacppFileList)
            End If

            Dim selItem As EnvDTE.SelectedItem
            Dim fPath As String

            Try
                If (Not String.IsNullOrEmpty(qacVersion)) Then
                    ' False overwrites any existing file; Encoding.Default writes in the system
                    ' ANSI code page.
                    qcWriter = New StreamWriter(qacFileList, False, System.Text.Encoding.Default)
                    LogFile.WriteLog("Create file list: " & qacFileList)
                End If
            Catch ex As Exception
                LogFile.WriteLog("Could not create file list: " & qacFileList & ControlChars.NewLine & ex.ToString())
                ' If the writer cannot be opened it stays Nothing; a QAC file selected afterwards
                ' then throws on WriteLine, and the outer Catch reports that the file list could
                ' not be created.
                lineQC = 0
            End Try
            Try
                If (Not String.IsNullOrEmpty(qacppVersion)) Then
                    qppWriter = New StreamWriter(qacppFileList, False, System.Text.Encoding.Default)
                    LogFile.WriteLog("Create file list: " & qacppFileList)
                End If
            Catch ex As Exception
                LogFile.WriteLog("Could not create file list: " & qacppFileList & ControlChars.NewLine & ex.ToString())
                lineQP = 0
            End Try
            selItems = VsUtills.dteAddin.SelectedItems

            selItem = selItems.Item(1)
            For Each selItem In selItems
                'Transform selItem to a VCFile object
                If (VsUtills.isSelItemVCFile(selItem) AndAlso (selItem.ProjectItem.ContainingProject.Name = activeProj.Name)) Then
                    Product = VsUtills.GetProduct(selItem, Nothing)
                    fPath = selItem.ProjectItem.FileNames(1)
                    outPath = VsUtills.GetOutputFileDirectory(Product, selItem, fPath)
                    If (Product = "QAC" And Not String.IsNullOrEmpty(qacVersion)) Then
                        qcWriter.WriteLine("-op """ & outPath & """")
                        qcWriter.WriteLine("""" & fPath & """")
                        lineQC = lineQC + 1
                        ' An empty output directory is still written as -op "", but the source
                        ' path is also kept for the report printed after analysis.
                        If String.IsNullOrEmpty(outPath) Then
                            qcFileListLongPath.Add(fPath)
                        End If
                    End If
                    If (Product = "QACPP" And Not String.IsNullOrEmpty(qacppVersion)) Then
                        qppWriter.WriteLine("-op """ & outPath & """")
                        qppWriter.WriteLine("""" & fPath & """")
                        lineQP = lineQP + 1
                        If String.IsNullOrEmpty(outPath) Then
                            qpFileListLongPath.Add(fPath)
                        End If
                    End If
                End If
            Next

            If (Not String.IsNullOrEmpty(qacVersion)) Then
                qcWriter.Flush()
                qcWriter.Close()
            End If

            If (Not String.IsNullOrEmpty(qacppVersion)) Then
                qppWriter.Flush()
                qppWriter.Close()
            End If
            'Add file lists, if created
            'if there is at least one line to analyse
            If (lineQC > 0) Then
                ' For a list at C:\T\_QACvs.lst the entry reads QAC  "C:\T\_QACvs.lst"". Splitting
                ' it at the quotes gives "QAC  " and the path.
                copyFileList.Add("QAC  """ & qacFileList & """""")
                LogFile.WriteLog("Create File list: QAC  """ & qacFileList & """""")
            Else
                ' A list that received no files is deleted; File.Delete does not throw when the
                ' file is already gone.
                File.Delete(qacFileList)
            End If
            If (lineQP > 0) Then
                copyFileList.Add("QACPP  """ & qacppFileList & """""")
                LogFile.WriteLog("Create File list: QACPP  """ & qacppFileList & """""")
            Else
                File.Delete(qacppFileList)
            End If

        Catch ioex As IOException
            ' IOException, for example a list file held open elsewhere, gets its own message. Both
            ' handlers end the run by clearing thrRunning and re-enabling the toolbar buttons.
            LogFile.WriteLog("CreateFileList: IOException")
            MessageBox.Show("The filelist is in use: Cannot create filelist for analysis!", VsUtills.VsMessage, MessageBoxButtons.OK, MessageBoxIcon.Error)
            ToolBar.thrRunning = False
            ToolBar.ButtonsEnable()
            Return copyFileList

        Catch ex As Exception
            LogFile.WriteLog("CreateFileList: " & ex.ToString())
            MessageBox.Show("Cannot create filelist for analysis!", VsUtills.VsMessage, MessageBoxButtons.OK, MessageBoxIcon.Error)
            ToolBar.thrRunning = False
            ToolBar.ButtonsEnable()
            Return copyFileList

        Finally
            ' Closing again after the normal close above does nothing.
            If Not qcWriter Is Nothing Then qcWriter.Close()
            If Not qppWriter Is Nothing Then qppWriter.Close()
        End Try

        Return copyFileList
    End Function

    ''' <summary>
    ''' Set by the caller before AnalyseFile. "AnalyseFile" runs the analysis, and "ResultsFile"
    ''' adds -mode none so only stored results are shown. Any other value leaves the action Nothing,
    ''' which concatenates as an empty string.
    ''' </summary>
    Public Shared Property DoAction() As String
        Get
            Return m_action
        End Get
        Set(ByVal Value As String)
            m_action = Value
        End Set
    End Property

    ''' <summary>
    ''' Runs every product list from CreateFileList in turn on the calling thread, blocking until
    ''' each qaw process has finished writing output. The toolbar buttons are restored on each
    ''' failure path, and a failure to set a product's environment stops the remaining lists.
    ''' </summary>
    Public Shared Sub AnalyseFile()
        Dim i As Integer
        Dim qaAction As String = DoAction
        Dim stauts As Boolean
        Dim partialFilelist As String
        Dim copyFileList As ArrayList
        Dim action As String = Nothing
        Dim msg As String = ""
        Dim userAppDir As String = VSObvitorEnv.GetUserAppFolder() & "Temp\"
        Dim qaproduct As String
        Dim filenames As New ArrayList()
        ' Temp files from an earlier run are deleted first; the personality file _qavs.temp.p_a
        ' must then be written again before qaw can start (see the wait loop below).
        filenames.Add(userAppDir & "_QAConfigVS.temp.via")
        filenames.Add(userAppDir & "_qavs.temp.p_a")
        filenames.Add(userAppDir & "QACPPvs.lst")
        filenames.Add(userAppDir & "QACvs.lst")
        Dim compOptions As String

        Try
            For i = 0 To filenames.Count - 1
                If File.Exists(filenames(i).ToString()) Then
                    File.Delete(filenames(i).ToString())
                End If
            Next
        Catch ex As Exception
            LogFile.WriteLog("AnalyseFile: " & ex.ToString())
            ' i still holds the index reached by the loop, so the message names the file whose
            ' deletion failed.
            MessageBox.Show("Cannot access " & filenames(i).ToString() & ControlChars.NewLine &
                            "Analysis stopped.", VsUtills.VsMessage, MessageBoxButtons.OK, MessageBoxIcon.Error)
            ToolBar.thrRunning = False
            ToolBar.ButtonsEnable()
            Return
        End Try
        Select Case qaAction
            Case "AnalyseFile"
                action = "   "
                isAnalysing = True
                msg = "analyse!"
            Case "ResultsFile"
                action = " -mode none "
                isAnalysing = False
                msg = "display results!"
        End Select
        LogFile.WriteLog("Action: " & qaAction)
        copyFileList = CreateFileList()
        If resLists = 1 Then
            ToolBar.OnOffButtons(False, False, False, False, False, False, False, True, False)
            VsUtills.dteAddin.StatusBar.Text = ""
            LogFile.WriteLog("No product for analysis. Toolbar was not correctly disable")
            ToolBar.thrRunning = False
            ToolBar.ButtonsEnable()
            Return
        End If
        If copyFileList Is Nothing Or copyFileList.Count = 0 Then
            LogFile.WriteLog("Analyse File: empty file list.Cannot initialize tool!")
            MessageBox.Show("Select a file to " & msg, VsUtills.VsMessage, MessageBoxButtons.OK, MessageBoxIcon.Information)
            ToolBar.mcbAnalyseFile.Enabled = True
            ToolBar.mcbResultsFile.Enabled = True
            ToolBar.mcbStopAnalysis.Enabled = False
            ToolBar.thrRunning = False
            ToolBar.ButtonsEnable()
            Return
        End If

        Dim dispMode As Boolean
        stauts = True
        dispMode = False

        ' Open editors are saved so the tool reads the same contents the user sees.
        VsUtills.SaveOpenDocuments()
        Dim line As String
        LogFile.WriteLog("Start analysing files from the filelist")
        For i = 0 To copyFileList.Count - 1
            If Not (copyFileList.Item(i) Is Nothing) Then
                line = CStr(copyFileList.Item(i))
                ' Entry QAC  "C:\T\_QACvs.lst"" splits into "QAC  ", C:\T\_QACvs.lst and empty
                ' parts. The product is then "QAC", and the path is quoted again for -list.
                qaproduct = line.Split(CChar(""""))(0).Trim(" "c)
                partialFilelist = """" & line.Split(CChar(""""))(1) & """"
                Dim qawPath As String
                Dim viewAndMode, cmdline As String
                Dim myProcess As New System.Diagnostics.Process
                LogFile.WriteLog("Set OBVITOR Environment")
                If (VSObvitorEnv.SetObvitorEnv(qaproduct)) Then
                    LogFile.WriteLog("Environment set OK")
                    ' stauts makes the output pane and Error List clear only once, for the first
                    ' product whose environment is set. A second product's output therefore adds
                    ' to what is already there.
                    If stauts Then
                        VSOutputMessages.RemoveOutputWindow(qaproduct)
                        VSOutputMessages.CleanErrorList()
                        LogFile.WriteLog("Clear Output Window for: " & qaproduct)
                        stauts = False
                    End If
                    LogFile.WriteLog("Start compiling files...")
                    ' Compilation finishes before qaw is started, because the command line is
                    ' built only after CompileAndAnalyse returns.
                    CompileAndAnalyse(qaproduct)
                    LogFile.WriteLog("End compiling files...")

                    Try
                        qawPath = VSObvitorEnv.QADllLoc & "bin\qaw.exe"
                        compOptions = """" & VsUtills.UserOptionsVia(qaproduct, False) & """"
                        viewAndMode = VsUtills.GetModeView(qaproduct, VsUtills.GetActiveVCProject("").ProjectFile)
                        cmdline = ""
                        ' For example: QAC -plog  -disp    -via "opts.via" -list
                        ' "C:\T\_QACvs.lst". The message format and -afe ".*" may be appended
                        ' afterwards.
                        cmdline = qaproduct & " -plog  " & viewAndMode & action & " -via " & compOptions & " -list " & partialFilelist

                        ' In " -disp " mode a product-specific message format is added. dispMode
                        ' then marks task lines in the pane and lets the Error List open after the
                        ' run.
                        If (viewAndMode = " -disp ") Then
                            If (qaproduct = "QAC") Then
                                cmdline = cmdline & " -m+ " & My.Resources.qacFormat
                            Else
                                cmdline = cmdline & " -m+ " & My.Resources.qacppFormat
                            End If
                            ' dispMode is not reset between list entries, so once one product runs
                            ' in -disp mode it stays True for the later products too.
                            dispMode = True
                        End If

                        cmdline = cmdline & " -afe "".*"" "
                        Dim waitForPersonality As Boolean
                        waitForPersonality = True
                        ' Spins without sleeping until _qavs.temp.p_a exists. The file was deleted
                        ' at the start of this method, so the loop ends only once it has been
                        ' written again.
                        While (waitForPersonality)
                            If (File.Exists(userAppDir & "_qavs.temp.p_a")) Then
                                waitForPersonality = False
                            End If
                        End While

                        ' The product's timer is stopped on a pool thread. It is restarted only
                        ' after a successful run with the licence held.
                        ThreadPool.QueueUserWorkItem(AddressOf VSTimers.StopTimer, qaproduct)
                        LogFile.WriteLog("Analyse File: stop timer")

                        LogFile.WriteLog("Argument analysis: " & cmdline)
                        myProcess.StartInfo.FileName = qawPath
                        myProcess.StartInfo.Arguments = cmdline
                        ' UseShellExecute must be False for standard output and error to be
                        ' redirected.
                        myProcess.StartInfo.UseShellExecute = False
                        myProcess.StartInfo.CreateNoWindow = True
                        myProcess.StartInfo.RedirectStandardOutput = True
                        myProcess.StartInfo.RedirectStandardError = True
                        myProcess.StartInfo.WorkingDirectory = VsUtills.GetActiveVCProject("").ProjectDirectory
                        myProcess.StartInfo.WindowStyle = ProcessWindowStyle.Hidden
                        ' Exited is raised only when EnableRaisingEvents is True; OnProcessExit
                        ' then restores the buttons.
                        myProcess.EnableRaisingEvents = True
                        AddHandler myProcess.Exited, AddressOf OnProcessExit
                        LogFile.WriteLog("Analysing file process: " & myProcess.StartInfo.FileName & " " & myProcess.StartInfo.Arguments)

                        Dim text As String
                        Dim actConfig As ArrayList
                        actConfig = VsUtills.GetActiveProjConfig("")
                        text = ""

                        text = "----- " & qaproduct & " analysis started. "
                        text = text & "Configuration: "
                        If Not actConfig Is Nothing Then
                            ' The header shows configuration and platform, for example "Debug
                            ' Win32 -----". If no configuration is found, the header ends after
                            ' "Configuration: ".
                            text = text & actConfig(0).ToString() & " " & actConfig(1).ToString() & " -----" & vbCrLf
                        End If
                        VSOutputMessages.WriteToQAPane(qaproduct & " Output", text, False)

                        ' The licence is taken before the process starts and released after it
                        ' exits. If Lock fails, qaw is never started and the timer stopped above
                        ' is not restarted. Every product of an analysis asks for its licence.
                        isAnalysing = (qaAction = "AnalyseFile")
                        If (Licence.Lock(qaproduct, isAnalysing)) Then

                            LogFile.WriteLog("AnalyseFile: Licence is locked, start analysing")
                            myProcess.Start()
                            LogFile.WriteLog("Analyse Process started.")

                            Dim sOutput1, sOutput2 As IO.StreamReader
                            sOutput1 = myProcess.StandardOutput
                            sOutput2 = myProcess.StandardError
                            ' Standard error is read alongside standard output, so neither pipe
                            ' can fill up and stop qaw.
                            Dim stdErrorRead As Tasks.Task(Of String) = sOutput2.ReadToEndAsync()
                            Dim stdErrorText, line1 As String
                            Dim taskMarkerPos As Integer
                            taskMarkerPos = 0
                            tskNo = 0

                            line1 = sOutput1.ReadLine()
                            LogFile.WriteLog("Reading output...")
                            VsUtills.UpdateStatusBar("Writing analysis output...")
                            ' The loop ends at the end of qaw output, or as soon as StopAnalysis
                            ' clears thrRunning. In that case the unread output is dropped.
                            While (Not (line1 Is Nothing) And ToolBar.thrRunning)
                                line1 = LTrim(line1)
                                ' The marker position returned here decides whether the line is
                                ' written to the pane as a task line, which happens only in -disp
                                ' mode.
                                taskMarkerPos = VSOutputMessages.LinePutTaskList(line1)

                                If Not String.IsNullOrEmpty(line1) Then
                                    If taskMarkerPos > 0 And dispMode Then
                                        VSOutputMessages.WriteToQAPane(qaproduct & " Output", line1, True)
                                    Else
                                        VSOutputMessages.WriteToQAPane(qaproduct & " Output", line1, False)
                                    End If
                                End If
                                line1 = sOutput1.ReadLine()
                            End While

                            ' Result blocks until qaw closes standard error, which happens when
                            ' the process ends or is killed.
                            stdErrorText = stdErrorRead.Result
                            If Not String.IsNullOrEmpty(stdErrorText) Then
                                VSOutputMessages.WriteToQAPane(qaproduct & " Output", vbCrLf & stdErrorText, False)
                            End If

                            'flushes the error list if there is the case
                            VSOutputMessages.FlushErrorListItems(qaproduct)

                            sOutput2.Close()
                            sOutput1.Close()
                            ' The process is waited on only after both pipes are drained and
                            ' closed, so WaitForExit cannot block on a full pipe.
                            myProcess.WaitForExit()
                            LogFile.WriteLog("Analyse File: Messages from standard error: " & stdErrorText)

                            ' Lists the files that had no output directory beneath this product's
                            ' output.
                            WriteFileListLongPath(qaproduct)

                            If (dispMode And tskNo > 0) Then
                                VsUtills.dteAddin.ExecuteCommand("View.ErrorList", "")
                                LogFile.WriteLog("FlushTaskListItems")
                            End If

                            isAnalysing = False
                            ' The licence is released only on this success path; failures in the
                            ' Catch blocks below do not call Unlock.
                            Licence.Unlock(qaproduct, isAnalysing)
                            LogFile.WriteLog("Licence unlocked")
                            VsUtills.UpdateStatusBar("")
                            ThreadPool.QueueUserWorkItem(AddressOf VSTimers.RunTimer, qaproduct)
                            LogFile.WriteLog("Restart Timer")
                        Else
                            ' verSng is formatted with one decimal in the current culture; 8
                            ' becomes "8.0".
                            MessageBox.Show("Unable to obtain the license for: " & qaproduct & " " &
                                            String.Format(System.Globalization.CultureInfo.CurrentCulture(), "{0:n1}", Licence.verSng) & "!",
                                            VsUtills.VsMessage,
                                            MessageBoxButtons.OK,
                                            MessageBoxIcon.Error)
                            ToolBar.mcbAnalyseFile.Enabled = True
                            ToolBar.mcbResultsFile.Enabled = True
                            ToolBar.mcbStopAnalysis.Enabled = False
                            isAnalysing = False

                        End If

                    Catch excp As System.InvalidOperationException
                        LogFile.WriteLog(excp.ToString())
                        MessageBox.Show(excp.ToString(), VsUtills.VsMessage, MessageBoxButtons.OK, MessageBoxIcon.Error)
                        ToolBar.mcbAnalyseFile.Enabled = True
                        ToolBar.mcbResultsFile.Enabled = True
                        ToolBar.mcbStopAnalysis.Enabled = False
                        isAnalysing = False
                    Catch ex As Exception
                        LogFile.WriteLog(ex.ToString())
                        MessageBox.Show(ex.ToString(), VsUtills.VsMessage, MessageBoxButtons.OK, MessageBoxIcon.Error)
                        ToolBar.mcbAnalyseFile.Enabled = True
                        ToolBar.mcbResultsFile.Enabled = True
                        ToolBar.mcbStopAnalysis.Enabled = False
                        isAnalysing = False
                    End Try
                    ' The build buttons are re-enabled after every product attempt, whether or not
                    ' it succeeded.
                    ToolBar.mcbAnalyseBuild.Enabled = True
                    ToolBar.mcbResultsBuild.Enabled = True
                    isAnalysing = False
                Else
                    LogFile.WriteLog("Cannot initialise tool: env var could not be set.")
                    MessageBox.Show("Cannot initialise tool!", VsUtills.VsMessage, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    ToolBar.mcbAnalyseFile.Enabled = True
                    ToolBar.mcbResultsFile.Enabled = True
                    ToolBar.mcbStopAnalysis.Enabled = False
                    isAnalysing = False
                    ' Leaving here skips any remaining product lists and leaves thrRunning as it
                    ' is.
                    Return
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Prints, under the product's output, every source file whose output directory came back empty
    ''' in CreateFileList. Any product other than "QAC" reads the QACPP list.
    ''' </summary>
    Private Shared Sub WriteFileListLongPath(ByVal product As String)
        Dim list As New ArrayList()
        If (product = "QAC") Then
            list = qcFileListLongPath
        Else
            list = qpFileListLongPath
        End If

        If Not list Is Nothing Then
            If (list.Count > 0) Then
                VSOutputMessages.WriteToQAPane(product & " Output", vbCrLf & My.Resources.textFileListToLong & vbCrLf, False)
                For i As Integer = 0 To list.Count - 1 Step 1
                    VSOutputMessages.WriteToQAPane(product & " Output", vbTab & list(i).ToString(), False)
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Handles qaw's Exited event. With no SynchronizingObject set it runs on a pool thread,
    ''' possibly while AnalyseFile is still writing buffered output to the pane, hence the status
    ''' text.
    ''' </summary>
    Private Shared Sub OnProcessExit(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim myDOSProcess As System.Diagnostics.Process = DirectCast(sender, System.Diagnostics.Process)
        ToolBar.mcbStopAnalysis.Enabled = False
        ToolBar.mcbAnalyseFile.Enabled = True
        ToolBar.mcbResultsFile.Enabled = True
        isAnalysing = False
        VsUtills.UpdateStatusBar("Writing analysis output...")
        LogFile.WriteLog("Analyse File exit code: " & CStr(myDOSProcess.ExitCode))
    End Sub

    ''' <summary>
    ''' When the product's compile-before-analysis option is set, compiles each selected VC file in
    ''' the active configuration and waits for each compile. Unlike CreateFileList, this does not
    ''' filter by project. Any exception is logged and stops compiling the remaining files, but the
    ''' analysis still proceeds.
    ''' </summary>
    Shared Sub CompileAndAnalyse(ByVal product As String)
        Dim compBeforAnalysis As Boolean
        Dim selitem As EnvDTE.SelectedItem
        Try
            compBeforAnalysis = VsUtills.GetCBCompile(product, "")
            'Early bind the call to the compile command
            If compBeforAnalysis Then
                For Each selitem In VsUtills.dteAddin.SelectedItems
                    'Transform selItem to a VCFile object
                    If (VsUtills.isSelItemVCFile(selitem)) Then
                        Dim vcfile As VCFile
                        Dim vcFileConfig As VCFileConfiguration
                        Dim vcFileConfColl As IVCCollection
                        Dim activeProjConfig As ArrayList
                        Dim activeConfig As String
                        vcfile = CType(selitem.ProjectItem.Object, VCFile)
                        vcFileConfig = Nothing

                        vcFileConfColl = CType(vcfile.FileConfigurations, IVCCollection)
                        activeProjConfig = VsUtills.GetActiveProjConfig("")
                        activeConfig = ""
                        If Not activeProjConfig Is Nothing Then
                            ' The key has the form configuration|platform, for example
                            ' "Debug|Win32", matching the file configuration names. If no
                            ' configuration is found, the key stays empty.
                            activeConfig = activeProjConfig(0).ToString() & "|" & activeProjConfig(1).ToString()
                        End If

                        vcFileConfig = CType(vcFileConfColl.Item(activeConfig), VCFileConfiguration)
                        ' Files excluded from the build are not compiled; a note is written to the
                        ' pane instead.
                        If (vcFileConfig.ExcludedFromBuild = False) Then
                            vcFileConfig.Compile(False, True)
                        Else
                            Dim QAAddInCompilationMessageLine As String
                            QAAddInCompilationMessageLine = ""

                            QAAddInCompilationMessageLine = "No compilation, file excluded from build" & vbCrLf
                            VSOutputMessages.WriteToQAPane(product & " Output", QAAddInCompilationMessageLine, False)
                            LogFile.WriteLog("No compilation, file excluded from build.")
                        End If
                    End If
                Next
            End If
        Catch ex As Exception
            LogFile.WriteLog("CompileAndAnalyse:" & ex.ToString())
            Return
        End Try
    End Sub

    ''' <summary>
    ''' Kills every running process named qaw, qac, qacpp or errdsp, not only the ones started by
    ''' AnalyseFile. It then writes a stop notice and clears thrRunning, which ends the output loop
    ''' in AnalyseFile.
    ''' </summary>
    Public Shared Sub StopAnalysis()
        Try
            Dim p As System.Diagnostics.Process
            Dim qawProcesses, qacProcesses, qacppProcesses, errdspProcesses As System.Diagnostics.Process()
            Dim prod As String

            LogFile.WriteLog("Trying to stop analysis... ")

            'qaw.exe
            qawProcesses = System.Diagnostics.Process.GetProcessesByName("qaw")
            'qac.exe
            qacProcesses = System.Diagnostics.Process.GetProcessesByName("qac")
            'qacpp.exe
            qacppProcesses = System.Diagnostics.Process.GetProcessesByName("qacpp")
            'errdsp.exe
            errdspProcesses = System.Diagnostics.Process.GetProcessesByName("errdsp")

            For Each p In qawProcesses
                p.Kill()
            Next

            For Each p In qacProcesses
                p.Kill()
            Next

            For Each p In qacppProcesses
                p.Kill()
            Next

            For Each p In errdspProcesses
                p.Kill()
            Next

            prod = Nothing
            ' Any product other than "QAC", including Nothing, gets the QA C++ stop message in its
            ' pane.
            prod = VsUtills.GetProduct(Nothing, Nothing)
            If (prod = "QAC") Then

                VSOutputMessages.WriteToQAPane(prod & " Output", vbCrLf & "QA C Analysis was stopped!!" & vbCrLf, False)
            Else
                VSOutputMessages.WriteToQAPane(prod & " Output", vbCrLf & "QA C++ Analysis was stopped!!" & vbCrLf, False)
            End If
            LogFile.WriteLog("Analysis stopped.")
            ToolBar.thrRunning = False
            ToolBar.ButtonsEnable()

        Catch ex As Exception
            LogFile.WriteLog("CommandsQA/ StopAnalysis: " & ex.ToString())
        End Try
        ' These buttons are restored even when killing a process or writing the notice threw,
        ' because they sit after the Try block.
        ToolBar.mcbAnalyseFile.Enabled = True
        ToolBar.mcbResultsFile.Enabled = True
        ToolBar.mcbAnalyseBuild.Enabled = True
        ToolBar.mcbResultsBuild.Enabled = True
        ToolBar.mcbStopAnalysis.Enabled = False
    End Sub

End Class
