''' <summary>
''' Creates or updates a Windows Task Scheduler task through the TaskScheduler COM interop. It
''' connects to the local service, builds a task definition with settings, a principal, one trigger
''' and one action, and registers it in a folder under a local account. It returns 0 on success, or
''' the VB error number after showing and logging the error. Each COM object it obtains is released
''' in the Finally block, followed by a forced collection, whether or not registration succeeded.
''' </summary>
Public Module SSUtilsTaskScheduler
    '*************************************************************************************
    '** Function: TaskSchedulerCreate
    '** Desc:This procedure will create a procedure on the machine specified.
    '** Date Created:	04/08/2003
    '*************************************************************************************
    Public Function TaskSchedulerCreate(ByVal sUsername As String, _
                                        ByVal sPassword As String, _
                                        ByVal sMachineName As String, _
                                        ByVal sTaskName As String, _
                                        ByVal sTaskDescription As String, _
                                        ByVal dtStartTime As DateTime, _
                                        ByVal sFullAppPath As String, _
                                        ByVal sWorkingDir As String, _
                                        Optional ByVal sArgs As String = "", _
                                        Optional ByVal nInterval As Short = 1, _
                                        Optional ByVal sFolderTS As String = "\", _
                                        Optional ByVal bHidden As Boolean = True, _
                                        Optional ByVal enumTaskAction As TaskScheduler._TASK_ACTION_TYPE = TaskScheduler._TASK_ACTION_TYPE.TASK_ACTION_EXEC, _
                                        Optional ByVal enumLogonType As TaskScheduler._TASK_LOGON_TYPE = TaskScheduler._TASK_LOGON_TYPE.TASK_LOGON_PASSWORD, _
                                        Optional ByVal enumHowOften As TaskScheduler._TASK_TRIGGER_TYPE2 = TaskScheduler._TASK_TRIGGER_TYPE2.TASK_TRIGGER_DAILY, _
                                        Optional ByVal enumInstancePolicy As TaskScheduler._TASK_INSTANCES_POLICY = TaskScheduler._TASK_INSTANCES_POLICY.TASK_INSTANCES_IGNORE_NEW, _
                                        Optional ByVal enumTaskCreation As TaskScheduler._TASK_CREATION = TaskScheduler._TASK_CREATION.TASK_CREATE_OR_UPDATE, _
                                        Optional ByVal enumLogonTypeForRegistration As TaskScheduler._TASK_LOGON_TYPE = TaskScheduler._TASK_LOGON_TYPE.TASK_LOGON_INTERACTIVE_TOKEN_OR_PASSWORD, _
                                        Optional ByVal bShowMsg As Boolean = True, _
                                        Optional ByVal bLogFileWrite As Boolean = False, _
                                        Optional ByVal bOutputConsole As Boolean = False) As Long

        Dim rfParent As TaskScheduler.ITaskFolder = Nothing
        Dim objTaskTrigger As TaskScheduler.IDailyTrigger = Nothing
        Dim objActionTask As TaskScheduler.IExecAction = Nothing
        Dim objTask As TaskScheduler.ITaskDefinition = Nothing
        Dim service As TaskScheduler.ITaskService = Nothing
        ' 0 means the task was registered; any other value is Err.Number from the caught
        ' exception.
        Dim lngErr As Long = 0
        ' Declared outside the Try so the error message can show it; it is still "" if the failure
        ' comes before it is built.
        Dim sStartTime As String = ""

        'tack on the quotes
        sFullAppPath = """" + sFullAppPath + """"

        ' The application path is already wrapped in quotes at this point, so a path containing
        ' spaces stays a single program path.
        Try

            'Connect to the Windows Task Schedule
            service = New TaskScheduler.TaskScheduler()
            ' Connect with no arguments targets the local machine as the current user;
            ' sMachineName is used only in the error text.
            service.Connect()

            'Create Tasks.
            objTask = service.NewTask(0)


            'Set the task security options.
            With objTask.Settings
                ' MultipleInstances decides what happens when the task fires while an instance is
                ' still running; the default ignores the new start.
                .MultipleInstances = enumInstancePolicy
            End With

            ' Set the task description.
            objTask.RegistrationInfo.Description = sTaskDescription

            ' Set task action type (login method)
            objTask.Principal.LogonType = enumLogonType

            ' Set task Hidden option on or off
            objTask.Settings.Hidden = bHidden

            ' Add a daily trigger for the task.
            objTaskTrigger = objTask.Triggers.Create(enumHowOften)

            ' Set the task start time.
            sStartTime = dtStartTime.ToString("yyyy-MM-ddTHH:mm:ss") & _
                Now().ToString("zzz")
            ' The start boundary is local time plus the current UTC offset, shaped like
            ' "yyyy-MM-ddTHH:mm:ss-05:00", and the offset comes from Now rather than from
            ' dtStartTime. The trigger is held as IDailyTrigger, so a trigger type whose object
            ' lacks that interface fails when it is created and lands in the Catch.
            objTaskTrigger.StartBoundary = sStartTime

            ' Set the task interval.
            objTaskTrigger.DaysInterval = nInterval

            ' Define the action.
            objActionTask = objTask.Actions.Create(enumTaskAction)

            ' Set the task path (full app path)
            objActionTask.Path = sFullAppPath

            ' Set the task arguments.
            objActionTask.Arguments = sArgs

            ' Set the working directory.
            objActionTask.WorkingDirectory = sWorkingDir

            ' Register the task
            rfParent = service.GetFolder(sFolderTS)
            ' Registers the task under the local account "<machine name>\<sUsername>" with
            ' sPassword; by default TASK_CREATE_OR_UPDATE updates an existing task of the same
            ' name, and Missing.Value fills the optional security-descriptor argument.
            rfParent.RegisterTaskDefinition(sTaskName, objTask, enumTaskCreation, _
                                            System.Environment.MachineName + _
                                            "\" + sUsername, sPassword, _
                                            enumLogonTypeForRegistration, Reflection.Missing.Value)

        Catch ex As Exception
            ' The message masks the password.
            SSUtils.ShowErrorEx(ex, "An error occurred creating the following task:" + vbCrLf + vbCrLf + _
                 "User Name:" + vbTab + sUsername + vbCrLf + _
                 "Password:" + vbTab + "********" + vbCrLf + _
                 "Machine Name:" + vbTab + sMachineName + vbCrLf + _
                 "Start Time:" + vbTab + sStartTime + vbCrLf + _
                 "Task Name:" + vbTab + sTaskName + vbCrLf + _
                 "Task Desc:" + vbTab + sTaskDescription, _
                 bShowMsg, bLogFileWrite, bOutputConsole)
            ' Err.Number is set from the caught exception and becomes the non-zero value returned.
            lngErr = Err.Number
            SSUtils.LogFileWrite("An error occurred creating a Task Scheduler task.", True, True, True, True, "", True, False)
        Finally
            If rfParent IsNot Nothing Then
                ' ReleaseComObject returns the remaining reference count, so looping down to zero
                ' drops every wrapper reference, and DoEvents keeps the form responsive meanwhile.
                ' The same pattern repeats for each object and ends with the service.
                While System.Runtime.InteropServices.Marshal.ReleaseComObject(rfParent) <> 0
                    System.Windows.Forms.Application.DoEvents()
                End While
            End If
            rfParent = Nothing

            If objTaskTrigger IsNot Nothing Then
                While System.Runtime.InteropServices.Marshal.ReleaseComObject(objTaskTrigger) <> 0
                    System.Windows.Forms.Application.DoEvents()
                End While
            End If
            objTaskTrigger = Nothing

            If objActionTask IsNot Nothing Then
                While System.Runtime.InteropServices.Marshal.ReleaseComObject(objActionTask) <> 0
                    System.Windows.Forms.Application.DoEvents()
                End While
            End If
            objActionTask = Nothing

            If objTask IsNot Nothing Then
                While System.Runtime.InteropServices.Marshal.ReleaseComObject(objTask) <> 0
                    System.Windows.Forms.Application.DoEvents()
                End While
            End If
            objTask = Nothing

            If service IsNot Nothing Then
                While System.Runtime.InteropServices.Marshal.ReleaseComObject(service) <> 0
                    System.Windows.Forms.Application.DoEvents()
                End While
            End If
            service = Nothing

            ' Collecting and then waiting for finalizers lets any remaining COM wrappers be
            ' finalized before the function returns.
            GC.Collect()
            GC.WaitForPendingFinalizers()
        End Try

        Return lngErr
    End Function

End Module
