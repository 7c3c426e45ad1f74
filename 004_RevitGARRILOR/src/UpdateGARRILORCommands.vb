Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI

''' <summary>
''' Revit external command that holds no tool logic of its own: it locates 2017AddIns.dll in its own
''' folder, passes that file and its network counterpart to FileRoutines.GetFileUpdates, loads it by
''' path and forwards Revit's call to Revit.GARRILOR.RaytraceElementCreatorSub through reflection.
''' With Manual transaction mode Revit opens no transaction around the command, so any model change
''' has to be wrapped by the invoked tool. NoCommandData keeps the command's data out of Revit's
''' journal.
''' </summary>
<Autodesk.Revit.Attributes.Transaction(Autodesk.Revit.Attributes.TransactionMode.Manual)>
<Autodesk.Revit.Attributes.Regeneration(Autodesk.Revit.Attributes.RegenerationOption.Manual)>
<Autodesk.Revit.Attributes.Journaling(Autodesk.Revit.Attributes.JournalingMode.NoCommandData)>
Public Class UpdateRaytraceElementCreatorSub
    Implements Autodesk.Revit.UI.IExternalCommand

#Region " Scriptable code here. "
    ''' <summary>
    ''' The result comes from the tool's own Execute. Revit's three arguments are handed on
    ''' unchanged, and the tool's ByRef message is copied back so that text it sets reaches Revit.
    ''' </summary>
    Public Function Execute(ByVal revit As Autodesk.Revit.UI.ExternalCommandData, ByRef message As String, ByVal elements As Autodesk.Revit.DB.ElementSet) As Autodesk.Revit.UI.Result Implements Autodesk.Revit.UI.IExternalCommand.Execute
        ' GetInquiry is read on every run before any file work. When it returns 3 the command ends
        ' at once, and nothing is updated, loaded or invoked. Return Nothing on an enum gives the
        ' enum's zero value.
        Dim inquiry As Int32 = FileRoutines.GetInquiry()
        If inquiry = 3 Then Return Nothing
        Dim className As String = "Revit.GARRILOR.RaytraceElementCreatorSub"
        ' Assembly.Location is the full file path of the assembly that holds this class, the
        ' bridge file itself.
        Dim bridge2017Path As String = GetType(UpdateRaytraceElementCreatorSub).Assembly.Location
        Dim fileName As String = "2017AddIns.dll"
        ' Builds the library path by swapping the bridge file name for the library name in the
        ' same folder. For example, "...\Addins\2017Bridge.dll" becomes
        ' "...\Addins\2017AddIns.dll". String.Replace matches case-sensitively, so the bridge file
        ' must be named exactly 2017Bridge.dll for the path to change.
        Dim updatePath As String = bridge2017Path.Replace("2017Bridge.dll", fileName)
        Dim networkDllFilePath As String
        Dim comm As New CommonRoutines
        ' The network counterpart of the library is looked up by file name alone through
        ' CommonRoutines, so every command naming the same file gets the same network path.
        networkDllFilePath = comm.GetNetworkPathForDll(fileName)
        ' Runs before LoadFrom so that whatever GetFileUpdates does with the local and network
        ' copies is finished before the process opens the library. Once an assembly is loaded from
        ' disk, the process keeps its file open.
        FileRoutines.GetFileUpdates(updatePath, networkDllFilePath)
        ' LoadFrom loads by path. A later LoadFrom of the same path in the same Revit session
        ' returns the assembly already loaded, so all commands here that name 2017AddIns.dll share
        ' one loaded copy for the session.
        Dim hostAssembly As System.Reflection.Assembly = System.Reflection.Assembly.LoadFrom(updatePath)
        ' CreateInstance calls the type's public parameterless constructor and matches the full
        ' type name exactly. If no such type exists in the library it returns Nothing, and the
        ' GetType call on the next line then throws.
        Dim toolObject As Object = hostAssembly.CreateInstance(className)
        ' The tool type is not referenced at compile time, so its Execute can only be found by
        ' name at run time from this Type.
        Dim objType As Type = toolObject.GetType
        ' Three slots (upper bound 2) in the order of IExternalCommand.Execute: command data,
        ' message, element set.
        Dim parameters(2) As Object
        parameters(0) = revit
        parameters(1) = message
        parameters(2) = elements
        ' InvokeMethod calls the public instance method named Execute whose parameters fit the
        ' array. Because the tool's message parameter is ByRef, reflection writes its final value
        ' back into parameters(1). The Object that comes back is converted to Result when assigned
        ' to the function name.
        Execute = objType.InvokeMember(
            "Execute",
            Reflection.BindingFlags.InvokeMethod,
            Nothing,
            toolObject,
            parameters)
        ' Without this copy, a message set by the tool would be lost, since the array slot and the
        ' caller's ByRef variable are separate storage.
        message = CStr(parameters(1))
    End Function
#End Region
End Class


