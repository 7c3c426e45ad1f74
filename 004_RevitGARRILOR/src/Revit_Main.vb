#Region "using statements"

Imports System
Imports System.Windows.Forms
Imports Autodesk.Revit
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.UI.Selection

#End Region

''' <summary>
''' Revit command that does no model work itself: it refreshes a separate add-in assembly, loads it
''' and hands the call to the MultiTag tool in Light3 mode. TransactionMode.Manual means Revit opens
''' no transaction around the command, so the loaded tool must start and commit any transactions it
''' needs.
''' </summary>
<Transaction(TransactionMode.Manual)>
<Regeneration(RegenerationOption.Manual)>
<Journaling(JournalingMode.UsingCommandData)>
Public Class UpdateMultiTagLight3
    Implements IExternalCommand
    ''' <summary>
    ''' The result comes entirely from the tool's own Execute, which is reached by reflection. The
    ''' Revit message argument is not passed on here, so it reaches Revit unchanged from what was
    ''' passed in.
    ''' </summary>
    Public Function Execute(ByVal revit As ExternalCommandData, ByRef message As String, ByVal elements As ElementSet) As Result Implements IExternalCommand.Execute
        ' The inquiry value is read before anything is downloaded or loaded, and it alone decides
        ' whether the tool runs.
        Dim Inquiry As Integer = FileRoutines.GetInquiry
        ' When the value is 3 the branch is empty and the function ends without a Return
        ' statement. VB then returns the default, zero-valued member of Result, and no file check,
        ' load or tool call happens.
        If Inquiry = 3 Then
        Else
#Region "Declarations"
            ' This must be the exact namespace-qualified type name inside the loaded assembly,
            ' matching case. If it does not match, CreateInstance returns Nothing and the GetType
            ' call on the invoke line throws a NullReferenceException.
            Dim namespaceAndClass As String = "Revit.GARRILOR.MultiTag"
            ' The mode string rides in the second argument slot, where a Revit command would take
            ' its message. The same MultiTag class serves four commands in this file, and this
            ' string is the only thing that tells them apart: Light3, LightTypeSwitch,
            ' LightCktSwitch and LightType.
            Dim toolMode As String = "Light3"
            ' The target DLL is found beside this bridge assembly by swapping the file-name
            ' suffix. For example, a bridge at ...\Tools2017Bridge.dll yields
            ' ...\Tools2017AddIns.dll. If the bridge's file name lacks "2017Bridge.dll", Replace
            ' changes nothing and the bridge would load itself.
            Dim revitAssembly As String =
                                    GetType(UpdateMultiTagLight3).Assembly.Location.Replace("2017Bridge.dll",
                                    "2017AddIns.dll")
            Dim networkDllPath As String
            ' The local variable shares its type's name. From here on, "CommonRoutines." refers to
            ' this instance.
            Dim CommonRoutines As New CommonRoutines
            ' Only the bare file name is given; the network folder that holds it is resolved
            ' inside GetNetworkPathForDll.
            networkDllPath = CommonRoutines.GetNetworkPathForDll("2017AddIns.dll")
            ' The file update runs before LoadFrom, so any change it makes to the local file is in
            ' place when the file is loaded. Once loaded, the .NET runtime holds the file open and
            ' cannot unload it for the rest of the session.
            FileRoutines.GetFileUpdates(revitAssembly, networkDllPath)
            ' Calling LoadFrom again on the same path returns the assembly already loaded in the
            ' session. Each later command therefore runs the copy that was present on the first
            ' load.
            Dim hDll As System.Reflection.Assembly = System.Reflection.Assembly.LoadFrom(revitAssembly)
            ' A fresh tool object is made on every run, so no instance state carries over between
            ' runs. The type needs a public parameterless constructor.
            Dim hInstance As Object = hDll.CreateInstance(namespaceAndClass)
            ' Positions must match the tool's Execute parameters: command data, then mode string,
            ' then element set.
            Dim args As Object() = {revit, toolMode, elements}
            ' The call is late-bound by name. Its Object return is converted implicitly to Result.
            ' An exception thrown inside the tool arrives wrapped in a TargetInvocationException
            ' and is not caught here.
            Dim toolResult As Result = hInstance.[GetType]().InvokeMember("Execute", System.Reflection.BindingFlags.InvokeMethod, Nothing, hInstance, args)
#End Region
            ' Whatever status the tool reports, such as success, failure or cancel, is what Revit
            ' sees for this command.
            Return toolResult
        End If
    End Function
End Class
''' <summary>
''' Same forwarding path as the Light3 command, to the same MultiTag class; only the mode string
''' differs.
''' </summary>
<Transaction(TransactionMode.Manual)>
<Regeneration(RegenerationOption.Manual)>
<Journaling(JournalingMode.UsingCommandData)>
Public Class UpdateMultiTagLightTypeSwitch
    Implements IExternalCommand
    Public Function Execute(ByVal revit As ExternalCommandData, ByRef message As String, ByVal elements As ElementSet) As Result Implements IExternalCommand.Execute
        Dim Inquiry As Integer = FileRoutines.GetInquiry
        If Inquiry = 3 Then
        Else
#Region "Declarations"
            Dim namespaceAndClass As String = "Revit.GARRILOR.MultiTag"
            ' The mode selects the type-switch behaviour inside the shared MultiTag class.
            Dim toolMode As String = "LightTypeSwitch"
            Dim revitAssembly As String =
                                    GetType(UpdateMultiTagLightTypeSwitch).Assembly.Location.Replace("2017Bridge.dll",
                                    "2017AddIns.dll")
            Dim networkDllPath As String
            Dim CommonRoutines As New CommonRoutines
            networkDllPath = CommonRoutines.GetNetworkPathForDll("2017AddIns.dll")
            ' As in every command here, the local file is brought up to date before it is loaded,
            ' not after.
            FileRoutines.GetFileUpdates(revitAssembly, networkDllPath)
            Dim hDll As System.Reflection.Assembly = System.Reflection.Assembly.LoadFrom(revitAssembly)
            Dim hInstance As Object = hDll.CreateInstance(namespaceAndClass)
            Dim args As Object() = {revit, toolMode, elements}
            Dim toolResult As Result = hInstance.[GetType]().InvokeMember("Execute", System.Reflection.BindingFlags.InvokeMethod, Nothing, hInstance, args)
#End Region
            Return toolResult
        End If
    End Function
End Class
''' <summary>
''' Third MultiTag entry point. It differs from its siblings only in the mode it passes.
''' </summary>
<Transaction(TransactionMode.Manual)>
<Regeneration(RegenerationOption.Manual)>
<Journaling(JournalingMode.UsingCommandData)>
Public Class UpdateMultiTagLightCktSwitch
    Implements IExternalCommand
    Public Function Execute(ByVal revit As ExternalCommandData, ByRef message As String, ByVal elements As ElementSet) As Result Implements IExternalCommand.Execute
        Dim Inquiry As Integer = FileRoutines.GetInquiry
        If Inquiry = 3 Then
        Else
