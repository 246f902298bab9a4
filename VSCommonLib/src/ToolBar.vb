''' <summary>
''' The add-in's command bar. Each action button sets CommandsQA.DoAction and thrRunning, then runs
''' its action on a thread of its own; the actions themselves switch the buttons while they run.
''' </summary>
Public Class ToolBar

    ''' <summary>
    ''' True while an action runs; the output loops of the actions stop reading when it turns False.
    ''' </summary>
    Public Shared thrRunning As Boolean
    ''' <summary>
    ''' The thread of the last action started; a host may Join it.
    ''' </summary>
    Public Shared thrAction As Thread

    Public Shared mcbAnalyseFile, mcbResultsFile, mcbStopAnalysis, mcbAnalyseBuild, mcbResultsBuild, _
        mcbGenerateProject, mcbStartQA, mcbConfig, mcbCreateProject As CommandBarButton

    ''' <summary>
    ''' Adds the command bar and its buttons to VsUtills.dteAddin.
    ''' </summary>
    Public Shared Sub Create()
        Dim bar As CommandBar = CType(VsUtills.dteAddin.CommandBars, CommandBars).Add("QA C/C++", Temporary:=True)
        bar.Visible = True
        mcbAnalyseFile = AddButton(bar, "Analyse File", "AnalyseFile")
        mcbResultsFile = AddButton(bar, "Results File", "ResultsFile")
        mcbStopAnalysis = AddButton(bar, "Stop Analysis", Nothing)
        mcbAnalyseBuild = AddButton(bar, "Analyse Project", "AnalyseProject")
        mcbResultsBuild = AddButton(bar, "Results Project", "ResultsBuild")
        mcbGenerateProject = AddButton(bar, "Generate QA Project", "GenerateProject")
        mcbStartQA = AddButton(bar, "Start QA GUI", "StartQA")
        mcbConfig = AddButton(bar, "Configuration", Nothing)
        mcbCreateProject = AddButton(bar, "Run Project Converter", "GenerateProject")
        AddHandler mcbStopAnalysis.Click, AddressOf StopButton_Click
        ButtonsEnable()
    End Sub

    ''' <summary>
    ''' A button with an action (the DoAction value, kept in Tag) runs it when clicked.
    ''' </summary>
    Private Shared Function AddButton(ByVal bar As CommandBar, ByVal caption As String, ByVal action As String) As CommandBarButton
        Dim button As CommandBarButton = CType(bar.Controls.Add(MsoControlType.msoControlButton), CommandBarButton)
        button.Caption = caption
        button.TooltipText = caption
        If action IsNot Nothing Then
            button.Tag = action
            AddHandler button.Click, AddressOf Button_Click
        End If
        Return button
    End Function

    Private Shared Sub Button_Click(ByVal Ctrl As CommandBarButton, ByRef CancelDefault As Boolean)
        CommandsQA.DoAction = Ctrl.Tag
        thrRunning = True
        ButtonsEnable()
        thrAction = New Thread(AddressOf RunAction)
        thrAction.Start(Ctrl)
    End Sub

    Private Shared Sub RunAction(ByVal button As Object)
        If button Is mcbAnalyseFile Or button Is mcbResultsFile Then
            CommandsQA.AnalyseFile()
        ElseIf button Is mcbCreateProject Then
            GenerateProject.StartCreateQAProject()
        Else
            GenerateProject.StartAction()
        End If
        thrRunning = False
        ButtonsEnable()
    End Sub

    Private Shared Sub StopButton_Click(ByVal Ctrl As CommandBarButton, ByRef CancelDefault As Boolean)
        Dim stopper As New Thread(AddressOf CommandsQA.StopAnalysis)
        stopper.Start()
    End Sub

    ''' <summary>
    ''' The normal state: only Stop while an action runs, every other button otherwise.
    ''' </summary>
    Public Shared Sub ButtonsEnable()
        Dim idle As Boolean = Not thrRunning
        OnOffButtons(idle, idle, thrRunning, idle, idle, idle, idle, idle, idle)
    End Sub

    Public Shared Sub OnOffButtons(ByVal analyseFile As Boolean, ByVal resultsFile As Boolean, ByVal stopAnalysis As Boolean, _
                                   ByVal analyseBuild As Boolean, ByVal resultsBuild As Boolean, ByVal generateProject As Boolean, _
                                   ByVal startQA As Boolean, ByVal config As Boolean, ByVal createProject As Boolean)
        mcbAnalyseFile.Enabled = analyseFile
        mcbResultsFile.Enabled = resultsFile
        mcbStopAnalysis.Enabled = stopAnalysis
        mcbAnalyseBuild.Enabled = analyseBuild
        mcbResultsBuild.Enabled = resultsBuild
        mcbGenerateProject.Enabled = generateProject
        mcbStartQA.Enabled = startQA
        mcbConfig.Enabled = config
        mcbCreateProject.Enabled = createProject
    End Sub

End Class