''' <summary>
''' Same forwarding command as UpdateRaytraceElementCreatorSub, targeting
''' Revit.GARRILOR.OpenSelectedLink in the shared 2017AddIns.dll. Only the class name string and the
''' type used to find the bridge location differ.
''' </summary>
<Autodesk.Revit.Attributes.Transaction(Autodesk.Revit.Attributes.TransactionMode.Manual)>
<Autodesk.Revit.Attributes.Regeneration(Autodesk.Revit.Attributes.RegenerationOption.Manual)>
<Autodesk.Revit.Attributes.Journaling(Autodesk.Revit.Attributes.JournalingMode.NoCommandData)>
Public Class UpdateOpenSelectedLink
    Implements Autodesk.Revit.UI.IExternalCommand

#Region " Scriptable code here. "
    ''' <summary>
    ''' The early exit on an inquiry of 3 happens before the library is touched. Otherwise the
    ''' tool's result and message are returned.
    ''' </summary>
    Public Function Execute(ByVal revit As Autodesk.Revit.UI.ExternalCommandData, ByRef message As String, ByVal elements As Autodesk.Revit.DB.ElementSet) As Autodesk.Revit.UI.Result Implements Autodesk.Revit.UI.IExternalCommand.Execute
        Dim inquiry As Int32 = FileRoutines.GetInquiry()
        If inquiry = 3 Then Return Nothing
        Dim className As String = "Revit.GARRILOR.OpenSelectedLink"
        ' Any class in this file gives the same Location, because all of them are compiled into
        ' the one bridge assembly.
        Dim bridge2017Path As String = GetType(UpdateOpenSelectedLink).Assembly.Location
        Dim fileName As String = "2017AddIns.dll"
        Dim updatePath As String = bridge2017Path.Replace("2017Bridge.dll", fileName)
        Dim networkDllFilePath As String
        Dim comm As New CommonRoutines
        networkDllFilePath = comm.GetNetworkPathForDll(fileName)
        FileRoutines.GetFileUpdates(updatePath, networkDllFilePath)
        Dim hostAssembly As System.Reflection.Assembly = System.Reflection.Assembly.LoadFrom(updatePath)
        ' The target name is matched only at run time, so renaming OpenSelectedLink in the library
        ' breaks this command without any build error here.
        Dim toolObject As Object = hostAssembly.CreateInstance(className)
        Dim objType As Type = toolObject.GetType
        Dim parameters(2) As Object
        parameters(0) = revit
        parameters(1) = message
        parameters(2) = elements
        Execute = objType.InvokeMember(
            "Execute",
            Reflection.BindingFlags.InvokeMethod,
            Nothing,
            toolObject,
            parameters)
        ' Hands the tool's final message back to Revit.
        message = CStr(parameters(1))
    End Function
#End Region
End Class

''' <summary>
''' Forwarding command for Revit.GARRILOR.OtherTool2 in 2017AddIns.dll, following the same check,
''' update, load and invoke order as the commands above.
''' </summary>
<Autodesk.Revit.Attributes.Transaction(Autodesk.Revit.Attributes.TransactionMode.Manual)>
<Autodesk.Revit.Attributes.Regeneration(Autodesk.Revit.Attributes.RegenerationOption.Manual)>
<Autodesk.Revit.Attributes.Journaling(Autodesk.Revit.Attributes.JournalingMode.NoCommandData)>
Public Class UpdateOtherTool2
    Implements Autodesk.Revit.UI.IExternalCommand

#Region " Scriptable code here. "
    ''' <summary>
    ''' Returns the tool's Result, or the enum's zero value when GetInquiry gives 3.
    ''' </summary>
    Public Function Execute(ByVal revit As Autodesk.Revit.UI.ExternalCommandData, ByRef message As String, ByVal elements As Autodesk.Revit.DB.ElementSet) As Autodesk.Revit.UI.Result Implements Autodesk.Revit.UI.IExternalCommand.Execute
        Dim inquiry As Int32 = FileRoutines.GetInquiry()
        If inquiry = 3 Then Return Nothing
        Dim className As String = "Revit.GARRILOR.OtherTool2"
        Dim bridge2017Path As String = GetType(UpdateOtherTool2).Assembly.Location
        Dim fileName As String = "2017AddIns.dll"
        Dim updatePath As String = bridge2017Path.Replace("2017Bridge.dll", fileName)
        Dim networkDllFilePath As String
        Dim comm As New CommonRoutines
        networkDllFilePath = comm.GetNetworkPathForDll(fileName)
        ' The update step comes before loading here too. If the library is already loaded in this
        ' session, the LoadFrom below returns that copy.
        FileRoutines.GetFileUpdates(updatePath, networkDllFilePath)
        Dim hostAssembly As System.Reflection.Assembly = System.Reflection.Assembly.LoadFrom(updatePath)
        ' This string must equal the namespace-qualified class name in the library exactly,
        ' including case.
        Dim toolObject As Object = hostAssembly.CreateInstance(className)
        Dim objType As Type = toolObject.GetType
        Dim parameters(2) As Object
        parameters(0) = revit
        parameters(1) = message
        parameters(2) = elements
        Execute = objType.InvokeMember(
            "Execute",
            Reflection.BindingFlags.InvokeMethod,
            Nothing,
            toolObject,
            parameters)
        ' Carries the tool's message back out through the ByRef parameter.
        message = CStr(parameters(1))
    End Function
#End Region
End Class

''' <summary>
''' Forwarding command for Revit.GARRILOR.SetRevitIniValues in 2017AddIns.dll, with the same inquiry
''' check and reflective call as the other commands in this file.
''' </summary>
<Autodesk.Revit.Attributes.Transaction(Autodesk.Revit.Attributes.TransactionMode.Manual)>
<Autodesk.Revit.Attributes.Regeneration(Autodesk.Revit.Attributes.RegenerationOption.Manual)>
<Autodesk.Revit.Attributes.Journaling(Autodesk.Revit.Attributes.JournalingMode.NoCommandData)>
Public Class UpdateSetRevitIniValues
    Implements Autodesk.Revit.UI.IExternalCommand