#Region "Declarations"
            Dim namespaceAndClass As String = "Revit.GARRILOR.MultiTag"
            ' Value read by the MultiTag class to pick its circuit-switch behaviour.
            Dim toolMode As String = "LightCktSwitch"
            Dim revitAssembly As String =
                                    GetType(UpdateMultiTagLightCktSwitch).Assembly.Location.Replace("2017Bridge.dll",
                                    "2017AddIns.dll")
            Dim networkDllPath As String
            Dim CommonRoutines As New CommonRoutines
            networkDllPath = CommonRoutines.GetNetworkPathForDll("2017AddIns.dll")
            FileRoutines.GetFileUpdates(revitAssembly, networkDllPath)
            Dim hDll As System.Reflection.Assembly = System.Reflection.Assembly.LoadFrom(revitAssembly)
            Dim hInstance As Object = hDll.CreateInstance(namespaceAndClass)
            Dim args As Object() = {revit, toolMode, elements}
            Dim toolResult As Result = hInstance.[GetType]().InvokeMember("Execute", System.Reflection.BindingFlags.InvokeMethod, Nothing, hInstance, args)
#End Region
            Return toolResult
        End If
    End Function
End Class
''' <summary>
''' Fourth MultiTag entry point, following the same load-and-invoke sequence.
''' </summary>
<Transaction(TransactionMode.Manual)>
<Regeneration(RegenerationOption.Manual)>
<Journaling(JournalingMode.UsingCommandData)>
Public Class UpdateMultiTagLightType
    Implements IExternalCommand
    Public Function Execute(ByVal revit As ExternalCommandData, ByRef message As String, ByVal elements As ElementSet) As Result Implements IExternalCommand.Execute
        Dim Inquiry As Integer = FileRoutines.GetInquiry
        If Inquiry = 3 Then
        Else
#Region "Declarations"
            Dim namespaceAndClass As String = "Revit.GARRILOR.MultiTag"
            ' Mode string for the plain light-type variant of the shared MultiTag tool.
            Dim toolMode As String = "LightType"
            Dim revitAssembly As String =
                                    GetType(UpdateMultiTagLightType).Assembly.Location.Replace("2017Bridge.dll",
                                    "2017AddIns.dll")
            Dim networkDllPath As String
            Dim CommonRoutines As New CommonRoutines
            networkDllPath = CommonRoutines.GetNetworkPathForDll("2017AddIns.dll")
            FileRoutines.GetFileUpdates(revitAssembly, networkDllPath)
            Dim hDll As System.Reflection.Assembly = System.Reflection.Assembly.LoadFrom(revitAssembly)
            Dim hInstance As Object = hDll.CreateInstance(namespaceAndClass)
            Dim args As Object() = {revit, toolMode, elements}
            Dim toolResult As Result = hInstance.[GetType]().InvokeMember("Execute", System.Reflection.BindingFlags.InvokeMethod, Nothing, hInstance, args)
#End Region
            Return toolResult
        End If
    End Function
End Class
''' <summary>
''' Entry point for the Create3DViews tool. Five commands in this file target that class and differ
''' only by the mode they send.
''' </summary>
<Transaction(TransactionMode.Manual)>
<Regeneration(RegenerationOption.Manual)>
<Journaling(JournalingMode.UsingCommandData)>
Public Class UpdateCreate3DViews
    Implements IExternalCommand
    Public Function Execute(ByVal revit As ExternalCommandData, ByRef message As String, ByVal elements As ElementSet) As Result Implements IExternalCommand.Execute
        Dim Inquiry As Integer = FileRoutines.GetInquiry
        If Inquiry = 3 Then
        Else
#Region "Declarations"
            Dim namespaceAndClass As String = "Revit.GARRILOR.Create3DViews"
            ' An empty mode is sent here, unlike the named modes LevelOnly, DrawBox, SelectedItems
            ' and Ceiling used by the other four commands. The tool receives a zero-length string,
            ' not Nothing.
            Dim toolMode As String = ""
            Dim revitAssembly As String =
                                    GetType(UpdateCreate3DViews).Assembly.Location.Replace("2017Bridge.dll",
                                    "2017AddIns.dll")
            Dim networkDllPath As String
            Dim CommonRoutines As New CommonRoutines
            networkDllPath = CommonRoutines.GetNetworkPathForDll("2017AddIns.dll")
            FileRoutines.GetFileUpdates(revitAssembly, networkDllPath)
            Dim hDll As System.Reflection.Assembly = System.Reflection.Assembly.LoadFrom(revitAssembly)
            ' Fails with a NullReferenceException on the next line if the Create3DViews type is
            ' absent from the loaded assembly.
            Dim hInstance As Object = hDll.CreateInstance(namespaceAndClass)
            Dim args As Object() = {revit, toolMode, elements}
            Dim toolResult As Result = hInstance.[GetType]().InvokeMember("Execute", System.Reflection.BindingFlags.InvokeMethod, Nothing, hInstance, args)
#End Region
            Return toolResult
        End If
    End Function
End Class
''' <summary>
''' Create3DViews entry point that passes the LevelOnly mode.
''' </summary>
<Transaction(TransactionMode.Manual)>
<Regeneration(RegenerationOption.Manual)>
<Journaling(JournalingMode.UsingCommandData)>
Public Class UpdateCreate3DViewsLevelOnly
    Implements IExternalCommand
    Public Function Execute(ByVal revit As ExternalCommandData, ByRef message As String, ByVal elements As ElementSet) As Result Implements IExternalCommand.Execute
        Dim Inquiry As Integer = FileRoutines.GetInquiry
        If Inquiry = 3 Then
        Else
