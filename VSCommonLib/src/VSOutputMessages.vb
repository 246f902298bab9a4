Imports EnvDTE
Imports Microsoft.VisualStudio.Shell
Imports Microsoft.VisualStudio.Shell.Interop

Public Class VSOutputMessages

    ''' <summary>
    ''' One parsed analysis message. It feeds both the Output pane task item and the error list
    ''' entry.
    ''' </summary>
    Private Structure TaskMessage
        Public text As String
        Public priority As vsTaskPriority
        Public subcatg As String
        Public icon As vsTaskIcon
        Public fileName As String
        Public line As Int32
        Public col As Int32
        Public descrip As String
        Public keyword As String
    End Structure

 Public Shared m_objErrorListProvider As Microsoft.VisualStudio.Shell.ErrorListProvider
    Public Shared m_colErrorTasks As List(Of ErrorTask)
  
    ''' <summary>
    ''' Holds the last message parsed in WriteToQAPane with putTskList set. AddKeyWordErrorListItem
    ''' reads this shared value.
    ''' </summary>
    Private Shared tsk As TaskMessage
    Private Shared serviceProvider As Microsoft.VisualStudio.Shell.ServiceProvider

    Public Shared Sub WriteToQAPane(ByVal product As String, ByVal text As String, Optional ByVal putTskList As Boolean = False)

        Dim objOutputWindow As OutputWindow

        Dim objOutputWindowPane As OutputWindowPane
        Dim colWindowPanes As OutputWindowPanes

        Dim objWindow As Window = VsUtills.dteAddin.Windows.Item(Constants.vsWindowKindOutput)
        objOutputWindow = objWindow.Object
        Try

            colWindowPanes = objOutputWindow.OutputWindowPanes

            Try
                ' Item throws when no pane has this name. The catch then creates it, so the first
                ' call for a product adds the pane.
                objOutputWindowPane = colWindowPanes.Item(product)
                colWindowPanes.Item(product).Activate()
            Catch ex As Exception
                objOutputWindowPane = colWindowPanes.Add(product)
            End Try

            objWindow.Activate()
            If putTskList Then

                tsk = SetTaskMessage(text)
                ' Only a message that parsed becomes a task item. Anything else is written
                ' unchanged.
                If (tsk.fileName = "" And tsk.descrip = "" And tsk.text = "") = False Then
                    objOutputWindowPane.OutputTaskItemString(tsk.text, tsk.priority, tsk.subcatg, tsk.icon, tsk.fileName, tsk.line, tsk.descrip, False)
                    ' Counts only lines that went to the task list.
                    CommandsQA.tskNo = CommandsQA.tskNo + 1
                Else
                    objOutputWindowPane.OutputString(text)
                End If

                ' Neither branch above ends the line, so one line break is added here for both.
                colWindowPanes.Item(product).OutputString(vbCrLf)
            Else
                objOutputWindowPane.OutputString(text & vbCrLf)
            End If

        Catch ex As Exception
            LogFile.WriteLog(ex.ToString)

        End Try

    End Sub
    Public Shared Sub FlushErrorListItems(ByVal prod As String)
        Dim objOW As OutputWindow
        Dim objOWP As OutputWindowPane
        Dim objOWPs As OutputWindowPanes
        Try

            If Len(prod) > 0 Then
                objOW = VsUtills.dteAddin.ToolWindows.OutputWindow
                objOWPs = objOW.OutputWindowPanes
                If objOWPs Is Nothing = False Then

                    For Each objOWP In objOWPs
                        ' Only panes named prod followed by " Output" are flushed. Other panes are
                        ' left alone.
                        If objOWP.Name = prod & " Output" Then
                            objOWP.ForceItemsToTaskList()

                        End If
                    Next
                   

                End If
                LogFile.WriteLog("FlushErrorListItems for " & prod)
            Else
                LogFile.WriteLog("No product for FlushErrorListItems")
            End If
        Catch ex As Exception
            LogFile.WriteLog("FlushErrorListItems: " & ex.ToString)
        Finally

        End Try

    End Sub
    Private Shared Function SetTaskMessage(ByVal msg As String) As TaskMessage
        Dim pos As Integer
        Dim posLin As String
        Dim tskMsg As New TaskMessage

        Try
            If msg.Contains("QC") Or msg.Contains("QP") Then

                tskMsg.fileName = ""
                tskMsg.descrip = ""
                tskMsg.text = ""
                Dim colNum As String

                pos = msg.IndexOf("(")
                tskMsg.fileName = msg.Substring(0, pos)
                pos = msg.IndexOf(": ")
                tskMsg.descrip = msg.Substring(pos + 1).Trim
                pos = tskMsg.descrip.IndexOf("Q")
                ' Takes exactly six characters from the first "Q" in descrip. A shorter tail
                ' throws and falls into the catch.
                tskMsg.keyword = tskMsg.descrip.Substring(pos, 6)

                pos = msg.IndexOf("(")
                Dim cmaPos As Integer = msg.IndexOf(",")
                posLin = msg.Substring(pos + 1, cmaPos - pos - 1)
                ' A non-numeric value throws and ends in the catch.
                tskMsg.line = Convert.ToInt32(posLin)
                pos = msg.IndexOf(")")
                colNum = msg.Substring(cmaPos + 1, pos - cmaPos - 1)
                tskMsg.col = colNum
                tskMsg.text = msg
                Dim project As Project = CType(VsUtills.GetActiveVCProject("").Object, Project)
                If tskMsg.descrip.StartsWith("error") Then
                    tskMsg.icon = vsTaskIcon.vsTaskIconCompile
                    tskMsg.priority = vsTaskPriority.vsTaskPriorityHigh
                    tskMsg.subcatg = project.Name & TaskErrorCategory.Error.ToString
                Else
                    tskMsg.icon = vsTaskIcon.vsTaskIconUser
                    tskMsg.priority = vsTaskPriority.vsTaskPriorityMedium
                    tskMsg.subcatg = project.Name & TaskErrorCategory.Warning.ToString
                End If
            Else

            End If
        Catch ex As Exception
            ' Blank fields signal "not a task". WriteToQAPane then writes the raw text as plain
            ' output.
            tskMsg.fileName = ""
            tskMsg.descrip = ""
            tskMsg.text = ""
            tskMsg.keyword = ""
            LogFile.WriteLog(ex.ToString)
        End Try
        Return tskMsg
    End Function
    Public Shared Function LinePutTaskList(ByVal line As String) As Integer
        Dim x As Integer = 0

        Try
            ' Returns the one-based position of the first marker found, tried in the order
            ' warning, error, context. It returns 0 when none is present. For "a.c(1,1): error
            ' QC0001" the result is 11.
            x = InStr(line, "warning Q")
            If x > 0 Then
                Return x
            End If
            x = InStr(line, "error Q")
            If x > 0 Then
                Return x
            End If
            x = InStr(line, "context Q")
            If x > 0 Then
                Return x
            End If
        Catch ex As ArgumentException
            LogFile.WriteLog(ex.ToString)
            Return 0
        End Try
        Return x

    End Function
    Public Shared Sub InitializeErrorListProvider()

        ' Instantiate the List of tasks
        m_colErrorTasks = New List(Of ErrorTask)

        ' Create a new instance of the error list provider
        serviceProvider = New Microsoft.VisualStudio.Shell.ServiceProvider(CType(VsUtills.dteAddin, _
            Microsoft.VisualStudio.OLE.Interop.IServiceProvider))
        m_objErrorListProvider = New ErrorListProvider(serviceProvider)

        ' Set the provider name and initialize the provider GUID
        m_objErrorListProvider.ProviderName = "QA C/C++ Error List Provider"
        ' A new GUID on every call, so each initialization registers a distinct provider.
        m_objErrorListProvider.ProviderGuid = Guid.NewGuid()

        ' Make sure the error list window is visible to the user
        m_objErrorListProvider.Show()
    End Sub


    '   Add error list item for the current task message (keyword and description)
    Private Shared Sub AddKeyWordErrorListItem()

        ' Create new task, text it with comment line text, line number and column number
        ' Also set the category for the entry
        Dim objErrorTask As New ErrorTask

        Try


            objErrorTask.Text = tsk.descrip
            objErrorTask.Line = tsk.line - 1
            objErrorTask.Column = tsk.col - 1
            objErrorTask.Document = tsk.fileName
            objErrorTask.HelpKeyword = tsk.keyword
            objErrorTask.ImageIndex = tsk.icon

            objErrorTask.Priority = TaskPriority.Normal
            objErrorTask.Category = TaskCategory.BuildCompile
            objErrorTask.ErrorCategory = If(tsk.subcatg.EndsWith(TaskErrorCategory.Error.ToString), TaskErrorCategory.Error, TaskErrorCategory.Warning)

            ' Connect task to hierarchy item to enable support for error-task
            ' navigation to file and line number.  The "GetProjectOfUniqueName" method
            ' can be used to get a reference to the IVsHierarchy object by calling
            ' the method and passing in the project's UniqueName property
            ' (DTE object property).
            Dim objProjectHierarchy As Microsoft.VisualStudio.Shell.Interop.IVsHierarchy
            objProjectHierarchy = Nothing
            Dim dsolution As Microsoft.VisualStudio.Shell.Interop.IVsSolution = Nothing
            ' Without a service provider the hierarchy stays Nothing, and the task has no project
            ' to navigate in.
            If serviceProvider Is Nothing = False Then
                dsolution = CType(serviceProvider.GetService( _
                   GetType(Microsoft.VisualStudio.Shell.Interop.IVsSolution)), _
                   Microsoft.VisualStudio.Shell.Interop.IVsSolution)

                Dim project As Project = CType(VsUtills.GetActiveVCProject("").Object, Project)
                ' A failing HRESULT becomes an exception. The catch then logs it, and this task is
                ' added nowhere.
                Microsoft.VisualStudio.ErrorHandler.ThrowOnFailure(dsolution.GetProjectOfUniqueName(project.UniqueName, objProjectHierarchy))
            End If
            objErrorTask.HierarchyItem = objProjectHierarchy

            ' Register a delegate to handle user navigation
            AddHandler objErrorTask.Navigate, AddressOf ErrorTaskNavigate

            ' Add this to a collection of tasks that we can easily remove individually
            m_colErrorTasks.Add(objErrorTask)

            ' Add the task temporarily
            m_objErrorListProvider.Tasks.Add(objErrorTask)
        Catch ex As Exception

            LogFile.WriteLog("AddKeyWordErrorListItem:" & ex.ToString)
        End Try
    End Sub

    '   User has clicked on a specific task, so attempt to navigate to the relevant spot in the editor window
    Private Shared Sub ErrorTaskNavigate(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim Errortask As ErrorTask
        Try
            Errortask = CType(sender, ErrorTask)

            ' Tell the ErrorTask to navigate to the relevant line in the code
            Errortask.Line = Errortask.Line + 1
            ' Line was raised by one just above and is lowered right after. The stored value stays
            ' as AddKeyWordErrorListItem set it, so repeated clicks do not drift.
            Dim blnSuccess As Boolean = m_objErrorListProvider.Navigate(Errortask, New Guid(Constants.vsViewKindCode))
            Errortask.Line = Errortask.Line - 1
            If Not blnSuccess Then

                LogFile.WriteLog("Error navigating to " & Errortask.Text)
            End If
        Catch ex As Exception

            LogFile.WriteLog("ErrorTaskNavigate: " & ex.ToString)

        End Try
    End Sub
    Public Shared Sub RemoveOutputWindow(ByVal prod As String)
        Dim objOW As OutputWindow
        Dim objOWP As OutputWindowPane
        Dim objOWPs As OutputWindowPanes

        Try

            If Len(VsUtills.ProductName) > 0 Then
                objOW = VsUtills.dteAddin.ToolWindows.OutputWindow
                objOWPs = objOW.OutputWindowPanes
                If objOWPs Is Nothing = False Then

                    For Each objOWP In objOWPs
                        If objOWP.Name = prod & " Output" Then
                            ' Empties the matching pane but keeps it in the Output window.
                            objOWP.Clear()

                        End If
                    Next

                End If
                LogFile.WriteLog("ClearOutputWindow for " & prod)
            Else
                LogFile.WriteLog("No product for ClearOutputWindow")
            End If
        Catch ex As Exception
            LogFile.WriteLog("ClearOutputWindow: " & ex.ToString)
        Finally

        End Try
    End Sub
    '   Remove all comparison tool error list items
    Public Shared Sub CleanErrorList()


        Try
            LogFile.WriteLog("CleanErrorList")

            If Not (m_colErrorTasks Is Nothing) Then

                ' Loop all ErrorTask objects and remove them
                Dim objErrorTask As ErrorTask
                ' Runs backwards because RemoveTask removes from m_colErrorTasks. A forward loop
                ' would skip the item after each removal.
                For i As Integer = m_colErrorTasks.Count - 1 To 0 Step -1
                    objErrorTask = m_colErrorTasks.Item(i)
                    ' Remove the tasks
                    RemoveTask(objErrorTask)
                Next
            End If
        Catch ex As Exception

            LogFile.WriteLog("CleanErrorList: " & ex.ToString)
        Finally

        End Try
    End Sub

    '   Remove specific task
    Private Shared Sub RemoveTask(ByVal objErrorTask As ErrorTask)

        Try
            ' Temporarily pause refresh of the error list
            m_objErrorListProvider.SuspendRefresh()
            ' Remove the task from the provider, remove the delegate 
            ' registration and then remove this from our own collection of 
            ' tasks
            RemoveHandler objErrorTask.Navigate, AddressOf ErrorTaskNavigate
            ' The task leaves both the private list and the provider. Otherwise CleanErrorList
            ' would meet it again.
            m_colErrorTasks.Remove(objErrorTask)

            m_objErrorListProvider.Tasks.Remove(objErrorTask)

        Catch ex As Exception

            LogFile.WriteLog("RemoveTask: " & ex.ToString)
        Finally

            ' Runs even when a removal fails, so every SuspendRefresh is matched.
            m_objErrorListProvider.ResumeRefresh()
        End Try

    End Sub
    Private WithEvents m_objSolutionEvents As SolutionEvents
    Private Sub m_objSolutionEvents_ProjectRemoved(ByVal objProject As EnvDTE.Project)
        Dim objErrorTask As ErrorTask
        Dim objValue As Object = Nothing
        Dim objProjectFromError As Project
        Try

            ' Remove any tasks associated with the project from the error list
            If Not (m_colErrorTasks Is Nothing) Then

                ' Loop all ErrorTask objects and compare any associated project object
                ' with the project object for the project being removed 
                For i As Integer = m_colErrorTasks.Count - 1 To 0 Step -1
                    ' Runs backwards for the same reason as CleanErrorList, since RemoveTask
                    ' shrinks the list.
                    objErrorTask = m_colErrorTasks.Item(i)
                    ' Get the project object
                    Microsoft.VisualStudio.ErrorHandler.ThrowOnFailure( _
                        objErrorTask.HierarchyItem.GetProperty( _
                        VSITEMID.VSITEMID_ROOT, __VSHPROPID.VSHPROPID_ExtObject, _
                        objValue))

                    If TypeOf objValue Is EnvDTE.Project Then
                        objProjectFromError = objValue
                        ' Projects are matched by UniqueName, not by object identity.
                        If objProjectFromError.UniqueName = objProject.UniqueName Then
                            ' Remove the task
                            RemoveTask(objErrorTask)
                        End If
                    End If
                Next
            End If

        Catch ex As Exception

            LogFile.WriteLog("m_objSolutionEvents_ProjectRemoved: " & ex.ToString)
        Finally

        End Try
    End Sub


End Class