#Region " Scriptable code here. "
    ''' <summary>
    ''' The command only passes Revit's arguments on, so the tool receives the same
    ''' ExternalCommandData and ElementSet that Revit gave here.
    ''' </summary>
    Public Function Execute(ByVal revit As Autodesk.Revit.UI.ExternalCommandData, ByRef message As String, ByVal elements As Autodesk.Revit.DB.ElementSet) As Autodesk.Revit.UI.Result Implements Autodesk.Revit.UI.IExternalCommand.Execute
        Dim inquiry As Int32 = FileRoutines.GetInquiry()
        If inquiry = 3 Then Return Nothing
        Dim className As String = "Revit.GARRILOR.SetRevitIniValues"
        Dim bridge2017Path As String = GetType(UpdateSetRevitIniValues).Assembly.Location
        Dim fileName As String = "2017AddIns.dll"
        Dim updatePath As String = bridge2017Path.Replace("2017Bridge.dll", fileName)
        Dim networkDllFilePath As String
        Dim comm As New CommonRoutines
        networkDllFilePath = comm.GetNetworkPathForDll(fileName)
        FileRoutines.GetFileUpdates(updatePath, networkDllFilePath)
        Dim hostAssembly As System.Reflection.Assembly = System.Reflection.Assembly.LoadFrom(updatePath)
        ' The tool instance is created fresh on each run, so no state in the tool object survives
        ' from one invocation to the next, apart from what the library keeps itself.
        Dim toolObject As Object = hostAssembly.CreateInstance(className)
        Dim objType As Type = toolObject.GetType
        Dim parameters(2) As Object
        parameters(0) = revit
        parameters(1) = message
        parameters(2) = elements
        Execute = objType.InvokeMember(
            "Execute",
            Reflection.BindingFlags.InvokeMethod,
            Nothing,
            toolObject,
            parameters)
        ' Copies the tool's message into the caller's ByRef string.
        message = CStr(parameters(1))
    End Function
#End Region
End Class

''' <summary>
''' Forwarding command for Revit.GARRILOR.CreateViewsAndSheets that differs in its message handling:
''' the tool gets a fixed string in place of Revit's message, and no message is passed back.
''' </summary>
<Autodesk.Revit.Attributes.Transaction(Autodesk.Revit.Attributes.TransactionMode.Manual)>
<Autodesk.Revit.Attributes.Regeneration(Autodesk.Revit.Attributes.RegenerationOption.Manual)>
<Autodesk.Revit.Attributes.Journaling(Autodesk.Revit.Attributes.JournalingMode.NoCommandData)>
Public Class UpdateCreateViewsAndSheets
    Implements Autodesk.Revit.UI.IExternalCommand

#Region " Scriptable code here. "
    ''' <summary>
    ''' Result is the tool's return value, or the enum's zero value when GetInquiry gives 3. The
    ''' caller's message is left as Revit supplied it.
    ''' </summary>
    Public Function Execute(ByVal revit As Autodesk.Revit.UI.ExternalCommandData, ByRef message As String, ByVal elements As Autodesk.Revit.DB.ElementSet) As Autodesk.Revit.UI.Result Implements Autodesk.Revit.UI.IExternalCommand.Execute
        Dim inquiry As Int32 = FileRoutines.GetInquiry()
        If inquiry = 3 Then Return Nothing
        Dim className As String = "Revit.GARRILOR.CreateViewsAndSheets"
        Dim bridge2017Path As String = GetType(UpdateCreateViewsAndSheets).Assembly.Location
        Dim fileName As String = "2017AddIns.dll"
        Dim updatePath As String = bridge2017Path.Replace("2017Bridge.dll", fileName)
        Dim networkDllFilePath As String
        Dim comm As New CommonRoutines
        networkDllFilePath = comm.GetNetworkPathForDll(fileName)
        FileRoutines.GetFileUpdates(updatePath, networkDllFilePath)
        Dim hostAssembly As System.Reflection.Assembly = System.Reflection.Assembly.LoadFrom(updatePath)
        Dim toolObject As Object = hostAssembly.CreateInstance(className)
        Dim objType As Type = toolObject.GetType
        Dim parameters(2) As Object
        parameters(0) = revit
        ' The fixed string "DLRUD" goes to the tool as its message argument instead of the
        ' caller's message. Whatever the tool writes back to this slot is discarded, because
        ' nothing copies it to message.
        parameters(1) = "DLRUD"
        parameters(2) = elements
        ' Returns the tool's Object result directly, converted to Result, with no step after the
        ' call.
        Return objType.InvokeMember(
            "Execute",
            Reflection.BindingFlags.InvokeMethod,
            Nothing,
            toolObject,
            parameters)
    End Function
#End Region
End Class

''' <summary>
''' Forwarding command for Revit.GARRILOR.DXL that follows the CreateViewsAndSheets pattern: the
''' fixed "DLRUD" argument is sent, and the tool's message is not copied back.
''' </summary>
<Autodesk.Revit.Attributes.Transaction(Autodesk.Revit.Attributes.TransactionMode.Manual)>
<Autodesk.Revit.Attributes.Regeneration(Autodesk.Revit.Attributes.RegenerationOption.Manual)>
<Autodesk.Revit.Attributes.Journaling(Autodesk.Revit.Attributes.JournalingMode.NoCommandData)>
Public Class UpdateDXL
    Implements Autodesk.Revit.UI.IExternalCommand