#Region "Declarations"
            Dim namespaceAndClass As String = "Revit.GARRILOR.Create3DViews"
            ' Mode read by the Create3DViews class to choose its level-only behaviour.
            Dim toolMode As String = "LevelOnly"
            Dim revitAssembly As String =
                                    GetType(UpdateCreate3DViewsLevelOnly).Assembly.Location.Replace("2017Bridge.dll",
                                    "2017AddIns.dll")
            Dim networkDllPath As String
            Dim CommonRoutines As New CommonRoutines
            networkDllPath = CommonRoutines.GetNetworkPathForDll("2017AddIns.dll")
            FileRoutines.GetFileUpdates(revitAssembly, networkDllPath)
            Dim hDll As System.Reflection.Assembly = System.Reflection.Assembly.LoadFrom(revitAssembly)
            Dim hInstance As Object = hDll.CreateInstance(namespaceAndClass)
            Dim args As Object() = {revit, toolMode, elements}
            Dim toolResult As Result = hInstance.[GetType]().InvokeMember("Execute", System.Reflection.BindingFlags.InvokeMethod, Nothing, hInstance, args)
#End Region
            Return toolResult
        End If
    End Function
End Class
''' <summary>
''' Create3DViews entry point that passes the DrawBox mode.
''' </summary>
<Transaction(TransactionMode.Manual)>
<Regeneration(RegenerationOption.Manual)>
<Journaling(JournalingMode.UsingCommandData)>
Public Class UpdateCreate3DViewsDrawBox
    Implements IExternalCommand
    Public Function Execute(ByVal revit As ExternalCommandData, ByRef message As String, ByVal elements As ElementSet) As Result Implements IExternalCommand.Execute
        Dim Inquiry As Integer = FileRoutines.GetInquiry
        If Inquiry = 3 Then
        Else
#Region "Declarations"
            Dim namespaceAndClass As String = "Revit.GARRILOR.Create3DViews"
            ' Mode string the Create3DViews class receives for its box variant.
            Dim toolMode As String = "DrawBox"
            Dim revitAssembly As String =
                                    GetType(UpdateCreate3DViewsDrawBox).Assembly.Location.Replace("2017Bridge.dll",
                                    "2017AddIns.dll")
            Dim networkDllPath As String
            Dim CommonRoutines As New CommonRoutines
            networkDllPath = CommonRoutines.GetNetworkPathForDll("2017AddIns.dll")
            FileRoutines.GetFileUpdates(revitAssembly, networkDllPath)
            Dim hDll As System.Reflection.Assembly = System.Reflection.Assembly.LoadFrom(revitAssembly)
            Dim hInstance As Object = hDll.CreateInstance(namespaceAndClass)
            Dim args As Object() = {revit, toolMode, elements}
            Dim toolResult As Result = hInstance.[GetType]().InvokeMember("Execute", System.Reflection.BindingFlags.InvokeMethod, Nothing, hInstance, args)
#End Region
            Return toolResult
        End If
    End Function
End Class
''' <summary>
''' Create3DViews entry point that passes the SelectedItems mode.
''' </summary>
<Transaction(TransactionMode.Manual)>
<Regeneration(RegenerationOption.Manual)>
<Journaling(JournalingMode.UsingCommandData)>
Public Class UpdateCreate3DViewsSelectedItems
    Implements IExternalCommand
    Public Function Execute(ByVal revit As ExternalCommandData, ByRef message As String, ByVal elements As ElementSet) As Result Implements IExternalCommand.Execute
        Dim Inquiry As Integer = FileRoutines.GetInquiry
        If Inquiry = 3 Then
        Else
