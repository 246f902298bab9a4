''' <summary>
''' The caller's and the host's part of the library's IDE jobs (the add-in host is not part of the
''' code): starts the Visual Studio stand-in, opens a solution, connects the library as an add-in
''' host does, selects items and presses a toolbar button or makes the library call of one job.
''' Usage: VSCommonLibExample &lt;solution.sln&gt; &lt;job&gt; [&lt;text or file&gt;] [&lt;item to select&gt;...]
''' (the text or file only for output, log and personality, the Visual Studio year for profile;
''' an item is "solution" or the name of a project, solution folder, filter or file).
''' </summary>
Module Example

    Sub Main(ByVal args As String())
        ' The IDE (Visual Studio 2008, or the year given to the profile job) starts and connects the
        ' add-in; then the user opens the solution.
        Dim Version As String = If(args(1) = "profile" And args.Length > 2, args(2), "2008")
        Dim dte As EnvDTE80.DTE2 = CType(CreateObject("VisualStudio.DTE." & If(Version = "2005", "8.0", If(Version = "2010", "10.0", "9.0"))), EnvDTE80.DTE2)
        VsUtills.dteAddin = dte
        VsUtills.VsVersion = Version
        VsUtills.ProductName = Version
        VsUtills.VsMessage = Version
        VsUtills.VCProjEngineObj = Version
        VSObvitorEnv.QADllLoc = VSObvitorEnv.Get_QAVSPath()
        LogFile.CreateLogFile()
        VsUtills.SetUserProfile()
        VSOutputMessages.InitializeErrorListProvider()
        ToolBar.Create()
        dte.Solution.Open(args(0))
        Dim user As New Thread(AddressOf AnswerMessageBoxes)
        user.IsBackground = True
        user.Start()

        Dim job As String = args(1)
        Dim data As String = If(args.Length > 2, args(2), "")
        Dim names As String() = args.Skip(If({"output", "log", "personality", "profile"}.Contains(job), 3, 2)).ToArray()
        If names.Length > 0 Then
            dte.SelectedItems.Select(names.Select(Function(n) If(n = "solution", dte.Solution, Find(dte.Solution.Projects, n))).ToArray())
        End If

        Try
            Select Case job
                Case "profile"
                    ' Done above by SetUserProfile.
                Case "analyse"
                    Press(ToolBar.mcbAnalyseFile)
                Case "results"
                    Press(ToolBar.mcbResultsFile)
                Case "analyseproject"
                    Press(ToolBar.mcbAnalyseBuild)
                Case "resultsproject"
                    Press(ToolBar.mcbResultsBuild)
                Case "startqa"
                    Press(ToolBar.mcbStartQA)
                Case "generate"
                    Press(ToolBar.mcbGenerateProject)
                Case "convert"
                    Press(ToolBar.mcbCreateProject)
                Case "personality"
                    Console.WriteLine("GetPrjConvArgs: " & GenerateProject.GetPrjConvArgs(VsUtills.GetProduct(), True, data))
                Case "stop"
                    CommandsQA.StopAnalysis()
                Case "output"
                    VSOutputMessages.WriteToQAPane(VsUtills.GetProduct() & " Output", data, True)
                    VSOutputMessages.FlushErrorListItems(VsUtills.GetProduct())
                Case "licence"
                    Console.WriteLine("Lock: " & Licence.Lock(VsUtills.GetProduct(), True))
                    Console.WriteLine("ReleaseFlexLM: " & Licence.ReleaseFlexLM(False))
                Case "env"
                    Dim product As String = VsUtills.GetProduct()
                    Console.WriteLine("SetObvitorEnv: " & VSObvitorEnv.SetObvitorEnv(product))
                    ' The variables as set, under the names they got.
                    For Each variable As Collections.DictionaryEntry In Environment.GetEnvironmentVariables()
                        If {product & "PATH", product & "BIN", product & "TEMP", product & "OUTPATH", product & "HELPFILES", "ELRIFEN_DEFAULT_BROWSER", "QAVSADDIN"}.Contains(CStr(variable.Key).ToUpperInvariant()) Then
                            Console.WriteLine(variable.Key & "=" & variable.Value)
                        End If
                    Next
                    For Each ver As String In VSObvitorEnv.GetListKeys(product)
                        Console.WriteLine("GetPathFromVer " & ver & ": " & VSObvitorEnv.GetPathFromVer(product, ver))
                    Next
                Case "settings"
                    Dim product As String = VsUtills.GetProduct()
                    Console.WriteLine("VCProjectUserSettings: " & VsUtills.VCProjectUserSettings("", product))
                    Console.WriteLine("GetModeView: " & VsUtills.GetModeView(product))
                    Console.WriteLine("UserOptionsVia: " & VsUtills.UserOptionsVia(product, True))
                    Console.WriteLine("GetOutputDir: " & VsUtills.GetOutputDir(product))
                    Console.WriteLine("GetCompilerPersonality: " & VsUtills.GetCompilerPersonality(product))
                Case "selection"
                    Console.WriteLine("GetProduct: " & VsUtills.GetProduct())
                    Console.WriteLine("GetActiveVCProject: " & VsUtills.GetActiveVCProject().ProjectFile)
                    Console.WriteLine("GetCompileAs: " & VsUtills.GetCompileAs())
                    Dim node As EnvDTE.SelectedItem = dte.SelectedItems.Item(1)
                    Console.WriteLine("isSolutionRoot: " & VsUtills.isSolutionRoot(node) & ", isSolutionFolder: " & VsUtills.isSolutionFolder(node) & ", isSelItemVCFile: " & VsUtills.isSelItemVCFile(node))
                Case "log"
                    LogFile.WriteLog(data)
                Case "image"
                    Console.WriteLine("ImageToIPicture: " & ImagetoStdConverter.ImageToIPicture(New System.Drawing.Bitmap(16, 16)).ToString())
            End Select
        Catch ex As Exception
            ' The IDE reports an exception that leaves the add-in.
            Console.WriteLine("[VS] add-in exception: " & ex.ToString())
        End Try

        ' The user closes the IDE when no message box is left open (the work the action queued on the
        ' thread pool has run by then): the add-in's disconnection.
        Do
            Thread.Sleep(2000)
        Loop While System.Windows.Forms.Application.OpenForms.Count > 0
        Licence.ReleaseFlexLM(False, True)
        LogFile.EndLog()
    End Sub

    ''' <summary>The user's click in Solution Explorer: the project, solution folder, filter or file of that name.</summary>
    Private Function Find(ByVal items As IEnumerable, ByVal name As String) As Object
        For Each item As Object In items
            Dim node As Object = If(TypeOf item Is EnvDTE.ProjectItem AndAlso item.SubProject IsNot Nothing, item.SubProject, item)
            If node.Name = name Then Return node
            Dim found As Object = Find(node.ProjectItems, name)
            If found IsNot Nothing Then Return found
        Next
        Return Nothing
    End Function

    ''' <summary>The user presses a toolbar button and waits for the action it started.</summary>
    Private Sub Press(ByVal button As Microsoft.VisualStudio.CommandBars.CommandBarButton)
        button.Execute()
        ToolBar.thrAction.Join()
    End Sub

    ''' <summary>
    ''' The user at the screen: each message box the library shows is read out on standard output
    ''' ("[box] caption: text"; Mono's box keeps its text in msgbox_text) and answered with its
    ''' default button within a second.
    ''' </summary>
    Private Sub AnswerMessageBoxes()
        Do
            Thread.Sleep(1000)
            For Each box As System.Windows.Forms.Form In System.Windows.Forms.Application.OpenForms.Cast(Of System.Windows.Forms.Form)().ToArray()
                box.Invoke(Sub()
                               Dim text As Object = box.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(box)
                               Console.WriteLine("[box] " & box.Text & ": " & CStr(text))
                               box.AcceptButton.PerformClick()
                           End Sub)
            Next
        Loop
    End Sub

End Module