#Region " Scriptable code here. "
    ''' <summary>
    ''' Same early exit when GetInquiry returns 3. Otherwise the tool's own Result is returned.
    ''' </summary>
    Public Function Execute(ByVal revit As Autodesk.Revit.UI.ExternalCommandData, ByRef message As String, ByVal elements As Autodesk.Revit.DB.ElementSet) As Autodesk.Revit.UI.Result Implements Autodesk.Revit.UI.IExternalCommand.Execute
        Dim inquiry As Int32 = FileRoutines.GetInquiry()
        If inquiry = 3 Then Return Nothing
        Dim className As String = "Revit.GARRILOR.DXL"
        Dim bridge2017Path As String = GetType(UpdateDXL).Assembly.Location
        Dim fileName As String = "2017AddIns.dll"
        Dim updatePath As String = bridge2017Path.Replace("2017Bridge.dll", fileName)
        Dim networkDllFilePath As String
        Dim comm As New CommonRoutines
        networkDllFilePath = comm.GetNetworkPathForDll(fileName)
        FileRoutines.GetFileUpdates(updatePath, networkDllFilePath)
        Dim hostAssembly As System.Reflection.Assembly = System.Reflection.Assembly.LoadFrom(updatePath)
        Dim toolObject As Object = hostAssembly.CreateInstance(className)
        Dim objType As Type = toolObject.GetType
        Dim parameters(2) As Object
        parameters(0) = revit
        ' The caller's message is never read or written by this command.
        parameters(1) = "DLRUD"
        parameters(2) = elements
        ' The tool's result is returned directly. Any text the tool places in parameters(1) is
        ' dropped.
        Return objType.InvokeMember(
            "Execute",
            Reflection.BindingFlags.InvokeMethod,
            Nothing,
            toolObject,
            parameters)
    End Function
#End Region
End Class

''' <summary>
''' Forwarding command for Revit.GARRILOR.PLinker. Unlike the other commands here, it does not stop
''' when GetInquiry returns 3; it uses the value to choose the argument passed to the tool.
''' </summary>
<Autodesk.Revit.Attributes.Transaction(Autodesk.Revit.Attributes.TransactionMode.Manual)>
<Autodesk.Revit.Attributes.Regeneration(Autodesk.Revit.Attributes.RegenerationOption.Manual)>
<Autodesk.Revit.Attributes.Journaling(Autodesk.Revit.Attributes.JournalingMode.NoCommandData)>
Public Class UpdatePLinker
    Implements Autodesk.Revit.UI.IExternalCommand

#Region " Scriptable code here. "
    ''' <summary>
    ''' The update, load and invoke run on every call. The inquiry value only changes the second
    ''' argument the tool receives.
    ''' </summary>
    Public Function Execute(ByVal revit As Autodesk.Revit.UI.ExternalCommandData, ByRef message As String, ByVal elements As Autodesk.Revit.DB.ElementSet) As Autodesk.Revit.UI.Result Implements Autodesk.Revit.UI.IExternalCommand.Execute

        ' Read before the file work, but no early return follows. The value is used only at the If
        ' below.
        Dim inquiry As Int32 = FileRoutines.GetInquiry()

        Dim className As String = "Revit.GARRILOR.PLinker"
        Dim bridge2017Path As String = GetType(UpdatePLinker).Assembly.Location
        Dim fileName As String = "2017AddIns.dll"
        Dim updatePath As String = bridge2017Path.Replace("2017Bridge.dll", fileName)
        Dim networkDllFilePath As String
        Dim comm As New CommonRoutines
        networkDllFilePath = comm.GetNetworkPathForDll(fileName)
        ' Because there is no early exit, the library is updated even on the inquiry-3 path.
        FileRoutines.GetFileUpdates(updatePath, networkDllFilePath)
        Dim hostAssembly As System.Reflection.Assembly = System.Reflection.Assembly.LoadFrom(updatePath)
        Dim toolObject As Object = hostAssembly.CreateInstance(className)
        Dim objType As Type = toolObject.GetType

        Dim parameters(2) As Object
        parameters(0) = revit
        ' Chooses the second argument from the inquiry. When GetInquiry returns 3 the tool gets
        ' "UpdateOnly"; any other value, such as 0 or 2, gives "RFProjects".
        If inquiry = 3 Then
            parameters(1) = "UpdateOnly"
        Else
            parameters(1) = "RFProjects"
        End If
        parameters(2) = elements
        ' The tool's result is returned directly. The caller's message is neither forwarded nor
        ' updated.
        Return objType.InvokeMember(
            "Execute",
            Reflection.BindingFlags.InvokeMethod,
            Nothing,
            toolObject,
            parameters)
    End Function
#End Region

End Class

''' <summary>
''' Forwarding command for Revit.GARRILOR.RaytraceMoveDown in 2017AddIns.dll, with the standard
''' inquiry check, update, load, invoke and message copy-back.
''' </summary>
<Autodesk.Revit.Attributes.Transaction(Autodesk.Revit.Attributes.TransactionMode.Manual)>
<Autodesk.Revit.Attributes.Regeneration(Autodesk.Revit.Attributes.RegenerationOption.Manual)>
<Autodesk.Revit.Attributes.Journaling(Autodesk.Revit.Attributes.JournalingMode.NoCommandData)>
Public Class UpdateRaytraceMoveDown
    Implements Autodesk.Revit.UI.IExternalCommand

#Region " Scriptable code here. "
    ''' <summary>
    ''' Result and message both come from the tool unless GetInquiry returns 3.
    ''' </summary>
    Public Function Execute(ByVal revit As Autodesk.Revit.UI.ExternalCommandData, ByRef message As String, ByVal elements As Autodesk.Revit.DB.ElementSet) As Autodesk.Revit.UI.Result Implements Autodesk.Revit.UI.IExternalCommand.Execute
        Dim inquiry As Int32 = FileRoutines.GetInquiry()
        If inquiry = 3 Then Return Nothing
        Dim className As String = "Revit.GARRILOR.RaytraceMoveDown"
        Dim bridge2017Path As String = GetType(UpdateRaytraceMoveDown).Assembly.Location
        Dim fileName As String = "2017AddIns.dll"
        Dim updatePath As String = bridge2017Path.Replace("2017Bridge.dll", fileName)
        Dim networkDllFilePath As String
        Dim comm As New CommonRoutines
        networkDllFilePath = comm.GetNetworkPathForDll(fileName)
        FileRoutines.GetFileUpdates(updatePath, networkDllFilePath)
        Dim hostAssembly As System.Reflection.Assembly = System.Reflection.Assembly.LoadFrom(updatePath)
        ' Needs a public parameterless constructor on RaytraceMoveDown, since CreateInstance is
        ' given no arguments.
        Dim toolObject As Object = hostAssembly.CreateInstance(className)
        Dim objType As Type = toolObject.GetType
        Dim parameters(2) As Object
        parameters(0) = revit
        parameters(1) = message
        parameters(2) = elements
        Execute = objType.InvokeMember(
            "Execute",
            Reflection.BindingFlags.InvokeMethod,
            Nothing,
            toolObject,
            parameters)
        ' Passes the tool's message back to Revit.
        message = CStr(parameters(1))
    End Function