#Region "Declarations"
            Dim namespaceAndClass As String = "Revit.GARRILOR.Create3DViews"
            ' The elements argument is forwarded unchanged alongside this mode.
            Dim toolMode As String = "SelectedItems"
            Dim revitAssembly As String =
                                    GetType(UpdateCreate3DViewsSelectedItems).Assembly.Location.Replace("2017Bridge.dll",
                                    "2017AddIns.dll")
            Dim networkDllPath As String
            Dim CommonRoutines As New CommonRoutines
            networkDllPath = CommonRoutines.GetNetworkPathForDll("2017AddIns.dll")
            FileRoutines.GetFileUpdates(revitAssembly, networkDllPath)
            Dim hDll As System.Reflection.Assembly = System.Reflection.Assembly.LoadFrom(revitAssembly)
            Dim hInstance As Object = hDll.CreateInstance(namespaceAndClass)
            Dim args As Object() = {revit, toolMode, elements}
            Dim toolResult As Result = hInstance.[GetType]().InvokeMember("Execute", System.Reflection.BindingFlags.InvokeMethod, Nothing, hInstance, args)
#End Region
            Return toolResult
        End If
    End Function
End Class
''' <summary>
''' Create3DViews entry point that passes the Ceiling mode.
''' </summary>
<Transaction(TransactionMode.Manual)>
<Regeneration(RegenerationOption.Manual)>
<Journaling(JournalingMode.UsingCommandData)>
Public Class UpdateCreate3DViewsCeiling
    Implements IExternalCommand
    Public Function Execute(ByVal revit As ExternalCommandData, ByRef message As String, ByVal elements As ElementSet) As Result Implements IExternalCommand.Execute
        Dim Inquiry As Integer = FileRoutines.GetInquiry
        If Inquiry = 3 Then
        Else
#Region "Declarations"
            Dim namespaceAndClass As String = "Revit.GARRILOR.Create3DViews"
            ' Mode string for the ceiling variant of the shared Create3DViews class.
            Dim toolMode As String = "Ceiling"
            Dim revitAssembly As String =
                                    GetType(UpdateCreate3DViewsCeiling).Assembly.Location.Replace("2017Bridge.dll",
                                    "2017AddIns.dll")
            Dim networkDllPath As String
            Dim CommonRoutines As New CommonRoutines
            networkDllPath = CommonRoutines.GetNetworkPathForDll("2017AddIns.dll")
            FileRoutines.GetFileUpdates(revitAssembly, networkDllPath)
            Dim hDll As System.Reflection.Assembly = System.Reflection.Assembly.LoadFrom(revitAssembly)
            Dim hInstance As Object = hDll.CreateInstance(namespaceAndClass)
            Dim args As Object() = {revit, toolMode, elements}
            Dim toolResult As Result = hInstance.[GetType]().InvokeMember("Execute", System.Reflection.BindingFlags.InvokeMethod, Nothing, hInstance, args)
#End Region
            Return toolResult
        End If
    End Function
End Class
''' <summary>
''' Forwards to the ShowSelection tool. Unlike the mode-based commands, it passes Revit's own
''' message argument through and copies the tool's message back afterwards.
''' </summary>
<Transaction(TransactionMode.Manual)>
<Regeneration(RegenerationOption.Manual)>
<Journaling(JournalingMode.UsingCommandData)>
Public Class UpdateShowSelection
    Implements IExternalCommand
    Public Function Execute(ByVal revit As ExternalCommandData, ByRef message As String, ByVal elements As ElementSet) As Result Implements IExternalCommand.Execute
        Dim Inquiry As Integer = FileRoutines.GetInquiry
        If Inquiry = 3 Then
        Else
#Region "Declarations"
            ' The type is expected to expose an Execute taking command data, a string and an
            ' element set, like a Revit command.
            Dim namespaceAndClass As String = "Revit.GARRILOR.ShowSelection"
            Dim revitAssembly As String =
                                    GetType(UpdateShowSelection).Assembly.Location.Replace("2017Bridge.dll",
                                    "2017AddIns.dll")
            Dim networkDllPath As String
            Dim CommonRoutines As New CommonRoutines
            networkDllPath = CommonRoutines.GetNetworkPathForDll("2017AddIns.dll")
            FileRoutines.GetFileUpdates(revitAssembly, networkDllPath)
            Dim hDll As System.Reflection.Assembly = System.Reflection.Assembly.LoadFrom(revitAssembly)
            Dim hInstance As Object = hDll.CreateInstance(namespaceAndClass)
            ' The current message value is placed in the second slot. This local array is what the
            ' tool's ByRef parameter writes into, not the caller's variable.
            Dim args As Object() = {revit, message, elements}
            Dim toolResult As Result = hInstance.[GetType]().InvokeMember("Execute", System.Reflection.BindingFlags.InvokeMethod, Nothing, hInstance, args)
            ' InvokeMember stores ByRef results back into the argument array. Reading slot 1 is
            ' therefore the only way the tool's message reaches Revit. Without this line any error
            ' text the tool sets would be lost.
            message = CStr(args(1))
#End Region
            Return toolResult
        End If
    End Function
End Class
''' <summary>
''' Forwards to the CktNameAndRating tool with the same message round-trip as the ShowSelection
''' command.
''' </summary>
<Transaction(TransactionMode.Manual)>
<Regeneration(RegenerationOption.Manual)>
<Journaling(JournalingMode.UsingCommandData)>
Public Class UpdateCktNameAndRating
    Implements IExternalCommand
    Public Function Execute(ByVal revit As ExternalCommandData, ByRef message As String, ByVal elements As ElementSet) As Result Implements IExternalCommand.Execute
        Dim Inquiry As Integer = FileRoutines.GetInquiry
        If Inquiry = 3 Then
        Else
#Region "Declarations"
            Dim namespaceAndClass As String = "Revit.GARRILOR.CktNameAndRating"
            Dim revitAssembly As String =
                                    GetType(UpdateCktNameAndRating).Assembly.Location.Replace("2017Bridge.dll",
                                    "2017AddIns.dll")
            Dim networkDllPath As String
            Dim CommonRoutines As New CommonRoutines
            networkDllPath = CommonRoutines.GetNetworkPathForDll("2017AddIns.dll")
            FileRoutines.GetFileUpdates(revitAssembly, networkDllPath)
            Dim hDll As System.Reflection.Assembly = System.Reflection.Assembly.LoadFrom(revitAssembly)
            Dim hInstance As Object = hDll.CreateInstance(namespaceAndClass)
            ' The order must stay command data, message, elements, because slot 1 is read back
            ' after the call.
            Dim args As Object() = {revit, message, elements}
            Dim toolResult As Result = hInstance.[GetType]().InvokeMember("Execute", System.Reflection.BindingFlags.InvokeMethod, Nothing, hInstance, args)
            ' Copies the tool's possibly changed message back into the ByRef parameter Revit
            ' reads.
            message = CStr(args(1))
#End Region
            Return toolResult
        End If
    End Function
End Class
''' <summary>
''' Forwards to the FamilyParamScheduler tool with a fixed mode. The message is not passed through.
''' </summary>
<Transaction(TransactionMode.Manual)>
<Regeneration(RegenerationOption.Manual)>
<Journaling(JournalingMode.UsingCommandData)>
Public Class UpdateFamilyParamScheduler
    Implements IExternalCommand
    Public Function Execute(ByVal revit As ExternalCommandData, ByRef message As String, ByVal elements As ElementSet) As Result Implements IExternalCommand.Execute
        Dim Inquiry As Integer = FileRoutines.GetInquiry
        If Inquiry = 3 Then
        Else
