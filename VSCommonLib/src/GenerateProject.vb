' Turns the IDE's current selection into a QA project and runs the external QA tools on it.
' StartAction reads the requested action from CommandsQA.DoAction. StartQAGeneration then decides
' whether the QA project must be generated or regenerated, asking the user when it is missing or
' outdated. After that, ProjectDisplay runs qaw.exe and streams its output into the output pane
' and error list, or StartQA launches the product GUI. GetQAProjectName derives the project path
' from the selection and refills the shared lists of selected projects, solution and solution
' folders, so it must run before GetPrjConvArgs and RunProjectConverter read them.
Imports System.IO
Imports System.Threading
Imports System.Windows.Forms
Imports EnvDTE
Imports Microsoft.VisualStudio.CommandBars
Imports Microsoft.VisualStudio.VCProjectEngine

Public Class GenerateProject
#Region "VARIABLES"
    ''' <summary>
    ''' Public so other classes can read it. It is set True only in ProjectDisplay for the
    ''' AnalyseProject action and passed to Licence.Lock and Licence.Unlock. It is cleared at the
    ''' end and in the error paths of ProjectDisplay, in OnProcessExit, and when StartQAGeneration
    ''' stops an analysis for lack of a project.
    ''' </summary>
    Public Shared isAnalysing As Boolean = False

    ''' <summary>
    ''' Yes at the start of each StartAction; set to the user's answer when the QA project is missing.
    ''' StartAction runs its action only while this is Yes.
    ''' </summary>
    Private Shared dlgRes As System.Windows.Forms.DialogResult = System.Windows.Forms.DialogResult.Yes
    ''' <summary>
    ''' Copy of CommandsQA.DoAction, refreshed at the start of StartAction, StartQAGeneration and
    ''' OnProcessExit. The Select blocks compare it with the literals ResultsBuild, StartQA,
    ''' AnalyseProject and GenerateProject, so a new action name has to be handled in each of those
    ''' blocks.
    ''' </summary>
    Private Shared action As String
    ''' <summary>
    ''' Path to qaw.exe, set by ProjectDisplay and compared in OnProcessExit.
    ''' </summary>
    Private Shared qawFileName As String
    ''' <summary>
    ''' Product recorded just before a qaw or converter process is started. If GetProduct returns
    ''' nothing when the process ends, OnProcessExit can still name the product from this field.
    ''' OnProcessExit empties it once an exit has been handled.
    ''' </summary>
    Private Shared prodOnExit As String = ""
    
    ''' <summary>
    ''' Full path of the solution when the solution root is among the selected items, otherwise
    ''' empty. Every GetQAProjectName call resets and refills it, and StartQAGeneration empties it
    ''' again before returning.
    ''' </summary>
    Private Shared vcsolutionName As String = Nothing
    ''' <summary>
    ''' UniqueName of each selected solution folder, without duplicates. GetQAProjectName refills
    ''' it, and GetPrjConvArgs turns each entry into a --sln argument and an entry of the
    ''' converter's solutions list.
    ''' </summary>
    Private Shared vcsolFldName As ArrayList = New ArrayList
    ''' <summary>
    ''' Full paths of the selected projects, or of the projects that contain the selected files, in
    ''' selection order. A project can appear more than once when several of its files are selected.
    ''' Refilled by GetQAProjectName and read by GetPrjConvArgs and RunProjectConverter.
    ''' </summary>
    Private Shared vcprojList As ArrayList = New ArrayList
    Private Shared productGenProject As String = Nothing
    ''' <summary>
    ''' Active configuration name and platform joined by a bar; a configuration Debug on platform
    ''' Win32 gives Debug|Win32. Set in GetPrjConvArgs only when the active configuration is found,
    ''' so otherwise it keeps the previous value. Also used in the messages for a configuration that
    ''' cannot be found.
    ''' </summary>
    Private Shared vccfgName As String = ""
    ''' <summary>
    ''' Converter object built by GetPrjConvArgs when no personality-only run is requested;
    ''' RunProjectConverter then drives it step by step.
    ''' </summary>
    Private Shared prjConv As VSProjectConverter
#End Region
    ' related to view results build, view result file and start QA gui commands
    Public Shared Function StartQAGeneration() As Integer
        ' Returns 0 when the requested action may go on, 1 after an exception, 2 when the product
        ' is not installed, and 3 when no product is set or the action is stopped for lack of a
        ' project. StartAction continues only on 0. The project is regenerated when it is missing
        ' and the user agrees, when it is outdated and the user agrees, or on GenerateProject.
        Dim success As Boolean = True
        ' GetProduct with two Nothing arguments is how each entry point in this class reads the
        ' current product; an empty result means no product is chosen.
        Dim prodVar As String = VsUtills.GetProduct(Nothing, Nothing)
        ' if solutin is unsaved modified
        Dim solOk As Boolean = VsUtills.dteAddin.Solution.Saved

        If String.IsNullOrEmpty(prodVar) Then
            LogFile.WriteLog("GenerateProject: Product is Nothing")
            Return 3
        End If
        ' Calling GetQAProjectName here also refills the shared selection lists and creates the
        ' project folder. The File.Exists check below therefore only tells whether the .prj file
        ' itself exists, not the folder.
        Dim qaprjName As String = GetQAProjectName(prodVar)
        action = CommandsQA.DoAction

        Try
            ' Code 2 means a product value was read but IsProduct does not find that product, so
            ' nothing else is attempted.
            If Not VSObvitorEnv.IsProduct(prodVar) Then
                MessageBox.Show("Cannot find product " & prodVar & "!", VsUtills.VsMessage, _
                     MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Asterisk)
                LogFile.WriteLog("Generate Project: There is no " & prodVar)
                Return 2
            End If

            LogFile.WriteLog("Start generate QA project for product: " & prodVar)
            ' solOk was captured before this save. An unsaved solution therefore still counts as a
            ' changed configuration at the prompt below, even though it is saved by then.
            If Not solOk Then
                VsUtills.SaveOpenDocuments()
                'save solution projects
                VsUtills.SaveSolutionProjects()
                LogFile.WriteLog("Generate Project: save modified VC project")
            End If

            ' An existing project is only offered for update when something changed. With no
            ' change, GenerateProject still regenerates it, and the other actions go on using it
            ' as it is.
            If System.IO.File.Exists(qaprjName) Then
                LogFile.WriteLog("File exists: " & qaprjName)

                ' ModifiedQAConfig runs even when the solution was unsaved, because VB's Or
                ' evaluates both operands; its error message box can therefore appear in either
                ' case.
                Dim configChanged As Boolean = ModifiedQAConfig(qaprjName, prodVar)
                If configChanged Or Not solOk Then
                    LogFile.WriteLog("File exists, new configuration, analysing mode " & qaprjName)
                    ' If the user answers No, the old project stays in place and the function
                    ' still returns 0, so StartAction goes on with the requested action using the
                    ' outdated project.
                    If MessageBox.Show("The configuration for " & qaprjName & " project has changed." & vbCrLf & "Do you want to update the QA project?", VsUtills.VsMessage, _
                                                                                              MessageBoxButtons.YesNo, System.Windows.Forms.MessageBoxIcon.Error) = DialogResult.Yes Then
                        LogFile.WriteLog("File exists, new configuration, Yes - update project" & qaprjName)
                        RunProjectConverter(prodVar)

                    Else
                        LogFile.WriteLog("File exists, new configuration,No - don't update project" & qaprjName)
                    End If
                Else
                    LogFile.WriteLog("Generate Project: Project" & qaprjName & "up to date")

                    ' ResultsBuild and StartQA fall through to the final Return 0. AnalyseProject
                    ' returns 0 straight away, before vcsolutionName and vcsolFldName are emptied
                    ' at the end.
                    Select Case action

                        Case "ResultsBuild"

                            'goes to display the Results

                        Case "StartQA"

                            'goes to start QA

                        Case "AnalyseProject"

                            ' for analysis
                            Return 0

                        Case "GenerateProject"
                            RunProjectConverter(prodVar)

                    End Select
                End If

            Else
                LogFile.WriteLog("Generate Project: brand new: " & qaprjName)
                ' For GenerateProject the missing project is created without a question. The other
                ' actions ask first, and the answer stays in dlgRes so StartAction knows whether
                ' to run the action afterwards.
                If action.Equals("GenerateProject") Then

                    RunProjectConverter(prodVar)
                Else

                    ' not previously generated project for product prodVar
                    dlgRes = MessageBox.Show("Cannot find corresponding QAC\QAC++ project." & vbCrLf & "Do you want to generate one for this Project?", VsUtills.VsMessage, MessageBoxButtons.YesNo, MessageBoxIcon.Question)

                    Select Case dlgRes
                        ' On No, each action is wound down on its own. ResultsBuild and
                        ' AnalyseProject reset the toolbar and the running flag and return 3.
                        ' StartQA opens the GUI without a project and falls through to return 0.
                        Case DialogResult.No
                            Select Case action
                                Case "ResultsBuild"
                                    ToolBar.mcbStopAnalysis.Enabled = False
                                    ToolBar.mcbResultsBuild.Enabled = True
                                    ToolBar.thrRunning = False
                                    action = ""
                                    LogFile.WriteLog("ResultsBuild: No Project Available.")
                                    MessageBox.Show("View results build action stopped: No QA project available.", VsUtills.VsMessage, _
                                                                                                                               MessageBoxButtons.OK, _
                                                                                                                               MessageBoxIcon.Information)
                                    Return 3
                                   

                                Case "StartQA"
                                    LogFile.WriteLog("QA GUI started with no project.")
                                    ' StartQA is called without a project here; it first waits for
                                    ' any running converter process to end, so this call can
                                    ' block.
                                    StartQA()

                                Case "AnalyseProject"
                                    LogFile.WriteLog("AnalyseProject: No Project Available.")
                                    MessageBox.Show("Analyse Project action stopped: No QA project available.", VsUtills.VsMessage, _
                                                                                                                                    MessageBoxButtons.OK, _
                                                                                                                                    MessageBoxIcon.Information)
                                    ' Both this class's flag and CommandsQA's flag are cleared,
                                    ' because the analysis never starts when no project exists.
                                    isAnalysing = False
                                    CommandsQA.isAnalysing = False
                                    ToolBar.thrRunning = False
                                    action = ""
                                    ToolBar.mcbStopAnalysis.Enabled = False
                                    ToolBar.mcbResultsBuild.Enabled = True
                                    Return 3
                           
                            End Select
                        ' A Yes generates the project now. StartAction then sees dlgRes as Yes and
                        ' runs the action on the new project; the converter's result code is not
                        ' checked here.
                        Case DialogResult.Yes
                            RunProjectConverter(prodVar)
                    End Select

                End If
            End If

        Catch ex As IOException
            ' An IOException anywhere in the checks above is reported as the project file being
            ' locked by another process. The function returns 1 with the build buttons back in
            ' their idle state.
            LogFile.WriteLog(ex.ToString())
            MessageBox.Show("The process cannot access the file """ & qaprjName & """ because it is being used by another process." _
                  , VsUtills.VsMessage, MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Warning)
            ToolBar.mcbAnalyseBuild.Enabled = True
            ToolBar.mcbResultsBuild.Enabled = True
            ToolBar.mcbStopAnalysis.Enabled = False
            Return 1

        Catch ex As Exception
            ' Any other failure also returns 1 after the same toolbar reset. It also empties the
            ' solution selection state, as the normal path does below.
            LogFile.WriteLog(ex.ToString())
            MessageBox.Show("An error occured while trying to create a QA project! " & vbCrLf & "Please send """ & _
                                                                            VSObvitorEnv.GetUserAppFolder() & "\bin\Addin.log """" file to support.", VsUtills.VsMessage, _
                                                                            MessageBoxButtons.OK, MessageBoxIcon.Error)
            ToolBar.mcbAnalyseBuild.Enabled = True
            ToolBar.mcbResultsBuild.Enabled = True
            ToolBar.mcbStopAnalysis.Enabled = False
            vcsolutionName = ""
            vcsolFldName.Clear()
            Return 1
        End Try

        ' The solution name and folder list are emptied after each run; vcprojList is left as it
        ' is for the next GetQAProjectName call to clear.
        vcsolutionName = ""
        vcsolFldName.Clear()
        Return 0
    End Function

    ''' <summary>
    ''' Returns True when the active project's settings file was written after the QA project file.
    ''' The settings file is named as the project file plus a dot, the product and settings, for
    ''' example Foo.vcxproj.Psettings. Settings at 10:00:05 and a .prj at 10:00:00 give a span of 5
    ''' seconds, so True; equal times give False. Any exception is shown to the user and leaves
    ''' False.
    ''' </summary>
    Private Shared Function ModifiedQAConfig(ByVal prjFile As String, ByVal product As String) As Boolean
        Dim TimeDif As Boolean = False
        Try
            Dim prj As VCProject = VsUtills.GetActiveVCProject("")
            Dim settingFile As String = prj.ProjectFile & "." & product & "settings"
            Dim timesetting As Date = FileDateTime(settingFile)
            Dim timeQAprj As Date = FileDateTime(prjFile)
            Dim ts As TimeSpan = timesetting.Subtract(timeQAprj)
            LogFile.WriteLog("Project Time Span: " & ts.TotalSeconds)
            ' Logged only; the result of IsSameActiveConfiguration does not affect the return
            ' value.
            LogFile.WriteLog("SameActiveConfig: " & VsUtills.IsSameActiveConfiguration().ToString)
            If ts.TotalSeconds > 0 Then
                TimeDif = True
            End If
        Catch ex As Exception
            LogFile.WriteLog(ex.ToString())
            MessageBox.Show(ex.ToString, VsUtills.VsMessage, MessageBoxButtons.OK, _
                                                                            MessageBoxIcon.Error)
        End Try
        Return TimeDif
    End Function

    ''' <summary>
    ''' Exited handler shared by the qaw run in ProjectDisplay and the converter run in
    ''' StartCreateQAProject. For GenerateProject it reports the converter's exit code; for any
    ''' other action it reacts only when the process file name equals qawFileName. The Process class
    ''' raises Exited on a pool thread when no synchronizing object is set, so this handler may run
    ''' on a different thread from the one that started the process.
    ''' </summary>
    Private Shared Sub OnProcessExit(ByVal sender As Object, ByVal e As EventArgs)
        Dim proc As System.Diagnostics.Process = CType(sender, System.Diagnostics.Process)
        ' The action is read again at exit time, so it is whatever CommandsQA.DoAction holds now,
        ' which can differ from the action that started the process.
        action = CommandsQA.DoAction

        LogFile.WriteLog("OnProcessExit>Action: " & action & _
         " Process Exit Code: " & proc.ExitCode)
        LogFile.WriteLog("OnProcessExit>Finish process: " & proc.StartInfo.FileName)
        Dim prodVar As String = VsUtills.GetProduct(Nothing, Nothing)
        LogFile.WriteLog("ProdOnExit exit proc: " & prodOnExit)
        ' With no product from either GetProduct or prodOnExit there is nothing to report, so only
        ' the build toolbar is reset.
        If String.IsNullOrEmpty(prodOnExit) And (String.IsNullOrEmpty(prodVar)) Then
            LogFile.WriteLog("OnProcessExit: " & prodVar)
            ToolBar.mcbStopAnalysis.Enabled = False
            ToolBar.mcbAnalyseBuild.Enabled = True
            ToolBar.mcbResultsBuild.Enabled = True
            Exit Sub
        End If
        If String.IsNullOrEmpty(prodVar) Then
            prodVar = prodOnExit
            LogFile.WriteLog("OnProcessExit> produc is empty, use prodOnExit: " & prodOnExit)
        End If
        LogFile.WriteLog("Analyse Project exit code: " & proc.ExitCode)
        LogFile.WriteLog("OnProcessExit: Project Wide Analysis: Action: " & action)
        ' The status bar keeps the writing message for the two analysis actions and is cleared for
        ' all others.
        If action.Equals("ResultsBuild") Or action.Equals("AnalyseProject") Then
            VsUtills.UpdateStatusBar("Writing analysis output...")
        Else
            VsUtills.UpdateStatusBar("")
        End If
        If Not action.Equals("GenerateProject") Then

            ' qawFileName is assigned unchanged as FileName in
            ' ProjectDisplay, so this comparison matches only the qaw process. The converter
            ' started by StartCreateQAProject has another path.
            If proc.StartInfo.FileName = qawFileName Then
                LogFile.WriteLog(proc.StartInfo.FileName)
                ToolBar.mcbStopAnalysis.Enabled = False
                ToolBar.mcbAnalyseBuild.Enabled = True
                ToolBar.mcbResultsBuild.Enabled = True
                Dim prod As String = prodVar
                ' The mode strings carry surrounding spaces, so they must match exactly the values
                ' ProjectDisplay switches on.
                Dim selectedMode As String = VsUtills.GetModeView(prod, VsUtills.GetVCProjSelItem(Nothing))
                Dim outputPath As String = GetQAPrjOutPath(prod)
                Dim resQAPath As String = outputPath & "PrjdspResult.html"
                isAnalysing = False
                LogFile.WriteLog("OnProcessExit> exit code: " & proc.ExitCode)
                ' The results link is written only in the two HTML modes, only for a zero exit
                ' code, and only when the result page exists in the project's output folder.
                If ((selectedMode = " -disp " Or selectedMode = " -pdspd ") And proc.ExitCode = 0) Then
                    If File.Exists(resQAPath) Then
                        VSOutputMessages.WriteToQAPane(prod & " Output", "Results in " & ControlChars.Quote & _
                                    "file://" & resQAPath & ControlChars.Quote, False)
                        LogFile.WriteLog("OnProcessExit: Results in " & ControlChars.Quote & _
                                               "file://" & resQAPath & ControlChars.Quote)
                    End If

                End If

                
                ' Exit code 4 from qaw is reported as the QA project file being locked, with an
                ' older copy of the project used for the analysis.
                If proc.ExitCode = 4 Then
                    VSOutputMessages.WriteToQAPane(prod & " Output", "The file " & GetQAProjectName(prod) & " is used by another process." & vbCrLf & _
                  "An old version of the QA project was used for analysis", False)
                End If

            End If
        Else


            ' Raw converter exit codes: 0 means the project was created, 7 build errors, 14 the
            ' file is in use, 12 the configuration was not found, and 15 an output path is too
            ' long. Any other code gives a general failure message. RunProjectConverter reports
            ' its in-process results shifted by 10 instead.
            Select Case proc.ExitCode
                Case 0
                    MessageBox.Show("Project file '" & GetQAProjectName(prodVar) & "' created.", VsUtills.VsMessage, MessageBoxButtons.OK, MessageBoxIcon.Information)
                    LogFile.WriteLog("Project file: " & GetQAProjectName(prodVar) & " was created.")
                Case 7
                    MessageBox.Show("There were error while trying to build the VC project(s)!" & vbCrLf & "See project log to check the errors.", VsUtills.VsMessage, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    LogFile.WriteLog("There was an error while trying to generate project file: " & GetQAProjectName(prodVar))
                Case 14
                    MessageBox.Show("Cannot create QA project." & vbCrLf & "The file " & GetQAProjectName(prodVar) & " is used by another process.", VsUtills.VsMessage, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    LogFile.WriteLog("Cannot create QA project. The file " & GetQAProjectName(prodVar) & " is used by another process.")
                Case 12
                    ' vccfgName is whatever GetPrjConvArgs stored last, which is the configuration
                    ' the converter was started with.
                    MessageBox.Show("Cannot find " & vccfgName & " configuration.", VsUtills.VsMessage, MessageBoxButtons.OK, _
                                                       MessageBoxIcon.Error)
                Case 15
                    MessageBox.Show("There is an output path too long for " & GetQAProjectName(prodVar) & vbCrLf & "Check project converter log file for more info.", VsUtills.VsMessage, MessageBoxButtons.OK, _
                                                                                             MessageBoxIcon.Error)
                Case Else
                    MessageBox.Show("There was an error while trying to generate project file: " & GetQAProjectName(prodVar) & vbCrLf & "See project log to check the errors.", VsUtills.VsMessage, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    LogFile.WriteLog("There was an error while trying to generate project file: " & GetQAProjectName(prodVar))
            End Select
            LogFile.WriteLog("Return Code: " & proc.ExitCode)
        End If
        ' Cleared so that a later exit with no readable product cannot reuse this product.
        prodOnExit = ""
    End Sub

    ' related to project display command
    Private Shared Sub ProjectDisplay(ByVal modeView As String, Optional ByVal action As String = Nothing)
        ' Runs qaw.exe on the QA project and blocks until it ends. It builds the command line from
        ' the view mode, takes a licence, and streams standard output into the output pane and
        ' error list while ToolBar.thrRunning stays True. Afterwards it releases the licence and
        ' restarts the product timer. modeView must be " -disp ", " -view " or " -pdspd ", spaces
        ' included; any other value adds no mode arguments.
        Dim prjdspProcess As System.Diagnostics.Process = New System.Diagnostics.Process()
        Dim prodVar As String = VsUtills.GetProduct(Nothing, Nothing)

        If String.IsNullOrEmpty(prodVar) Then
            LogFile.WriteLog("ProjectDisplay: Cannot get product!" & prodVar)
            Return
        End If

        Dim prjName As String = GetQAProjectName(prodVar)
        ' When the environment cannot be set, nothing is started and the Else branch at the end
        ' resets the build buttons.
        Dim envLoadOK As Boolean = VSObvitorEnv.SetObvitorEnv(prodVar)
        ' The result page lies in the output subfolder of the QA project folder, as
        ' PrjdspResult.html. It is passed to prjdsp in -pdspd mode and looked up by OnProcessExit.
        Dim resQAPath As String = GetQAPrjOutPath(prodVar) & "PrjdspResult.html"
        VsUtills.SaveOpenDocuments()
        LogFile.WriteLog(modeView & " for " & prodVar)

        LogFile.WriteLog("Set ObviTor Environment")
        If envLoadOK Then
            LogFile.WriteLog("Environment set OK")
            VSOutputMessages.RemoveOutputWindow(prodVar)
            VSOutputMessages.CleanErrorList()

            LogFile.WriteLog("Clear Output Window for: " & prodVar)

            Dim modePrjdsp As Boolean = False
            Try

                qawFileName = VSObvitorEnv.QADllLoc & "bin\qaw.exe"
                Dim qaPrjDisplayPath As String = VSObvitorEnv.getProductPath(prodVar) & "bin\prjdsp"
                Dim argtmp As String = ""
                Dim argMode As String = ""
                Dim qaFormat As String
                ' The format resource is picked by an exact match on the product string; any other
                ' product value gets the second format.
                If prodVar = "QAC" Then
                    qaFormat = My.Resources.qacFormat
                Else
                    qaFormat = My.Resources.qacppFormat
                End If

                ' In this method, action is the Optional parameter, which hides the shared field
                ' of the same name. This assignment overwrites the value StartAction passed in and
                ' leaves the shared field unchanged.
                action = CommandsQA.DoAction
                ' Only AnalyseProject runs in dependency mode and marks the run as an analysis for
                ' Licence.Lock.
                If action = "AnalyseProject" Then
                    argMode = " -mode depend "
                    isAnalysing = True
                Else
                    argMode = " -mode none "
                    isAnalysing = False
                End If
                LogFile.WriteLog("Action: " & action)


                Dim argHTML As String = " -ehtml "
                ' prjdsp is started through -maseq with its own arguments inside a single quoted
                ' string. Spaces in its paths are therefore escaped by EmbededSpaces rather than
                ' quoted again.
                Dim argPjdspd As String = " -maseq " & ControlChars.Quote & EmbededSpaces(qaPrjDisplayPath) & " %Q -html+ %P+ %L+ -file " & EmbededSpaces(resQAPath) & ControlChars.Quote
                ' With product P, action AnalyseProject and mode " -view ", the line becomes P
                ' -plog -mode depend -view, then the quoted project path and -afe with .* in
                ' quotes. The user options, the cma option and argExtra follow (spacing aside).
                argtmp = prodVar & " -plog  " & argMode

                Dim argExtra As String = ""
                Select Case modeView
                    Case " -disp "
                        argExtra = " -disp -m+  "
                        argtmp = argtmp & argHTML & qaFormat & argExtra
                        modePrjdsp = True
                    Case " -view "
                        argtmp = argtmp & modeView
                    Case " -pdspd "
                        argtmp = argtmp & argHTML & argPjdspd
                        modePrjdsp = True
                End Select


                argtmp = argtmp & " " & ControlChars.Quote & prjName & ControlChars.Quote
                argtmp = argtmp & " -afe " & ControlChars.Quote & ".*" & ControlChars.Quote & " "
                Dim projFile As String = VsUtills.GetActiveVCProject("").ProjectFile
                argtmp &= VsUtills.UserOptionsVia(prodVar, True)
                argtmp = argtmp & VsUtills.GetCmaOption(prodVar, projFile)
                ' argExtra is empty except in -disp mode. There " -disp -m+" has already been
                ' added above and also ends the line after the user and cma options.
                argtmp = argtmp & argExtra
                LogFile.WriteLog("qaw args: " & qawFileName & " " & argtmp)
                ' The product timer is stopped on a pool thread before qaw runs, and restarted the
                ' same way once the output has been read.
                ThreadPool.QueueUserWorkItem(New WaitCallback(AddressOf VSTimers.StopTimer), prodVar)
                LogFile.WriteLog("Analyse File: stop timer")
                prjdspProcess.StartInfo.FileName = qawFileName
                prjdspProcess.StartInfo.Arguments = argtmp

                ' Redirecting the streams requires UseShellExecute to be False. The output is read
                ' on this thread below, so the method blocks until qaw closes its output or the
                ' running flag drops.
                prjdspProcess.StartInfo.UseShellExecute = False
                prjdspProcess.StartInfo.CreateNoWindow = True
                prjdspProcess.StartInfo.RedirectStandardOutput = True
                prjdspProcess.StartInfo.RedirectStandardError = True
                ' qaw runs in the active project's folder, so relative paths in its arguments and
                ' options resolve from there.
                prjdspProcess.StartInfo.WorkingDirectory = VsUtills.GetActiveVCProject("").ProjectDirectory
                prjdspProcess.StartInfo.WindowStyle = ProcessWindowStyle.Hidden


                ' analyse project event handler
                prjdspProcess.EnableRaisingEvents = True
                ' OnProcessExit is attached as well, so the exit is also handled there, separately
                ' from the reading done in this method.
                AddHandler prjdspProcess.Exited, AddressOf OnProcessExit

                LogFile.WriteLog("Analysing Project process: " & _
                     prjdspProcess.StartInfo.FileName & " " & prjdspProcess.StartInfo.Arguments)
                Dim activePrjCfg As ArrayList = VsUtills.GetActiveProjConfig("")
                Dim tmp As String = ""
                tmp = "----- " & prodVar & " analysis started. "
                tmp &= "Configuration: "
                ' GetActiveProjConfig may return Nothing; the banner then has no configuration
                ' part and no closing line break.
                If (Not activePrjCfg Is Nothing) Then
                    tmp &= activePrjCfg(0).ToString() & " " &
                           activePrjCfg(1).ToString() & " -----" & ControlChars.CrLf

                End If
                VSOutputMessages.WriteToQAPane(prodVar & " Output", tmp, False)
                ' qaw is started only after the licence is taken. Without a licence the build
                ' buttons are reset, and for a reprise licence Grab_Licence is called.
                If Licence.Lock(prodVar, isAnalysing) Then
                    LogFile.WriteLog("Licence is locked, start analysing")
                    ' prodOnExit is set only when the process is actually started, so
                    ' OnProcessExit sees the product of this run.
                    prodOnExit = prodVar
                    LogFile.WriteLog("ProdOnExit analysing: " & prodOnExit)
                    prjdspProcess.Start()
                    LogFile.WriteLog("Analyse Process started.")


                    Dim stdOutput As StreamReader = prjdspProcess.StandardOutput
                    Dim stdError As StreamReader = prjdspProcess.StandardError
                    ' Standard error is read alongside standard output, so neither pipe can fill up
                    ' and stop qaw.
                    Dim stdErrorRead As Tasks.Task(Of String) = stdError.ReadToEndAsync()
                    Dim res As Integer = 0
                    ' tskNo is reset before reading, so the check after the loop reflects only
                    ' this run's output.
                    CommandsQA.tskNo = 0
                    Dim outputStr As String = stdOutput.ReadLine()
                    LogFile.WriteLog("Reading output...")
                    VsUtills.UpdateStatusBar("Writing analysis output...")
                    ' Reading stops when qaw closes its output or when ToolBar.thrRunning becomes
                    ' False, which lets a stop request end the loop between two lines.
                    While (Not outputStr Is Nothing) And ToolBar.thrRunning
                        outputStr = LTrim(outputStr)
                        ' Each left-trimmed line goes through LinePutTaskList. In the two HTML
                        ' modes a positive result makes the pane write pass True; otherwise it
                        ' passes False.
                        res = VSOutputMessages.LinePutTaskList(outputStr)
                        If Not String.IsNullOrEmpty(outputStr) Then
                            If (res > 0) And (modePrjdsp = True) Then

                                VSOutputMessages.WriteToQAPane(prodVar & " Output", outputStr, True)

                            Else

                                VSOutputMessages.WriteToQAPane(prodVar & " Output", outputStr, False)
                            End If

                        End If
                        outputStr = stdOutput.ReadLine()
                    End While
                    VSOutputMessages.FlushErrorListItems(prodVar)
                    ' Result waits for the asynchronous read of standard error to finish, which
                    ' happens only when qaw closes that stream.
                    Dim errorProc As String = stdErrorRead.Result
                    If Not String.IsNullOrEmpty(errorProc) Then
                        VSOutputMessages.WriteToQAPane(prodVar & " Output", vbCrLf & errorProc, False)
                    End If

                    stdError.Close()
                    stdOutput.Close()
                    ' The licence is unlocked and the timer restarted only after this wait, so
                    ' both happen after qaw has ended.
                    prjdspProcess.WaitForExit()
                    LogFile.WriteLog("Analyse Prj: Messages from standard error: " & errorProc)


                    LogFile.WriteLog("Analyse Prj: err")
                    ' The Error List window is opened only in the HTML modes, and only when tskNo
                    ' rose above zero during this run.
                    If modePrjdsp And (CommandsQA.tskNo > 0) Then
                        LogFile.WriteLog("Start executing View.ErrorList")
                        VsUtills.dteAddin.ExecuteCommand("View.ErrorList", "")
                        LogFile.WriteLog("FlushTaskListItems")

                    End If
                    isAnalysing = False
                    Licence.Unlock(prodVar, isAnalysing)
                    LogFile.WriteLog("Licence unlocked")
                    VsUtills.UpdateStatusBar("")
                    ThreadPool.QueueUserWorkItem(New WaitCallback(AddressOf VSTimers.RunTimer), prodVar)
                    LogFile.WriteLog("Restart Timer")
                Else
                    ' Licence.verSng is shown with one decimal place, formatted in the current
                    ' culture.
                    MessageBox.Show("Unable to obtain the license for: " & prodVar & " " & String.Format("{0:n1}", Licence.verSng) & "!", VsUtills.VsMessage, _
                                                                                            MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
                    ToolBar.mcbAnalyseBuild.Enabled = True
                    ToolBar.mcbResultsBuild.Enabled = True
                    ToolBar.mcbStopAnalysis.Enabled = False
                    isAnalysing = False
                    If Licence.isReprise(prodVar) Then
                        Licence.Grab_Licence(prodVar)
                    End If
                End If


            Catch ex As AccessViolationException
                ' An access violation is only logged; only the resets after the Try block apply,
                ' and the build buttons keep their state.
                LogFile.WriteLog(ex.ToString())

            Catch ex As InvalidOperationException
                LogFile.WriteLog(ex.ToString())
                MessageBox.Show(ex.ToString(), VsUtills.VsMessage, MessageBoxButtons.OK, _
                                                             MessageBoxIcon.Error)
                isAnalysing = False
                ToolBar.mcbAnalyseBuild.Enabled = True
                ToolBar.mcbResultsBuild.Enabled = True
                ToolBar.mcbStopAnalysis.Enabled = False

            Catch ex As Exception
                LogFile.WriteLog(ex.ToString())
                MessageBox.Show(ex.ToString(), VsUtills.VsMessage, MessageBoxButtons.OK, _
                                                             MessageBoxIcon.Error)
                isAnalysing = False
                ToolBar.mcbAnalyseBuild.Enabled = True
                ToolBar.mcbResultsBuild.Enabled = True
                ToolBar.mcbStopAnalysis.Enabled = False
            End Try

            ' These resets run after a normal run and after each caught exception alike.
            ToolBar.thrRunning = False
            ToolBar.mcbAnalyseFile.Enabled = True
            ToolBar.mcbResultsFile.Enabled = True
            isAnalysing = False

        Else
            LogFile.WriteLog("Cannot initialise tool: env var could not be set.")
            MessageBox.Show("Cannot initialise tool!", VsUtills.VsMessage, _
                                                       MessageBoxButtons.OK, _
                                                       MessageBoxIcon.Error)
            isAnalysing = False
            ToolBar.mcbAnalyseBuild.Enabled = True
            ToolBar.mcbResultsBuild.Enabled = True
            ToolBar.mcbStopAnalysis.Enabled = False
            Return
        End If

    End Sub

    ''' <summary>
    ''' Returns the C/C++ editor TabSize as text for the converter's --tab argument. When no such
    ''' property exists it returns Nothing, and --tab then gets no value.
    ''' </summary>
    Private Shared Function GetTab() As String
        Dim tab As String = Nothing
        Dim textEditorProp As EnvDTE.Properties
        Dim ioProp As EnvDTE.Property
        textEditorProp = VsUtills.dteAddin.Properties("TextEditor", "C/C++")
        For Each ioProp In textEditorProp
            If ioProp.Name = "TabSize" Then
                tab = CStr(ioProp.Value)
                Return tab
            End If
        Next
        LogFile.WriteLog("getTab: Tab added")
        Return tab
    End Function

    ''' <summary>
    ''' Same lookup as GetTab, for IndentSize; the result feeds the --id argument and the
    ''' personality.
    ''' </summary>
    Private Shared Function GetIndent() As String
        Dim indent As String = Nothing
        Dim textEditorProp As EnvDTE.Properties
        Dim ioProp As EnvDTE.Property
        textEditorProp = VsUtills.dteAddin.Properties("TextEditor", "C/C++")
        For Each ioProp In textEditorProp
            If ioProp.Name = "IndentSize" Then
                indent = CStr(ioProp.Value)
                Return indent
            End If
        Next
        LogFile.WriteLog("getIndent: Indent added")
        Return indent
    End Function


    ''' <summary>
    ''' A project at &lt;output&gt;Foo_P\Foo_P.prj gives &lt;output&gt;Foo_P\output\. Going through
    ''' GetQAProjectName also refills the selection lists. If that call yields Nothing,
    ''' GetDirectoryName also returns Nothing and the result is only \output\.
    ''' </summary>
    Private Shared Function GetQAPrjOutPath(ByVal product As String) As String

        Dim qaPrjName As String = GetQAProjectName(product)
        Dim prjPath As String = Path.GetDirectoryName(qaPrjName) & "\output\"
        LogFile.WriteLog("getQAPrjOutPath(): " & prjPath)
        Return prjPath
    End Function

    ''' <summary>
    ''' Builds the converter command line from the active project and selection and sets vccfgName.
    ''' With onlyVSPers it writes an analyser personality to vsPers; otherwise it creates prjConv.
    ''' Returns Nothing after an exception or when the personality cannot be written.
    ''' </summary>
    Public Shared Function GetPrjConvArgs(ByVal product As String, Optional ByVal onlyVSPers As Boolean = False, _
                                          Optional ByVal vsPers As String = Nothing) As String
        ' The returned string is used in two ways. StartCreateQAProject passes it to the converter
        ' executable, while RunProjectConverter only checks that it is not empty and then uses the
        ' prjConv object built here.
        Dim prjconvArgs As String = Nothing
        Try


            ' A missing active project makes the next line throw, and the method then returns
            ' Nothing from the catch.
            Dim vcProj As VCProject = VsUtills.GetActiveVCProject("")
            Dim prjConfig As ArrayList = VsUtills.GetActiveProjConfig(vcProj.ProjectFile)
            If Not prjConfig Is Nothing Then
                ' For example, a name Debug and a platform Win32 give Debug|Win32, the key used to
                ' look up the configuration below.
                vccfgName = prjConfig(0).ToString() & "|" & prjConfig(1).ToString()
            End If

            Dim excludeList As ArrayList = New ArrayList()
            ' The include directories depend on vccfgName, so it has to be set before this call.
            Dim sysIncludeDir As String = VsUtills.GetIncludeDirProject(vcProj, vccfgName, excludeList)
            Dim vcProjListArg As String = ""
            Dim outputPath As String = VsUtills.GetOutputDir(product, "", False)
            Dim tab As String = GetTab()
            Dim indent As String = GetIndent()
            Dim addOpt As String = VsUtills.GetAddOptions(product, True)
            Dim argstr As String = ""
            Dim buildPrj As Boolean = VsUtills.GetCBBuildProject(product, "")
            Dim addOptArg As String
            Dim qaPrjFileName As String
            Dim outputDir As String
            Dim pretok As Boolean
            Dim history As Boolean
            Dim addOptReadFile As String


            Dim prjConfigToProcess As ArrayList = New ArrayList()

            ' GetQAProjectName runs here, before the lists are read below, so vcprojList,
            ' vcsolutionName and vcsolFldName match the current selection. With True it does not
            ' create the project folder.
            qaPrjFileName = Path.GetFullPath(GetQAProjectName(product, True))
            ' Trimming the trailing backslash keeps it from sitting before the closing quote,
            ' where standard Windows argument parsing would read the pair as a literal quote.
            outputDir = Path.GetFullPath(outputPath.TrimEnd("\"c))
            pretok = VsUtills.IsPretok(product, vcProj.ProjectFile)


            addOptReadFile = ""
            addOptArg = ""
            history = VsUtills.GetCBRepOutput(product, "")
            Dim solutionName As String = VsUtills.dteAddin.Solution.FullName


            Dim cfgCollec As IVCCollection
            Dim activeConfig As VCConfiguration
            Dim i As Integer
            Dim sol As Integer
            ' vcproj list argument
            Dim solutions As ArrayList = New ArrayList
            If Not String.IsNullOrEmpty(vsPers) Then

                vsPers = Path.GetFullPath(vsPers)
            End If

            cfgCollec = vcProj.Configurations
            ' The configuration is looked up by its bar-joined name; the result is used only when
            ' building the personality.
            activeConfig = cfgCollec.Item(vccfgName)


            ' Projects A.vcxproj and B.vcxproj plus the selected solution root S.sln give --vc
            ' "A.vcxproj" --vc "B.vcxproj" --sln "S.sln", each as a full path.
            For i = 0 To vcprojList.Count - 1
                vcProjListArg = vcProjListArg + " --vc " & ControlChars.Quote & _
                                vcprojList.Item(i).ToString & ControlChars.Quote
            Next
            If Not String.IsNullOrEmpty(vcsolutionName) Then
                vcProjListArg = vcProjListArg + " --sln """ & vcsolutionName & """"
                solutions.Add(vcsolutionName)

            End If


            ' Each selected solution folder adds a --sln argument, and the solutions list given to
            ' the converter object mirrors these arguments.
            If vcsolFldName.Count > 0 Then
                For sol = 0 To vcsolFldName.Count - 1
                    vcProjListArg = vcProjListArg + " --sln """ & vcsolFldName(sol).ToString & """"
                    solutions.Add(vcsolFldName(sol).ToString)
                Next sol
            End If

            ' With product P, tab 4, indent 4 and configuration Debug|Win32, this gives P followed
            ' by the --vc and --sln arguments, then --tab 4 --id 4 --cfg "Debug|Win32" and --op
            ' with the quoted output folder.
            argstr = product & vcProjListArg & " --tab " & _
                     tab & " --id " & indent & " --cfg """ & vccfgName & """" & _
                    " --op " & """" & outputDir & """"

            ' An empty include list is still passed, as the word none, so the option always
            ' carries a value.
            If Not String.IsNullOrEmpty(sysIncludeDir) Then


                argstr = argstr & " --sysinclude """ & sysIncludeDir & """"
            Else
                argstr = argstr & " --sysinclude ""none"""
            End If


            If vcprojList.Count > 0 Then
                If pretok = True Then

                    argstr = argstr & " --pretok "
                End If
            End If

            ' The additional options file goes as --addopt when GetCBAddOptions is True and as
            ' --pcf otherwise. At most one of addOptReadFile and addOptArg is filled.
            If Not String.IsNullOrEmpty(addOpt) Then
                If VsUtills.GetCBAddOptions(product, "") Then
                    addOptReadFile = Path.GetFullPath(addOpt)
                    argstr = argstr & " --addopt " & ControlChars.Quote & addOptReadFile & ControlChars.Quote
                Else
                    addOptArg = Path.GetFullPath(addOpt)
                    argstr = argstr & " --pcf " & """" & addOptArg & """"
                End If
            End If

            ' --rop is added when GetCBRepOutput is True, and --buildprj when GetCBBuildProject is
            ' True.
            If (history) Then
                argstr &= " --rop "
            End If

            If buildPrj Then
                argstr &= " --buildprj "
            End If

            If pretok = True Then
                argstr = argstr & " --pretok "
            End If

            ' --file names the personality to write and --name the QA project to create; both are
            ' full paths.
            If (onlyVSPers) Then
                argstr = argstr & " --file """ & vsPers & """ "
            Else
                argstr = argstr & " --name """ & qaPrjFileName & """ "
            End If
            argstr = argstr & " --ide " & """" & solutionName & """ "

            prjconvArgs = argstr

            If (onlyVSPers) Then

                ' The personality is written in process by VCProjectProperties; the argument
                ' string is still returned so StartCreateQAProject can also run the converter
                ' executable with it.
                Dim vcPersCreate As VCProjectProperties = New VCProjectProperties( _
                    CType(vcProj.Platforms, IVCCollection), _
                    activeConfig, _
                    vcProj.ProjectDirectory, _
                    vcProj.Name, _
                    sysIncludeDir, _
                    tab, _
                    pretok, False, _
                    indent, addOptReadFile, outputPath, qaPrjFileName,
                    product)
                Dim res As String = vcPersCreate.CreateVSAnalyserPers(vcProj, _
                                                                       False, vsPers, pchOption.pchNone)
                ' Nothing means the personality could not be written; then Nothing is returned, as
                ' after an exception.
                If Not res Is Nothing Then
                    LogFile.WriteLog("Analyser Personality OK: " & vsPers)
                Else
                    LogFile.WriteLog("Analyser Personality errors: " & vsPers)
                    prjconvArgs = Nothing
                    GoTo cleanup

                End If

            Else
                ' Only the active configuration is handed to the converter.
                prjConfigToProcess.Add(vccfgName)

                LogFile.WriteLog(vbCrLf & "Project Converter args: " & argstr & vbCrLf)

                ' buildPrj fills two parameters, and onlyVSPers is False on this branch. The
                ' object is stored in the shared field for RunProjectConverter.
                prjConv = New VSProjectConverter(product, "", "", "", False, _
                            outputPath, history, "", _
                            vcprojList, solutions, tab, indent, vccfgName, prjConfigToProcess, addOptArg, _
                            addOptReadFile, pretok, buildPrj, buildPrj, onlyVSPers, sysIncludeDir, qaPrjFileName, solutionName, _
                            Nothing, "")

            End If

        Catch ex As Exception

            ' Any exception returns Nothing, and callers treat an empty result as failure.
            LogFile.WriteLog("Error in getting project converter arguments" & vbCrLf & ex.ToString())
            Return Nothing

        End Try
cleanup:
        Return prjconvArgs


    End Function

    ''' <summary>
    ''' Runs the converter executable with the arguments from GetPrjConvArgs and waits for it. With
    ''' onlyVSPers, the run targets the analyser personality at vsPers instead of a QA project.
    ''' OnProcessExit reports the result, showing messages only when the current action is
    ''' GenerateProject.
    ''' </summary>
    Public Shared Sub StartCreateQAProject(Optional ByVal onlyVSPers As Boolean = False, Optional ByVal vsPers As String = Nothing)

        Try

            Dim prodAnVal As String = VsUtills.GetProduct(Nothing, Nothing)

            If String.IsNullOrEmpty(prodAnVal) Then
                LogFile.WriteLog("StartCreateQAProject: No product")
                Return
            End If


            Dim argtmp As String = GetPrjConvArgs(prodAnVal, onlyVSPers, vsPers)
            If String.IsNullOrEmpty(argtmp) Then
                MessageBox.Show("Cannot obtain arguments to create analyser personality and/or QA project!", VsUtills.VsMessage, _
                                                MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
                ToolBar.mcbAnalyseBuild.Enabled = True
                ToolBar.mcbResultsBuild.Enabled = True
                ToolBar.mcbStopAnalysis.Enabled = False
                Return
            End If


            Dim cprocess As System.Diagnostics.Process = New System.Diagnostics.Process()
            ' The executable name depends on the IDE version, and the file is looked up in the bin
            ' folder under QADllLoc.
            Dim cProjectFileName As String = VsUtills.ProjectConverter(VsUtills.VsVersion)

            Dim cprocessPath As String = VSObvitorEnv.QADllLoc & "bin\" & _
                                                     cProjectFileName

            LogFile.WriteLog("StartCreateQAProject: " & cprocessPath & vbCrLf & argtmp)

            ' If the environment cannot be set, no process runs and no message is shown.
            If VSObvitorEnv.SetObvitorEnv(prodAnVal) Then
                ' Recorded before the start so OnProcessExit can name the product even if
                ' GetProduct returns nothing at exit.
                prodOnExit = prodAnVal
                LogFile.WriteLog("ProdOnExit generate prj: " & prodOnExit)
                cprocess.StartInfo.FileName = cprocessPath
                cprocess.StartInfo.Arguments = argtmp
                cprocess.StartInfo.UseShellExecute = False
                cprocess.StartInfo.CreateNoWindow = True
                cprocess.StartInfo.RedirectStandardOutput = True
                cprocess.StartInfo.WindowStyle = ProcessWindowStyle.Hidden

                ' create project event handler
                cprocess.EnableRaisingEvents = True
                AddHandler cprocess.Exited, AddressOf OnProcessExit

                LogFile.WriteLog("Create project: " & cprocess.StartInfo.FileName & _
                                                         " " & cprocess.StartInfo.Arguments)
                cprocess.Start()
                ' The redirected output is read to its end, so a full pipe cannot stop the converter.
                cprocess.StandardOutput.ReadToEnd()
                ' WaitForExit without a timeout returns only once the process has ended, so
                ' HasExited is True and the exit code gets logged.
                cprocess.WaitForExit()
                If cprocess.HasExited Then
                    LogFile.WriteLog("Project Converter exit code: " & cprocess.ExitCode)
                End If

            End If


        Catch ex As Exception
            ' Failures reset the build toolbar the same way the other entry points do.
            LogFile.WriteLog(ex.ToString())
            MessageBox.Show("Cannot create analyser personality and/or QA project!" & vbCrLf & ex.ToString(), VsUtills.VsMessage, _
                                                MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
            ToolBar.mcbAnalyseBuild.Enabled = True
            ToolBar.mcbResultsBuild.Enabled = True
            ToolBar.mcbStopAnalysis.Enabled = False
        End Try


    End Sub

    ''Returns the name of the QA project according to a configuration
    ''to be used befor starting a QA action.
    Public Shared Function GetQAProjectName(ByVal product As String, _
                                            Optional ByVal onlyVSPers As Boolean = False) As String
        ' Builds the path outputDir, name, backslash, name, .prj from the current selection. It
        ' first clears and refills vcprojList, vcsolFldName and vcsolutionName, which later calls
        ' read. Unless onlyVSPers is set it creates the folder. It returns Nothing when anything
        ' throws.
        Dim prjName As String = Nothing
        Dim qaPrjName As String = Nothing
        vcsolutionName = ""
        Try
            Dim outputPath As String = VsUtills.GetOutputDir(product, "", False)
            If vcprojList Is Nothing Then
                vcprojList = New ArrayList()
            Else
                vcprojList.Clear()
            End If


            If vcsolFldName Is Nothing Then
                vcsolFldName = New ArrayList()
            Else
                vcsolFldName.Clear()
            End If


            Dim solutionName As String = VsUtills.dteAddin.Solution.FullName
            Dim selectedItems As SelectedItems = VsUtills.dteAddin.SelectedItems

            ' like clicking on the solution
            Dim selectedItem As SelectedItem = selectedItems.Item(1)
            Dim subItem As SelectedItem
            ' The collection of the first selected item is walked, so the whole selection takes
            ' part, not just one item.
            For Each subItem In selectedItem.Collection
                If VsUtills.isSolutionRoot(subItem) Then
                    vcsolutionName = solutionName
                Else
                    If VsUtills.isSolutionFolder(subItem) Then
                        ' Solution folders also reach the project tests below; the FullName check
                        ' keeps entries with an empty full name out of vcprojList.
                        Dim selItem As Project = subItem.Project
                        'Make sure that this solution-folder hasn't already been evaluated.
                        If (vcsolFldName.IndexOf(selItem.UniqueName) < 0) Then
                            vcsolFldName.Add(selItem.UniqueName)
                        End If
                    End If

                    If TypeOf subItem.Project Is Project Then
                        If Not String.IsNullOrEmpty(subItem.Project.FullName) Then
                            vcprojList.Add(subItem.Project.FullName)
                        End If
                    ElseIf TypeOf subItem.ProjectItem.Object Is VCFile Then
                        vcprojList.Add(subItem.ProjectItem.ProjectItems.ContainingProject.FullName)
                    Else
                        vcprojList.Add(subItem.ProjectItem.ContainingProject.FullName)
                    End If
                End If
            Next subItem

            ' Naming rules, with product P. With no projects, a selected root gives
            ' SolutionName_P, a single folder gives FolderName_P, and anything else gives
            ' SolutionName_Projects_P. With projects only, one gives ProjectName_P and several
            ' give SolutionName_Projects_P. Projects mixed with the root or folders give
            ' SolutionName_Projects_P.
            If vcprojList.Count = 0 Then
                prjName = Path.GetFileNameWithoutExtension(solutionName) & "_" & product
                If Not String.IsNullOrEmpty(vcsolutionName) Then
                    prjName = Path.GetFileNameWithoutExtension(vcsolutionName) & "_" & product


                ElseIf vcsolFldName.Count = 1 Then
                    Dim fldName As String

                    ' The folder name is the UniqueName up to the first brace, so Tools{x} gives
                    ' Tools_P. Without a brace, Substring throws and the method returns Nothing.
                    fldName = vcsolFldName(0).ToString().Substring(0, vcsolFldName(0).ToString().IndexOf("{"))
                    prjName = Path.GetFileNameWithoutExtension(fldName) & "_" & product
                Else

                    prjName = Path.GetFileNameWithoutExtension(solutionName) & "_" & "Projects" & "_" & product
                End If
            ElseIf String.IsNullOrEmpty(vcsolutionName) And vcsolFldName.Count = 0 Then

                If vcprojList.Count = 1 Then
                    prjName = Path.GetFileNameWithoutExtension(vcprojList(0).ToString()) & "_" & product
                Else

                    prjName = Path.GetFileNameWithoutExtension(solutionName) & "_" & "Projects" & "_" & product
                End If
            ElseIf vcprojList.Count > 0 Then
                prjName = Path.GetFileNameWithoutExtension(solutionName) & "_" & "Projects" & "_" & product
            ElseIf Not String.IsNullOrEmpty(vcsolutionName) Then
                prjName = Path.GetFileNameWithoutExtension(vcsolutionName) & "_" & product


            ElseIf vcsolFldName.Count = 1 Then
                Dim fldName As String

                fldName = vcsolFldName(0).ToString().Substring(0, vcsolFldName(0).ToString().IndexOf("{"))
                prjName = Path.GetFileNameWithoutExtension(fldName) & "_" & product
            Else

                prjName = Path.GetFileNameWithoutExtension(solutionName) & "_" & "Projects" & "_" & product
            End If


            ' For example, Foo.vcxproj selected with product P gives <output>Foo_P as the folder
            ' and <output>Foo_P\Foo_P.prj as the result.
            qaPrjName = outputPath & prjName

            ' Because of this step, even callers that only read the path, such as
            ' StartQAGeneration's existence check, create the folder.
            If Not Directory.Exists(qaPrjName) And Not onlyVSPers Then
                Directory.CreateDirectory(qaPrjName)
                LogFile.WriteLog("Create dir/ GetQAPrjName: " & qaPrjName)
            End If
            qaPrjName = qaPrjName & "\" & prjName & ".prj"


        Catch ex As Exception
            LogFile.WriteLog("GetQAProjectName: " & ex.ToString)
        End Try
        Return qaPrjName
    End Function

    ''' <summary>
    ''' Puts a backslash before each space. For example, C:\Program Files\x becomes C:\Program\
    ''' Files\x. An empty string splits into one empty part and comes back empty.
    ''' </summary>
    Private Shared Function EmbededSpaces(ByVal str As String) As String

        Dim subStr As String() = str.Split(" "c)
        str = subStr(0)
        Dim i As Integer
        For i = 0 To subStr.Length - 2
            str = str & "\ " & subStr(i + 1)
        Next i
        Return str
    End Function


    ''' <summary>
    ''' Opens the product GUI, optionally on a QA project. The executable is chosen by an exact
    ''' match on the product string, one file name for that product and the other for any other
    ''' value. If the executable is missing, the user is told and nothing starts.
    ''' </summary>
    Private Shared Sub StartQA(Optional ByVal projQA As String = Nothing)
        Dim prodVar As String = VsUtills.GetProduct(Nothing, Nothing)
        Dim qaInstallDir As String = VSObvitorEnv.getProductPath(prodVar)
        Dim qaProcPath As String = ""
        If prodVar = "QAC" Then
            qaProcPath = qaInstallDir & "bin\qacanl.exe"
        Else
            qaProcPath = qaInstallDir & "bin\qacppanl.exe"
        End If


        If Not String.IsNullOrEmpty(projQA) Then
            'be sure to use it as one argument
            projQA = ControlChars.Quote & projQA & ControlChars.Quote
        End If
        ' The converter executable's name without extension is what GetProcessesByName matches
        ' against.
        Dim pName As String = IO.Path.GetFileNameWithoutExtension(VsUtills.ProjectConverter(VsUtills.VsVersion))
        Dim convProcs() As System.Diagnostics.Process = System.Diagnostics.Process.GetProcessesByName(pName)
        Dim nProcName As Integer = convProcs.Length
        ' This loop polls without pausing until no process with that name remains, so the GUI
        ' starts only after every converter run has ended; the calling thread is blocked
        ' meanwhile.
        While (nProcName > 0)
            Dim pr() As System.Diagnostics.Process = System.Diagnostics.Process.GetProcessesByName(pName)
            nProcName = pr.Length
        End While

        Try

            If File.Exists(qaProcPath) Then

                System.Diagnostics.Process.Start(qaProcPath, projQA)
                LogFile.WriteLog("QA GUI started for: " & prodVar & vbCrLf & projQA)
            Else

                MessageBox.Show("Cannot start " & prodVar.ToUpperInvariant & " GUI!" & vbCrLf & _
                                                "File: " & qaProcPath & " cannot be found!", _
                                                 VsUtills.VsMessage, MessageBoxButtons.OK, MessageBoxIcon.Information)
                LogFile.WriteLog("StartQA: Cannot start " & prodVar.ToUpperInvariant & " GUI!" & vbCrLf & _
                                              "File: " & qaProcPath & " cannot be found!")


            End If
        Catch ex As Exception
            LogFile.WriteLog("StartQA: " & ex.ToString())

        End Try
    End Sub


    ''' <summary>
    ''' Entry point for the toolbar actions. It checks the product, lets StartQAGeneration prepare
    ''' the QA project, and then runs ResultsBuild or AnalyseProject through ProjectDisplay or opens
    ''' the GUI for StartQA. GenerateProject needs no further step, since StartQAGeneration already
    ''' ran the converter.
    ''' </summary>
    Public Shared Sub StartAction()
        action = CommandsQA.DoAction
        Dim prodVar As String = VsUtills.GetProduct(Nothing, Nothing)
        If String.IsNullOrEmpty(prodVar) Then
            ' Without a product, all nine toolbar flags are switched off and the status bar is
            ' emptied.
            ToolBar.OnOffButtons(False, False, False, False, False, False, False, False, False)
            Dim sttxt As EnvDTE.StatusBar = VsUtills.dteAddin.StatusBar
            sttxt.Text = ""
            LogFile.WriteLog("StartAction: " & action & " No product.")
            Return
        End If
        ' The mode and the project path are read before StartQAGeneration; projQA is the path
        ' StartQA later opens.
        Dim selectedMode As String = VsUtills.GetModeView(prodVar, VsUtills.GetVCProjSelItem(Nothing))
        Dim projQA As String = GetQAProjectName(prodVar)

        ' Reset so that a No from an earlier run cannot block this one.
        dlgRes = DialogResult.Yes
        If StartQAGeneration() = 0 Then
            ' dlgRes is assigned only when the QA project file is missing, so otherwise it stays
            ' Yes. When the user declines for StartQA, the GUI has already been started inside
            ' StartQAGeneration and is not started again here.
            If dlgRes = DialogResult.Yes Then
                Select Case action
                    Case "ResultsBuild"
                        ProjectDisplay(selectedMode)
                    Case "StartQA"
                        StartQA(projQA)
                    Case "AnalyseProject"
                        ProjectDisplay(selectedMode, action)
                End Select
            End If
        Else
            LogFile.WriteLog("StartAction>GenerateProject: Problems in generating the QA project")
        End If

        ' The toolbar is re-enabled whatever the outcome.
        ToolBar.ButtonsEnable()
    End Sub

    ''' <summary>
    ''' Creates the QA project through prjConv. Returns 1 when the converter arguments cannot be
    ''' obtained, 3 when no solution file is found for the selected solution folders, 7 when the
    ''' pre-build fails, and otherwise the converter result plus 10. Apart from the first, messages
    ''' are shown only for GenerateProject.
    ''' </summary>
    Public Shared Function RunProjectConverter(ByVal product As String) As Integer
        ' The steps must run in this order: arguments, which also build prjConv and refresh
        ' vcprojList; sub-project pruning; the solution list; the optional build; the settings
        ' files; and finally project creation.
        Dim retCode As Integer = 0

        VSOutputMessages.RemoveOutputWindow(product)
        VSOutputMessages.WriteToQAPane(product & " Output", "Generating QA Project...", False)
        Dim argtmp As String = GetPrjConvArgs(product)

        ' prjConv is assigned inside GetPrjConvArgs only when it returns arguments. If that call
        ' failed, prjConv still holds an earlier converter or Nothing, so nothing is converted.
        If String.IsNullOrEmpty(argtmp) Then
            MessageBox.Show("Cannot obtain arguments to create analyser personality and/or QA project!", VsUtills.VsMessage, _
                                            MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
            Return 1
        End If
        ' EliminateSubProjects works on the prjConv object that GetPrjConvArgs has just built.
        prjConv.EliminateSubProjects()

        ' Configure any solution(s) associated with the project(s) if it wasn't configured in the solution manager.
        If Not VsUtills.dteAddin.Solution Is Nothing Then
            Dim res As Integer = 0
            ' argvcprojList is shared state of VSProjectConverter: GetArgsVCProjectList fills it
            ' and SetArgVCProjList hands it back to the object.
            res = prjConv.GetArgsVCProjectList(VSProjectConverter.argvcprojList)

            If (res = 3) Then
                'No solution folders containing solutions.
                Return 3
            End If

            prjConv.SetArgVCProjList(VSProjectConverter.argvcprojList)
        End If


        ' The shared buildProject flag of VSProjectConverter decides whether to build; the local
        ' buildPrj from GetPrjConvArgs is not read here.
        If VSProjectConverter.buildProject Then

            Dim buildSuccessful As Boolean = VSProjectConverter.BuildProjects()

            If Not buildSuccessful Then
                retCode = 7
                LogFile.WriteLog("Return Code = " & retCode & " Build unsuccessfull")
                Return retCode
            End If

        End If


        '  Check to make sure that the conf file exists
        ' vcprojList has the project file name
        For i As Integer = 0 To vcprojList.Count - 1
            ' Each selected project gets its settings file created if it is missing, named as in
            ' ModifiedQAConfig, for example Foo.vcxproj.Psettings, using vccfgName. A file written
            ' here is older than the .prj created next, so ModifiedQAConfig does not count it as a
            ' change.
            Dim vcfgProp As String = vcprojList(i).ToString & "." &
                    product & "settings"
            If Not File.Exists(vcfgProp) Then
                Dim vcFile As String = CStr(vcprojList(i))
                Dim prjVCProject As VCProject =
                                   VSProjectConverter.GetVCProject(vcFile)
                VsUtills.VCProjectUserSettings(vcFile, product,
                       prjVCProject, vccfgName, False)

            End If

        Next i


        ' The converter's result is shifted by 10, so 10 means created, 12 configuration not
        ' found, 13 load errors, 14 file in use and 15 path too long. This keeps them distinct
        ' from the early returns 1, 3 and 7.
        retCode = prjConv.CreateQAProject() + 10

        ' Messages are shown only for GenerateProject; for other actions the result is returned
        ' without a message.
        If action.Equals("GenerateProject") Then

            ' Each GetQAProjectName call in these messages reads the selection again and refills
            ' the shared lists.
            Select Case retCode
                Case 3
                    MessageBox.Show("No solution file could be found for the associated solution folders", VsUtills.VsMessage, MessageBoxButtons.OK, MessageBoxIcon.Information)
                    LogFile.WriteLog("Return Code 3: No solution file could be found for the associated solution folders")
                Case 7
                    MessageBox.Show("There were error while trying to build the VC project(s)!" & vbCrLf & "See project log to check the errors.", VsUtills.VsMessage, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    LogFile.WriteLog("Return Code 7: There was an error while trying to generate project file: " & GetQAProjectName(product))
                Case 10
                    MessageBox.Show("Project file '" & GetQAProjectName(product) & "' created.", VsUtills.VsMessage, MessageBoxButtons.OK, MessageBoxIcon.Information)
                    LogFile.WriteLog("Return Code 0: Project file: " & GetQAProjectName(product) & " was created.")
                Case 12
                    MessageBox.Show("Cannot find " & vccfgName & " configuration.", VsUtills.VsMessage, MessageBoxButtons.OK, _
                                                      MessageBoxIcon.Error)
                    LogFile.WriteLog("Return Code 12: Cannot find " & vccfgName & " configuration.")
                Case 13
                    LogFile.WriteLog("Return Code 13: There were errors while trying to load VC projectct file ")
                    MessageBox.Show("There were errors while trying to load VC projectct file ", VsUtills.VsMessage, MessageBoxButtons.OK, _
                                                      MessageBoxIcon.Error)
                Case 15
                    MessageBox.Show("There is an output path too long for " & GetQAProjectName(product) & vbCrLf & "Check project converter log file for more info.", VsUtills.VsMessage, MessageBoxButtons.OK, _
                                                                                                               MessageBoxIcon.Error)
                    LogFile.WriteLog("Return Code 15. There is an output path too long for " & GetQAProjectName(product) &
                                            vbCrLf & "Check project converter log file for more info.")
                Case 14
                    MessageBox.Show("Cannot create QA project." & vbCrLf & "The file " & GetQAProjectName(product) & " is used by another process.", VsUtills.VsMessage, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    LogFile.WriteLog("Return Code 14: Cannot create QA project. The file " & GetQAProjectName(product) & " is used by another process.")
                Case Else
                    MessageBox.Show("There was an error while trying to generate project file: " & GetQAProjectName(product) & vbCrLf & "See project log to check the errors.", VsUtills.VsMessage, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    LogFile.WriteLog("Return Code: " & retCode & ". There was an error while trying to generate project file: " & GetQAProjectName(product))
            End Select

        End If

        LogFile.WriteLog(vbCrLf)
        ' vcprojList is emptied after a conversion; the early returns above leave it filled until
        ' the next GetQAProjectName call.
        If vcprojList.Count > 0 Then
            vcprojList.Clear()
        End If
        ' The output pane set up at the start of this function is removed again before the toolbar
        ' is re-enabled.
        VSOutputMessages.RemoveOutputWindow(product)
        ToolBar.ButtonsEnable()

        Return retCode

    End Function

End Class