#End Region
End Class

''' <summary>
''' Forwarding command for Revit.GARRILOR.RaytraceMoveUp in 2017AddIns.dll, identical in flow to
''' UpdateRaytraceMoveDown apart from the target class.
''' </summary>
<Autodesk.Revit.Attributes.Transaction(Autodesk.Revit.Attributes.TransactionMode.Manual)>
<Autodesk.Revit.Attributes.Regeneration(Autodesk.Revit.Attributes.RegenerationOption.Manual)>
<Autodesk.Revit.Attributes.Journaling(Autodesk.Revit.Attributes.JournalingMode.NoCommandData)>
Public Class UpdateRaytraceMoveUp
    Implements Autodesk.Revit.UI.IExternalCommand

#Region " Scriptable code here. "
    ''' <summary>
    ''' Returns the tool's Result, with the tool's message copied back.
    ''' </summary>
    Public Function Execute(ByVal revit As Autodesk.Revit.UI.ExternalCommandData, ByRef message As String, ByVal elements As Autodesk.Revit.DB.ElementSet) As Autodesk.Revit.UI.Result Implements Autodesk.Revit.UI.IExternalCommand.Execute
        Dim inquiry As Int32 = FileRoutines.GetInquiry()
        If inquiry = 3 Then Return Nothing
        Dim className As String = "Revit.GARRILOR.RaytraceMoveUp"
        Dim bridge2017Path As String = GetType(UpdateRaytraceMoveUp).Assembly.Location
        Dim fileName As String = "2017AddIns.dll"
        Dim updatePath As String = bridge2017Path.Replace("2017Bridge.dll", fileName)
        Dim networkDllFilePath As String
        Dim comm As New CommonRoutines
        networkDllFilePath = comm.GetNetworkPathForDll(fileName)
        FileRoutines.GetFileUpdates(updatePath, networkDllFilePath)
        Dim hostAssembly As System.Reflection.Assembly = System.Reflection.Assembly.LoadFrom(updatePath)
        Dim toolObject As Object = hostAssembly.CreateInstance(className)
        ' objType is the concrete runtime type of the created instance, and InvokeMember searches
        ' it for Execute.
        Dim objType As Type = toolObject.GetType
        Dim parameters(2) As Object
        parameters(0) = revit
        parameters(1) = message
        parameters(2) = elements
        Execute = objType.InvokeMember(
            "Execute",
            Reflection.BindingFlags.InvokeMethod,
            Nothing,
            toolObject,
            parameters)
        ' Copies the ByRef result written by reflection back to Revit.
        message = CStr(parameters(1))
    End Function
#End Region
End Class


''' <summary>
''' Forwarding command for Revit.GARRILOR.CADLineWeightFile in 2017AddIns.dll, using the same
''' reflective call and message copy-back.
''' </summary>
<Autodesk.Revit.Attributes.Transaction(Autodesk.Revit.Attributes.TransactionMode.Manual)>
<Autodesk.Revit.Attributes.Regeneration(Autodesk.Revit.Attributes.RegenerationOption.Manual)>
<Autodesk.Revit.Attributes.Journaling(Autodesk.Revit.Attributes.JournalingMode.NoCommandData)>
Public Class UpdateCADLineWeightFile
    Implements Autodesk.Revit.UI.IExternalCommand

#Region " Scriptable code here. "
    ''' <summary>
    ''' Stops without touching files when GetInquiry returns 3. Otherwise it returns the tool's
    ''' Result.
    ''' </summary>
    Public Function Execute(ByVal revit As Autodesk.Revit.UI.ExternalCommandData, ByRef message As String, ByVal elements As Autodesk.Revit.DB.ElementSet) As Autodesk.Revit.UI.Result Implements Autodesk.Revit.UI.IExternalCommand.Execute
        Dim inquiry As Int32 = FileRoutines.GetInquiry()
        If inquiry = 3 Then Return Nothing
        Dim className As String = "Revit.GARRILOR.CADLineWeightFile"
        Dim bridge2017Path As String = GetType(UpdateCADLineWeightFile).Assembly.Location
        Dim fileName As String = "2017AddIns.dll"
        Dim updatePath As String = bridge2017Path.Replace("2017Bridge.dll", fileName)
        Dim networkDllFilePath As String
        Dim comm As New CommonRoutines
        networkDllFilePath = comm.GetNetworkPathForDll(fileName)
        FileRoutines.GetFileUpdates(updatePath, networkDllFilePath)
        Dim hostAssembly As System.Reflection.Assembly = System.Reflection.Assembly.LoadFrom(updatePath)
        ' Fails with an exception at the next line if CADLineWeightFile is missing from the
        ' updated library.
        Dim toolObject As Object = hostAssembly.CreateInstance(className)
        Dim objType As Type = toolObject.GetType
        Dim parameters(2) As Object
        parameters(0) = revit
        parameters(1) = message
        parameters(2) = elements
        Execute = objType.InvokeMember(
            "Execute",
            Reflection.BindingFlags.InvokeMethod,
            Nothing,
            toolObject,
            parameters)
        ' Returns the tool's final message through the ByRef parameter.
        message = CStr(parameters(1))
    End Function
#End Region
End Class

''' <summary>
''' Forwarding command for Revit.GARRILOR.ElecFixtureCktTagger in 2017AddIns.dll, following the
''' standard check, update, load and invoke order.
''' </summary>
<Autodesk.Revit.Attributes.Transaction(Autodesk.Revit.Attributes.TransactionMode.Manual)>
<Autodesk.Revit.Attributes.Regeneration(Autodesk.Revit.Attributes.RegenerationOption.Manual)>
<Autodesk.Revit.Attributes.Journaling(Autodesk.Revit.Attributes.JournalingMode.NoCommandData)>
Public Class UpdateElecFixtureCktTagger
    Implements Autodesk.Revit.UI.IExternalCommand

#Region " Scriptable code here. "
    ''' <summary>
    ''' The ElementSet Revit supplied is passed on unchanged for the tool to use.
    ''' </summary>
    Public Function Execute(ByVal revit As Autodesk.Revit.UI.ExternalCommandData, ByRef message As String, ByVal elements As Autodesk.Revit.DB.ElementSet) As Autodesk.Revit.UI.Result Implements Autodesk.Revit.UI.IExternalCommand.Execute
        Dim inquiry As Int32 = FileRoutines.GetInquiry()
        If inquiry = 3 Then Return Nothing
        Dim className As String = "Revit.GARRILOR.ElecFixtureCktTagger"
        Dim bridge2017Path As String = GetType(UpdateElecFixtureCktTagger).Assembly.Location
        Dim fileName As String = "2017AddIns.dll"
        Dim updatePath As String = bridge2017Path.Replace("2017Bridge.dll", fileName)
        Dim networkDllFilePath As String
        Dim comm As New CommonRoutines
        networkDllFilePath = comm.GetNetworkPathForDll(fileName)
        ' The same local and network pair is passed here as in every other command naming
        ' 2017AddIns.dll.
        FileRoutines.GetFileUpdates(updatePath, networkDllFilePath)
        Dim hostAssembly As System.Reflection.Assembly = System.Reflection.Assembly.LoadFrom(updatePath)
        Dim toolObject As Object = hostAssembly.CreateInstance(className)
        Dim objType As Type = toolObject.GetType
        Dim parameters(2) As Object
        parameters(0) = revit
        parameters(1) = message
        parameters(2) = elements
        Execute = objType.InvokeMember(
            "Execute",
            Reflection.BindingFlags.InvokeMethod,
            Nothing,
            toolObject,
            parameters)
        ' Copies the tool's message back for Revit.
        message = CStr(parameters(1))
    End Function