#Region "Declarations"
            Dim namespaceAndClass As String = "Revit.GARRILOR.FamilyParamScheduler"
            ' Sent in the string slot. It is the only mode this command ever gives the
            ' FamilyParamScheduler class.
            Dim toolMode As String = "RFProjects"
            Dim revitAssembly As String =
                                    GetType(UpdateFamilyParamScheduler).Assembly.Location.Replace("2017Bridge.dll",
                                    "2017AddIns.dll")
            Dim networkDllPath As String
            Dim CommonRoutines As New CommonRoutines
            networkDllPath = CommonRoutines.GetNetworkPathForDll("2017AddIns.dll")
            FileRoutines.GetFileUpdates(revitAssembly, networkDllPath)
            Dim hDll As System.Reflection.Assembly = System.Reflection.Assembly.LoadFrom(revitAssembly)
            Dim hInstance As Object = hDll.CreateInstance(namespaceAndClass)
            Dim args As Object() = {revit, toolMode, elements}
            Dim toolResult As Result = hInstance.[GetType]().InvokeMember("Execute", System.Reflection.BindingFlags.InvokeMethod, Nothing, hInstance, args)
#End Region
            Return toolResult
        End If
    End Function
End Class
''' <summary>
''' Unlike every other class here, this one does not implement IExternalCommand, so Revit cannot run
''' it as a command. Code elsewhere must call Execute directly with a UIApplication.
''' </summary>
<Transaction(TransactionMode.Manual)>
<Regeneration(RegenerationOption.Manual)>
<Journaling(JournalingMode.UsingCommandData)>
Public Class UpdateFamilyParamScheduler2
    ''' <summary>
    ''' Takes the running application rather than command data. With no message parameter, there is
    ''' nothing to copy back.
    ''' </summary>
    Public Function Execute(ByVal revitApp As UIApplication) As Result
        Dim Inquiry As Integer = FileRoutines.GetInquiry
        If Inquiry = 3 Then
        Else
