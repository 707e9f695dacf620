' Stand-in for the Windows Task Scheduler 2.0 (taskschd.dll): these machines have none. Only the
' members that SSUtilsTaskScheduler calls. RegisterTaskDefinition writes each task as a text file of
' Key=Value lines, <folder>/<task folder path>/<task name>.txt, where <folder> is TASKSCHEDULER_DIR
' or else $HOME/.local/share/TaskScheduler. The password is never written. The TaskScheduler class
' and every object that the stand-ins hand out are COM wrappers (see ComStandIns.vb) so that
' Marshal.ReleaseComObject accepts them.
Imports System.IO
Imports System.Runtime.CompilerServices
Imports System.Runtime.InteropServices

Namespace TaskScheduler
    Public Enum _TASK_ACTION_TYPE
        TASK_ACTION_EXEC = 0
    End Enum

    Public Enum _TASK_LOGON_TYPE
        TASK_LOGON_PASSWORD = 1
        TASK_LOGON_INTERACTIVE_TOKEN_OR_PASSWORD = 6
    End Enum

    Public Enum _TASK_TRIGGER_TYPE2
        TASK_TRIGGER_DAILY = 2
    End Enum

    Public Enum _TASK_INSTANCES_POLICY
        TASK_INSTANCES_IGNORE_NEW = 2
    End Enum

    Public Enum _TASK_CREATION
        TASK_CREATE_OR_UPDATE = 6
    End Enum

    <ComImport, Guid("2FABA4C7-4DA9-4013-9697-20CC3FD40F85")>
    Public Interface ITaskService
        Sub Connect()
        Function NewTask(flags As UInteger) As ITaskDefinition
        Function GetFolder(Path As String) As ITaskFolder
    End Interface

    <ComImport, Guid("2FABA4C7-4DA9-4013-9697-20CC3FD40F85"), CoClass(GetType(TaskSchedulerClass))>
    Public Interface TaskScheduler
        Inherits ITaskService
    End Interface

    <ComImport, Guid("8CFAC062-A080-4C15-9A88-AA7C2AF80DFC")>
    Public Interface ITaskFolder
        Sub RegisterTaskDefinition(Path As String, pDefinition As ITaskDefinition, flags As Integer, UserId As Object, password As Object, LogonType As _TASK_LOGON_TYPE, sddl As Object)
    End Interface

    <ComImport, Guid("F5BC8FC5-536D-4F77-B852-FBC1356FDEB6")>
    Public Interface ITaskDefinition
        ReadOnly Property RegistrationInfo As IRegistrationInfo
        ReadOnly Property Triggers As ITriggerCollection
        ReadOnly Property Settings As ITaskSettings
        ReadOnly Property Principal As IPrincipal
        ReadOnly Property Actions As IActionCollection
    End Interface

    <ComImport, Guid("416D8B73-CB41-4EA1-805C-9BE9A5AC4A74")>
    Public Interface IRegistrationInfo
        Property Description As String
    End Interface

    <ComImport, Guid("8FD4711D-2D02-4C8C-87E3-EFF699DE127E")>
    Public Interface ITaskSettings
        Property MultipleInstances As _TASK_INSTANCES_POLICY
        Property Hidden As Boolean
    End Interface

    <ComImport, Guid("D98D51E5-C9B4-496A-A9C1-18980261CF0F")>
    Public Interface IPrincipal
        Property LogonType As _TASK_LOGON_TYPE
    End Interface

    <ComImport, Guid("85DF5081-1B24-4F32-878A-D9D14DF4CB77")>
    Public Interface ITriggerCollection
        Function Create(Type As _TASK_TRIGGER_TYPE2) As ITrigger
    End Interface

    <ComImport, Guid("09941815-EA89-4B5B-89E0-2A773801FAC3")>
    Public Interface ITrigger
        Property StartBoundary As String
    End Interface

    <ComImport, Guid("126C5CD8-B288-41D5-8DBF-E491446ADC5C")>
    Public Interface IDailyTrigger
        Inherits ITrigger
        Property DaysInterval As Short
    End Interface

    <ComImport, Guid("02820E19-7B98-4ED2-B2E8-FDCCCEFF619B")>
    Public Interface IActionCollection
        Function Create(Type As _TASK_ACTION_TYPE) As IAction
    End Interface

    <ComImport, Guid("BAE54997-48B1-4CBE-9965-D6BE263EBEA4")>
    Public Interface IAction
    End Interface

    <ComImport, Guid("4C3D624D-FD6B-49A3-B9B7-09CB3CD3F047")>
    Public Interface IExecAction
        Inherits IAction
        Property Path As String
        Property Arguments As String
        Property WorkingDirectory As String
    End Interface

    <ComImport, Guid("0F87369F-A4E5-4CFC-BD3E-73E6154572DD"), ClassInterface(ClassInterfaceType.None)>
    Public Class TaskSchedulerClass
        Implements TaskScheduler
        <MethodImpl(MethodImplOptions.InternalCall, MethodCodeType:=MethodCodeType.Runtime)>
        Public Overridable Sub Connect() Implements ITaskService.Connect
        End Sub
        <MethodImpl(MethodImplOptions.InternalCall, MethodCodeType:=MethodCodeType.Runtime)>
        Public Overridable Function NewTask(flags As UInteger) As ITaskDefinition Implements ITaskService.NewTask
        End Function
        <MethodImpl(MethodImplOptions.InternalCall, MethodCodeType:=MethodCodeType.Runtime)>
        Public Overridable Function GetFolder(Path As String) As ITaskFolder Implements ITaskService.GetFolder
        End Function
    End Class

    <ComVisible(True), ClassInterface(ClassInterfaceType.None)>
    Friend Class TaskServiceImpl
        Implements TaskScheduler
        ''' <summary>
        ''' Does nothing and takes no server, user, domain or password, so it never fails, unlike
        ''' the real Connect, which connects to the Task Scheduler service.
        ''' </summary>
        Public Sub Connect() Implements ITaskService.Connect
        End Sub
        ''' <summary>
        ''' Flags are ignored here; the real NewTask requires them to be 0.
        ''' </summary>
        Public Function NewTask(flags As UInteger) As ITaskDefinition Implements ITaskService.NewTask
            Return ComStandIns.Wrap(New TaskDefinitionImpl)
        End Function
        Public Function GetFolder(Path As String) As ITaskFolder Implements ITaskService.GetFolder
            ' Any path gives a folder here, while the real GetFolder fails for a folder that does
            ' not exist.
            Return ComStandIns.Wrap(New TaskFolderImpl With {.sPath = Path})
        End Function
    End Class

    <ComVisible(True), ClassInterface(ClassInterfaceType.None)>
    Friend Class TaskFolderImpl
        Implements ITaskFolder
        Public sPath As String
        ''' <summary>
        ''' Flags, password and sddl are ignored and nothing is validated, so an existing file is
        ''' always overwritten; the real call checks the definition and, for TASK_LOGON_PASSWORD,
        ''' the account and password, and hands back the registered task, which this Sub does not.
        ''' </summary>
        Public Sub RegisterTaskDefinition(Path As String, pDefinition As ITaskDefinition, flags As Integer, UserId As Object, password As Object, LogonType As _TASK_LOGON_TYPE, sddl As Object) Implements ITaskFolder.RegisterTaskDefinition
            Dim d As TaskDefinitionImpl = ComStandIns.Unwrap(pDefinition)
            Dim t As DailyTriggerImpl = d.Trigger
            Dim a As ExecActionImpl = d.Action
            Dim sDir As String = Environment.GetEnvironmentVariable("TASKSCHEDULER_DIR")
            If String.IsNullOrEmpty(sDir) Then sDir = IO.Path.Combine(Environment.GetEnvironmentVariable("HOME"), ".local/share/TaskScheduler")
            sDir = IO.Path.Combine(sDir, sPath.Trim("\"c).Replace("\"c, "/"c))
            Directory.CreateDirectory(sDir)
            File.WriteAllLines(IO.Path.Combine(sDir, Path & ".txt"), {
                "Name=" & Path,
                "Description=" & d.Description,
                "LogonType=" & LogonType.ToString,
                "PrincipalLogonType=" & d.LogonType.ToString,
                "Hidden=" & d.Hidden,
                "MultipleInstances=" & d.MultipleInstances.ToString,
                "TriggerType=" & t.TriggerType.ToString,
                "StartBoundary=" & t.StartBoundary,
                "DaysInterval=" & t.DaysInterval,
                "ActionPath=" & a.Path,
                "Arguments=" & a.Arguments,
                "WorkingDirectory=" & a.WorkingDirectory,
                "User=" & CStr(UserId)})
        End Sub
    End Class

    ''' <summary>The task definition with its settings, registration info, principal and collections
    ''' in one object; each collection holds one item.</summary>
    <ComVisible(True), ClassInterface(ClassInterfaceType.None)>
    Friend Class TaskDefinitionImpl
        Implements ITaskDefinition, IRegistrationInfo, ITaskSettings, IPrincipal, ITriggerCollection, IActionCollection
        Public Trigger As DailyTriggerImpl
        Public Action As ExecActionImpl
        Public ReadOnly Property RegistrationInfo As IRegistrationInfo Implements ITaskDefinition.RegistrationInfo
            Get
                Return ComStandIns.Wrap(Me)
            End Get
        End Property
        Public ReadOnly Property Triggers As ITriggerCollection Implements ITaskDefinition.Triggers
            Get
                Return ComStandIns.Wrap(Me)
            End Get
        End Property
        Public ReadOnly Property Settings As ITaskSettings Implements ITaskDefinition.Settings
            Get
                Return ComStandIns.Wrap(Me)
            End Get
        End Property
        Public ReadOnly Property Principal As IPrincipal Implements ITaskDefinition.Principal
            Get
                Return ComStandIns.Wrap(Me)
            End Get
        End Property
        Public ReadOnly Property Actions As IActionCollection Implements ITaskDefinition.Actions
            Get
                Return ComStandIns.Wrap(Me)
            End Get
        End Property
        Public Property Description As String Implements IRegistrationInfo.Description
        Public Property MultipleInstances As _TASK_INSTANCES_POLICY Implements ITaskSettings.MultipleInstances
        Public Property Hidden As Boolean Implements ITaskSettings.Hidden
        Public Property LogonType As _TASK_LOGON_TYPE Implements IPrincipal.LogonType
        ''' <summary>
        ''' Every trigger type gives a daily trigger here, and each call replaces the one before,
        ''' whereas the real collection adds a new trigger of the type asked for.
        ''' </summary>
        Public Function CreateTrigger(Type As _TASK_TRIGGER_TYPE2) As ITrigger Implements ITriggerCollection.Create
            Trigger = New DailyTriggerImpl With {.TriggerType = Type}
            Return ComStandIns.Wrap(Trigger)
        End Function
        ''' <summary>
        ''' The type is ignored and each call replaces the previous action, while the real
        ''' collection keeps every action it creates.
        ''' </summary>
        Public Function CreateAction(Type As _TASK_ACTION_TYPE) As IAction Implements IActionCollection.Create
            Action = New ExecActionImpl
            Return ComStandIns.Wrap(Action)
        End Function
    End Class

    <ComVisible(True), ClassInterface(ClassInterfaceType.None)>
    Friend Class DailyTriggerImpl
        Implements IDailyTrigger
        Public TriggerType As _TASK_TRIGGER_TYPE2
        Public Property StartBoundary As String Implements ITrigger.StartBoundary
        Public Property DaysInterval As Short Implements IDailyTrigger.DaysInterval
    End Class

    <ComVisible(True), ClassInterface(ClassInterfaceType.None)>
    Friend Class ExecActionImpl
        Implements IExecAction
        Public Property Path As String Implements IExecAction.Path
        Public Property Arguments As String Implements IExecAction.Arguments
        Public Property WorkingDirectory As String Implements IExecAction.WorkingDirectory
    End Class
End Namespace