#End Region
End Class

''' <summary>
''' Forwarding command for Revit.GARRILOR.HomeRunCreator in 2017AddIns.dll, with the usual early
''' exit on inquiry 3 and message copy-back.
''' </summary>
<Autodesk.Revit.Attributes.Transaction(Autodesk.Revit.Attributes.TransactionMode.Manual)>
<Autodesk.Revit.Attributes.Regeneration(Autodesk.Revit.Attributes.RegenerationOption.Manual)>
<Autodesk.Revit.Attributes.Journaling(Autodesk.Revit.Attributes.JournalingMode.NoCommandData)>
Public Class UpdateHomeRunCreator
    Implements Autodesk.Revit.UI.IExternalCommand

#Region " Scriptable code here. "
    ''' <summary>
    ''' Returns whatever the HomeRunCreator tool returns.
    ''' </summary>
    Public Function Execute(ByVal revit As Autodesk.Revit.UI.ExternalCommandData, ByRef message As String, ByVal elements As Autodesk.Revit.DB.ElementSet) As Autodesk.Revit.UI.Result Implements Autodesk.Revit.UI.IExternalCommand.Execute
        Dim inquiry As Int32 = FileRoutines.GetInquiry()
        If inquiry = 3 Then Return Nothing
        Dim className As String = "Revit.GARRILOR.HomeRunCreator"
        Dim bridge2017Path As String = GetType(UpdateHomeRunCreator).Assembly.Location
        Dim fileName As String = "2017AddIns.dll"
        Dim updatePath As String = bridge2017Path.Replace("2017Bridge.dll", fileName)
        Dim networkDllFilePath As String
        Dim comm As New CommonRoutines
        networkDllFilePath = comm.GetNetworkPathForDll(fileName)
        FileRoutines.GetFileUpdates(updatePath, networkDllFilePath)
        Dim hostAssembly As System.Reflection.Assembly = System.Reflection.Assembly.LoadFrom(updatePath)
        ' Created by exact name, so this string must track the class name in the library.
        Dim toolObject As Object = hostAssembly.CreateInstance(className)
        Dim objType As Type = toolObject.GetType
        Dim parameters(2) As Object
        parameters(0) = revit
        parameters(1) = message
        parameters(2) = elements
        Execute = objType.InvokeMember(
            "Execute",
            Reflection.BindingFlags.InvokeMethod,
            Nothing,
            toolObject,
            parameters)
        ' Passes the tool's message back through the ByRef parameter.
        message = CStr(parameters(1))
    End Function
#End Region
End Class

''' <summary>
''' Forwarding command for Revit.GARRILOR.TrainingSurvey in 2017AddIns.dll, using the same
''' reflective forwarding as the other commands.
''' </summary>
<Autodesk.Revit.Attributes.Transaction(Autodesk.Revit.Attributes.TransactionMode.Manual)>
<Autodesk.Revit.Attributes.Regeneration(Autodesk.Revit.Attributes.RegenerationOption.Manual)>
<Autodesk.Revit.Attributes.Journaling(Autodesk.Revit.Attributes.JournalingMode.NoCommandData)>
Public Class UpdateTrainingSurvey
    Implements Autodesk.Revit.UI.IExternalCommand

#Region " Scriptable code here. "
    ''' <summary>
    ''' Result and message are taken from the tool after the inquiry check passes.
    ''' </summary>
    Public Function Execute(ByVal revit As Autodesk.Revit.UI.ExternalCommandData, ByRef message As String, ByVal elements As Autodesk.Revit.DB.ElementSet) As Autodesk.Revit.UI.Result Implements Autodesk.Revit.UI.IExternalCommand.Execute
        Dim inquiry As Int32 = FileRoutines.GetInquiry()
        If inquiry = 3 Then Return Nothing
        Dim className As String = "Revit.GARRILOR.TrainingSurvey"
        Dim bridge2017Path As String = GetType(UpdateTrainingSurvey).Assembly.Location
        Dim fileName As String = "2017AddIns.dll"
        Dim updatePath As String = bridge2017Path.Replace("2017Bridge.dll", fileName)
        Dim networkDllFilePath As String
        Dim comm As New CommonRoutines
        networkDllFilePath = comm.GetNetworkPathForDll(fileName)
        FileRoutines.GetFileUpdates(updatePath, networkDllFilePath)
        Dim hostAssembly As System.Reflection.Assembly = System.Reflection.Assembly.LoadFrom(updatePath)
        ' A new tool instance is made on each run of the command.
        Dim toolObject As Object = hostAssembly.CreateInstance(className)
        Dim objType As Type = toolObject.GetType
        Dim parameters(2) As Object
        parameters(0) = revit
        parameters(1) = message
        parameters(2) = elements
        Execute = objType.InvokeMember(
            "Execute",
            Reflection.BindingFlags.InvokeMethod,
            Nothing,
            toolObject,
            parameters)
        ' Returns the tool's message to Revit.
        message = CStr(parameters(1))
    End Function