#Region "Declarations"
            ' The target type must expose an Execute taking a single UIApplication for the
            ' one-element argument array below to bind.
            Dim namespaceAndClass As String = "Revit.GARRILOR.FamilyParamScheduler2"
            Dim revitAssembly As String =
                                    GetType(UpdateFamilyParamScheduler2).Assembly.Location.Replace("2017Bridge.dll",
                                    "2017AddIns.dll")
            Dim networkDllPath As String
            Dim CommonRoutines As New CommonRoutines
            networkDllPath = CommonRoutines.GetNetworkPathForDll("2017AddIns.dll")
            FileRoutines.GetFileUpdates(revitAssembly, networkDllPath)
            Dim hDll As System.Reflection.Assembly = System.Reflection.Assembly.LoadFrom(revitAssembly)
            Dim hInstance As Object = hDll.CreateInstance(namespaceAndClass)
            ' A single argument: the application object is handed to the tool as received.
            Dim args As Object() = {revitApp}
            Dim toolResult As Result = hInstance.[GetType]().InvokeMember("Execute", System.Reflection.BindingFlags.InvokeMethod, Nothing, hInstance, args)
#End Region
            ' The tool's Result is returned to whichever code invoked this method.
            Return toolResult
        End If
    End Function
End Class
''' <summary>
''' Forwards to the FreeMove tool, passing Revit's message through and reading it back after the
''' call.
''' </summary>
<Transaction(TransactionMode.Manual)>
<Regeneration(RegenerationOption.Manual)>
<Journaling(JournalingMode.UsingCommandData)>
Public Class UpdateFreeMove
    Implements IExternalCommand
    Public Function Execute(ByVal revit As ExternalCommandData, ByRef message As String, ByVal elements As ElementSet) As Result Implements IExternalCommand.Execute
        Dim Inquiry As Integer = FileRoutines.GetInquiry
        If Inquiry = 3 Then
        Else
#Region "Declarations"
            Dim namespaceAndClass As String = "Revit.GARRILOR.FreeMove"
            Dim revitAssembly As String =
                                    GetType(UpdateFreeMove).Assembly.Location.Replace("2017Bridge.dll",
                                    "2017AddIns.dll")
            Dim networkDllPath As String
            Dim CommonRoutines As New CommonRoutines
            networkDllPath = CommonRoutines.GetNetworkPathForDll("2017AddIns.dll")
            FileRoutines.GetFileUpdates(revitAssembly, networkDllPath)
            Dim hDll As System.Reflection.Assembly = System.Reflection.Assembly.LoadFrom(revitAssembly)
            Dim hInstance As Object = hDll.CreateInstance(namespaceAndClass)
            ' Slot 1 carries the incoming message so the tool can overwrite it.
            Dim args As Object() = {revit, message, elements}
            Dim toolResult As Result = hInstance.[GetType]().InvokeMember("Execute", System.Reflection.BindingFlags.InvokeMethod, Nothing, hInstance, args)
            ' Takes the tool's message from the argument array, where reflection left the ByRef
            ' value.
            message = CStr(args(1))
#End Region
            Return toolResult
        End If
    End Function
End Class
''' <summary>
''' Forwards to the CircuitTagForSchedule tool using the message round-trip pattern.
''' </summary>
<Transaction(TransactionMode.Manual)>
<Regeneration(RegenerationOption.Manual)>
<Journaling(JournalingMode.UsingCommandData)>
Public Class UpdateCircuitTagForSchedule
    Implements IExternalCommand
    Public Function Execute(ByVal revit As ExternalCommandData, ByRef message As String, ByVal elements As ElementSet) As Result Implements IExternalCommand.Execute
        Dim Inquiry As Integer = FileRoutines.GetInquiry
        If Inquiry = 3 Then
        Else
#Region "Declarations"
            Dim namespaceAndClass As String = "Revit.GARRILOR.CircuitTagForSchedule"
            Dim revitAssembly As String =
                                    GetType(UpdateCircuitTagForSchedule).Assembly.Location.Replace("2017Bridge.dll",
                                    "2017AddIns.dll")
            Dim networkDllPath As String
            Dim CommonRoutines As New CommonRoutines
            networkDllPath = CommonRoutines.GetNetworkPathForDll("2017AddIns.dll")
            FileRoutines.GetFileUpdates(revitAssembly, networkDllPath)
            Dim hDll As System.Reflection.Assembly = System.Reflection.Assembly.LoadFrom(revitAssembly)
            Dim hInstance As Object = hDll.CreateInstance(namespaceAndClass)
            ' The argument order mirrors Revit's own Execute signature, so the tool can keep a
            ' command-style signature.
            Dim args As Object() = {revit, message, elements}
            Dim toolResult As Result = hInstance.[GetType]().InvokeMember("Execute", System.Reflection.BindingFlags.InvokeMethod, Nothing, hInstance, args)
            ' Without this copy, Revit would show only the message it passed in, never the tool's.
            message = CStr(args(1))
#End Region
            Return toolResult
        End If
    End Function
End Class
''' <summary>
''' Forwards to the RaytraceMoveToClosestWall tool. Like the other message-passing commands, it
''' copies the tool's message back before returning.
''' </summary>
<Transaction(TransactionMode.Manual)>
<Regeneration(RegenerationOption.Manual)>
<Journaling(JournalingMode.UsingCommandData)>
Public Class UpdateRaytraceMoveToClosestWall
    Implements IExternalCommand
    Public Function Execute(ByVal revit As ExternalCommandData, ByRef message As String, ByVal elements As ElementSet) As Result Implements IExternalCommand.Execute
        Dim Inquiry As Integer = FileRoutines.GetInquiry
        If Inquiry = 3 Then
        Else
#Region "Declarations"
            Dim namespaceAndClass As String = "Revit.GARRILOR.RaytraceMoveToClosestWall"
            Dim revitAssembly As String =
                                    GetType(UpdateRaytraceMoveToClosestWall).Assembly.Location.Replace("2017Bridge.dll",
                                    "2017AddIns.dll")
            Dim networkDllPath As String
            Dim CommonRoutines As New CommonRoutines
            networkDllPath = CommonRoutines.GetNetworkPathForDll("2017AddIns.dll")
            ' As with every command in this file, the update check precedes the load so the
            ' freshest local copy is the one opened.
            FileRoutines.GetFileUpdates(revitAssembly, networkDllPath)
            Dim hDll As System.Reflection.Assembly = System.Reflection.Assembly.LoadFrom(revitAssembly)
            Dim hInstance As Object = hDll.CreateInstance(namespaceAndClass)
            ' The tool receives the current message and may replace it; the replacement appears
            ' only in this array.
            Dim args As Object() = {revit, message, elements}
            Dim toolResult As Result = hInstance.[GetType]().InvokeMember("Execute", System.Reflection.BindingFlags.InvokeMethod, Nothing, hInstance, args)
            ' Slot 1 holds the tool's final message after reflection writes back its ByRef
            ' parameter.
            message = CStr(args(1))
#End Region
            ' The returned status comes straight from the tool. A tool exception never reaches
            ' this line and propagates to Revit instead.
            Return toolResult
        End If
    End Function
End Class