#End Region
End Class

''' <summary>
''' Forwarding command for Revit.GARRILOR.FamilyLoadForm that first checks that the local library
''' exists. If it does not, the command shows a notice instead of updating and loading.
''' </summary>
<Autodesk.Revit.Attributes.Transaction(Autodesk.Revit.Attributes.TransactionMode.Manual)>
<Autodesk.Revit.Attributes.Regeneration(Autodesk.Revit.Attributes.RegenerationOption.Manual)>
<Autodesk.Revit.Attributes.Journaling(Autodesk.Revit.Attributes.JournalingMode.NoCommandData)>
Public Class UpdateFamilyLoadForm
    Implements Autodesk.Revit.UI.IExternalCommand

#Region " Scriptable code here. "
    ''' <summary>
    ''' On the missing-file path Execute is never assigned, so the function returns Result's zero
    ''' value and message is left unchanged.
    ''' </summary>
    Public Function Execute(ByVal revit As Autodesk.Revit.UI.ExternalCommandData, ByRef message As String, ByVal elements As Autodesk.Revit.DB.ElementSet) As Autodesk.Revit.UI.Result Implements Autodesk.Revit.UI.IExternalCommand.Execute
        Dim inquiry As Int32 = FileRoutines.GetInquiry()
        If inquiry = 3 Then Return Nothing
        Dim className As String = "Revit.GARRILOR.FamilyLoadForm"
        Dim bridge2017Path As String = GetType(UpdateFamilyLoadForm).Assembly.Location
        Dim fileName As String = "2017AddIns.dll"
        Dim updatePath As String = bridge2017Path.Replace("2017Bridge.dll", fileName)
        Dim networkDllFilePath As String
        Dim comm As New CommonRoutines
        ' The network path is looked up before the existence check, so it is computed even when
        ' the file is absent and the path goes unused.
        networkDllFilePath = comm.GetNetworkPathForDll(fileName)
        ' FileSystem.Dir returns an empty string when no file matches updatePath. In that case
        ' only a message box is shown, and GetFileUpdates is never called.
        If FileSystem.Dir(updatePath) = "" Then
            MsgBox("This tool has not been completed yet and will be updated at a later time.")
        Else
            ' The update runs only when a local copy already exists, so this command cannot bring
            ' in a missing library on its own.
            FileRoutines.GetFileUpdates(updatePath, networkDllFilePath)
            Dim hostAssembly As System.Reflection.Assembly = System.Reflection.Assembly.LoadFrom(updatePath)
            Dim toolObject As Object = hostAssembly.CreateInstance(className)
            Dim objType As Type = toolObject.GetType
            Dim parameters(2) As Object
            parameters(0) = revit
            parameters(1) = message
            parameters(2) = elements
            Execute = objType.InvokeMember(
                "Execute",
                Reflection.BindingFlags.InvokeMethod,
                Nothing,
                toolObject,
                parameters)
            ' Copies the tool's message back, only on the branch where the tool ran.
            message = CStr(parameters(1))
        End If
    End Function
#End Region
End Class

''' <summary>
''' Forwarding command for Revit.GARRILOR.AHUWizard that works with three libraries beside the
''' bridge. It checks the main one, passes all three to GetFileUpdates, and then loads only the main
''' one to invoke the tool.
''' </summary>
<Autodesk.Revit.Attributes.Transaction(Autodesk.Revit.Attributes.TransactionMode.Manual)>
<Autodesk.Revit.Attributes.Regeneration(Autodesk.Revit.Attributes.RegenerationOption.Manual)>
<Autodesk.Revit.Attributes.Journaling(Autodesk.Revit.Attributes.JournalingMode.NoCommandData)>
Public Class UpdateAHUWizard
    Implements Autodesk.Revit.UI.IExternalCommand

#Region " Scriptable code here. "
    ''' <summary>
    ''' Returns Failed when the main library is missing. Otherwise it returns the tool's Result and
    ''' message, or the enum's zero value when GetInquiry gives 3.
    ''' </summary>
    Public Function Execute(ByVal revit As Autodesk.Revit.UI.ExternalCommandData, ByRef message As String, ByVal elements As Autodesk.Revit.DB.ElementSet) As Autodesk.Revit.UI.Result Implements Autodesk.Revit.UI.IExternalCommand.Execute
        Dim inquiry As Int32 = FileRoutines.GetInquiry()
        If inquiry = 3 Then Return Nothing
        Dim className As String = "Revit.GARRILOR.AHUWizard"
        ' All three paths come from the same bridge Location. Each differs only in the file name
        ' swapped in below.
        Dim bridge2017Path1 As String = GetType(UpdateAHUWizard).Assembly.Location
        Dim bridge2017Path2 As String = GetType(UpdateAHUWizard).Assembly.Location
        Dim bridge2017Path3 As String = GetType(UpdateAHUWizard).Assembly.Location
        Dim fileName1 As String = "2017AddIns.dll"
        Dim fileName2 As String = "2017AHUCreator.dll"
        Dim fileName3 As String = "2017FormGraph.dll"
        Dim updatePath1 As String = bridge2017Path1.Replace("2017Bridge.dll", fileName1)
        ' For example, "...\Addins\2017Bridge.dll" becomes "...\Addins\2017AHUCreator.dll"; the
        ' third path is built the same way with 2017FormGraph.dll.
        Dim updatePath2 As String = bridge2017Path2.Replace("2017Bridge.dll", fileName2)
        Dim updatePath3 As String = bridge2017Path3.Replace("2017Bridge.dll", fileName3)
        Dim networkDllFilePath1 As String
        Dim networkDllFilePath2 As String
        Dim networkDllFilePath3 As String
        Dim comm As New CommonRoutines
        ' Each library gets its own network path, looked up by its file name.
        networkDllFilePath1 = comm.GetNetworkPathForDll(fileName1)
        networkDllFilePath2 = comm.GetNetworkPathForDll(fileName2)
        networkDllFilePath3 = comm.GetNetworkPathForDll(fileName3)
        ' Only 2017AddIns.dll is checked for existence. The other two files go to GetFileUpdates
        ' whether or not they exist locally.
        If FileSystem.Dir(updatePath1) = "" Then
            MsgBox("Error loading.  Please Verify that the addin has been installed correctly.")
            ' Unlike UpdateFamilyLoadForm, a missing main library is reported to Revit as Failed
            ' rather than left at the default value.
            Return Autodesk.Revit.UI.Result.Failed
        Else
            ' All three updates finish before the main library is loaded, in the order AddIns,
            ' AHUCreator, FormGraph.
            FileRoutines.GetFileUpdates(updatePath1, networkDllFilePath1)
            FileRoutines.GetFileUpdates(updatePath2, networkDllFilePath2)
            FileRoutines.GetFileUpdates(updatePath3, networkDllFilePath3)
            ' Only the main library is loaded explicitly. The other two are updated but not loaded
            ' by this method.
            Dim hostAssembly As System.Reflection.Assembly = System.Reflection.Assembly.LoadFrom(updatePath1)
            Dim toolObject As Object = hostAssembly.CreateInstance(className)
            Dim objType As Type = toolObject.GetType
            Dim parameters(2) As Object
            parameters(0) = revit
            parameters(1) = message
            parameters(2) = elements
            Execute = objType.InvokeMember(
                "Execute",
                Reflection.BindingFlags.InvokeMethod,
                Nothing,
                toolObject,
                parameters)
            ' Passes the wizard's message back to Revit.
            message = CStr(parameters(1))
        End If
    End Function
#End Region
End Class
