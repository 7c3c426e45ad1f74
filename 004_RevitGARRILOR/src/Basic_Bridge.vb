' Provides Revit external commands that each hand the work to a tool class in a companion add-ins
' assembly next to this one, plus two commands that only show a form. Each forwarding command
' first calls FileRoutines.GetInquiry and stops when it returns 3. It then builds the companion
' DLL's local path from this assembly's own location and gets a network folder for the DLL through
' CommonRoutines, which reads a key from an INI file chosen by the user's domain. Both paths go to
' FileRoutines.GetFileUpdates, and only then is the assembly loaded and the named tool's Execute
' invoked by reflection, its result becoming the command's result.
#Region " Imports "
Imports System
Imports System.Collections.Generic
Imports System.IO
Imports System.Windows.Forms

Imports Autodesk.Revit
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.ApplicationServices
Imports Autodesk.Revit.DB.Architecture
Imports Autodesk.Revit.DB.ExtensibleStorage
Imports Autodesk.Revit.DB.Mechanical
Imports Autodesk.Revit.UI


#End Region ' Imports

''' <summary>
''' Helpers for reading settings from a shared INI file and for building the network location of an
''' add-in DLL from one of those settings.
''' </summary>
Public Class CommonRoutines
    ''' <summary>
    ''' Returns the text after "[ParameterName]=" on the first matching line of the INI file, or an
    ''' empty string when the file is missing or no line matches.
    ''' </summary>
    Public Function GetValueFromIni(ByVal ParameterName As String) As String

        Dim NetworkBase As String
        Dim strValue As String = ""

        ' The user's domain name, compared in upper case, picks which of two INI files is read;
        ' every other domain falls to the second file.
        If System.Environment.UserDomainName.ToUpper = "GLUMACSH" Then
            NetworkBase = "\\shanghai-server.example\Data\Resource\Standards\Revit\Tools\AddIns\_Installer\RFToolsShanghai.ini"
        Else
            NetworkBase = "\\fileserver.example\Revit\Tools\AddIns\_Installer\RFTools.ini"
        End If

        'Check to see if file exists from where running from all users
        If Dir(NetworkBase, FileAttribute.Normal) <> "" Then

            Dim tmpAllLines() As String
            Dim IniLines As New List(Of String)

            ' The whole file is read at once; the lines are copied into a list and the temporary
            ' array is cleared, so only IniLines is searched.
            tmpAllLines = File.ReadAllLines(NetworkBase)
            IniLines.AddRange(tmpAllLines)
            Array.Clear(tmpAllLines, 0, tmpAllLines.Length)

            For x As Integer = 0 To IniLines.Count - 1
                ' InStr returns the 1-based position of the match or 0, and any nonzero value
                ' counts as True here, so a line matches wherever "[Name]=" appears in it.
                If InStr(IniLines(x), "[" & ParameterName & "]=") Then
                    ' The key part "[Name]=" is Len(Name)+3 characters long, so the value starts
                    ' at character Len(Name)+4; for "Path" and the line "[Path]=X:\Tools\" Mid
                    ' starts at 8 and returns "X:\Tools\". The offset assumes the key begins the
                    ' line.
                    strValue = Mid(IniLines(x), Len(ParameterName) + 4)
                    ' Only the first matching line is used; later duplicates of the same key are
                    ' ignored.
                    Exit For
                End If
            Next
        End If

        Return strValue

    End Function

    ''' <summary>
    ''' Shows a message box and returns True whatever name is passed in.
    ''' </summary>
    Public Function CheckVersionUpdate(ByVal ParameterName As String) As Boolean

        MsgBox("Entering check version.")

        Return True

    End Function


    ''' <summary>
    ''' Builds the network path of a DLL for users in one fixed domain; anywhere else it returns an
    ''' empty string.
    ''' </summary>
    Public Function GetNetworkPathForDll(ByVal myDllName As String) As String


        'Check to see if the user is working on the network or not
        If System.Environment.UserDomainName.ToUpper.Contains("GARNETRA") = False Then
            'if local don't use
            GetNetworkPathForDll = ""
        Else

            ' The INI value and the DLL name are joined with no separator added, so the stored
            ' folder must end with a backslash; if the key is missing the result is just the DLL
            ' name.
            GetNetworkPathForDll = GetValueFromIni("2017AddinsNetworkPath") & myDllName

            Return GetNetworkPathForDll
        End If

    End Function


End Class

''' <summary>
''' Manual transaction mode means Revit opens no transaction for this command, so the tool it
''' forwards to has to start its own before changing the model.
''' </summary>
<Transaction(TransactionMode.Manual)> _
<Regeneration(RegenerationOption.Manual)> _
<Journaling(JournalingMode.UsingCommandData)> _
Public Class UpdateEditKeynotes
    Implements IExternalCommand

    Public Function Execute(revit As ExternalCommandData, ByRef message As String, elements As ElementSet) As Autodesk.Revit.UI.Result Implements IExternalCommand.Execute
        ' The command does nothing more and returns 0, the enum's Succeeded value, when GetInquiry
        ' reports 3.
        Dim inquiry As Integer = FileRoutines.GetInquiry()
        If inquiry = 3 Then Return 0

        'If you want to dump a class from another assembly:
        Dim strNamespace As String = "Revit.GARRILOR.EditKeynotes"
        ' The companion DLL is expected in the same folder as this one; if this assembly's file
        ' name no longer contains "2017Bridge.dll", Replace leaves the path unchanged and it
        ' points back at this file.
        Dim assemblyPath As String = GetType(UpdateEditKeynotes).
        Assembly.Location.Replace("2017Bridge.dll", "2017AddIns.dll")

        Dim myNetworkDir As String
        Dim myCommon As New CommonRoutines

        ' On a machine outside the network domain this is an empty string, and it is passed on to
        ' GetFileUpdates as is.
        myNetworkDir = myCommon.GetNetworkPathForDll("2017AddIns.dll")

        ' The update step runs before LoadFrom, so whatever it does to the local file happens
        ' before this process opens and loads that file.
        FileRoutines.GetFileUpdates(assemblyPath, myNetworkDir)

        ' LoadFrom loads by file path; once an assembly from that path is loaded in the process,
        ' later calls reuse it rather than reading the file again.
        Dim ObjAssembly As System.Reflection.Assembly = System.Reflection.Assembly.LoadFrom(assemblyPath)
        ' CreateInstance needs the full type name including namespace and returns Nothing when no
        ' such type exists, in which case the InvokeMember call below throws.
        Dim ObjInstance As Object = ObjAssembly.CreateInstance(strNamespace)
        ' Late-bound call to the tool's own Execute with the same three arguments. Its Result
        ' comes back boxed; CInt takes the integer value, which converts back to Result on
        ' return. The text the tool leaves in the message slot goes back to the caller.
        Dim args As Object() = {revit, message, elements}
        Dim Ret As Integer = CInt(ObjInstance.GetType.InvokeMember("Execute", System.Reflection.BindingFlags.InvokeMethod, Nothing, ObjInstance, args))
        message = CStr(args(1))
        Return Ret
    End Function

End Class


''' <summary>
''' Forwards to the keynote-database refresh tool in the companion assembly, following the same
''' steps as UpdateEditKeynotes.
''' </summary>
<Transaction(TransactionMode.Manual)> _
<Regeneration(RegenerationOption.Manual)> _
<Journaling(JournalingMode.UsingCommandData)> _
Public Class UpdateRefreshKeynoteDB
    Implements IExternalCommand

    Public Function Execute(revit As ExternalCommandData, ByRef message As String, elements As ElementSet) As Autodesk.Revit.UI.Result Implements IExternalCommand.Execute
        Dim inquiry As Integer = FileRoutines.GetInquiry()
        ' A return of 3 from GetInquiry ends the command here, before any file is updated or
        ' loaded.
        If inquiry = 3 Then Return 0

        'If you want to dump a class from another assembly:
        Dim strNamespace As String = "Revit.GARRILOR.RefreshKeynoteDB"
        Dim assemblyPath As String = GetType(UpdateRefreshKeynoteDB).
        Assembly.Location.Replace("2017Bridge.dll", "2017AddIns.dll")

        Dim myNetworkDir As String
        Dim myCommon As New CommonRoutines

        myNetworkDir = myCommon.GetNetworkPathForDll("2017AddIns.dll")

        FileRoutines.GetFileUpdates(assemblyPath, myNetworkDir)

        Dim ObjAssembly As System.Reflection.Assembly = System.Reflection.Assembly.LoadFrom(assemblyPath)
        Dim ObjInstance As Object = ObjAssembly.CreateInstance(strNamespace)
        Dim args As Object() = {revit, message, elements}
        ' InvokeMember copies any value Execute writes to its ByRef message parameter back into
        ' args(1), which the next line returns to Revit.
        Dim Ret As Integer = CInt(ObjInstance.GetType.InvokeMember("Execute", System.Reflection.BindingFlags.InvokeMethod, Nothing, ObjInstance, args))
        message = CStr(args(1))
        Return Ret
    End Function

End Class


''' <summary>
''' Forwards to the project-folder tool in the companion assembly through the same update, load and
''' invoke sequence.
''' </summary>
<Transaction(TransactionMode.Manual)> _
<Regeneration(RegenerationOption.Manual)> _
<Journaling(JournalingMode.UsingCommandData)> _
Public Class UpdateOpenProjectFolder
    Implements IExternalCommand

    Public Function Execute(revit As ExternalCommandData, ByRef message As String, elements As ElementSet) As Autodesk.Revit.UI.Result Implements IExternalCommand.Execute
        Dim inquiry As Integer = FileRoutines.GetInquiry()
        If inquiry = 3 Then Return 0

        'If you want to dump a class from another assembly:
        Dim strNamespace As String = "Revit.GARRILOR.OpenProjectFolder"
        Dim assemblyPath As String = GetType(UpdateOpenProjectFolder).
        Assembly.Location.Replace("2017Bridge.dll", "2017AddIns.dll")

        Dim myNetworkDir As String
        Dim myCommon As New CommonRoutines

        myNetworkDir = myCommon.GetNetworkPathForDll("2017AddIns.dll")

        ' The local path and the network folder are passed in that order.
        FileRoutines.GetFileUpdates(assemblyPath, myNetworkDir)

        Dim ObjAssembly As System.Reflection.Assembly = System.Reflection.Assembly.LoadFrom(assemblyPath)
        Dim ObjInstance As Object = ObjAssembly.CreateInstance(strNamespace)
        Dim args As Object() = {revit, message, elements}
        Dim Ret As Integer = CInt(ObjInstance.GetType.InvokeMember("Execute", System.Reflection.BindingFlags.InvokeMethod, Nothing, ObjInstance, args))
        message = CStr(args(1))
        Return Ret
    End Function

End Class

''' <summary>
''' Inheriting MarshalByRefObject lets instances be called across application-domain boundaries
''' through a proxy instead of being copied.
''' </summary>
Class AssemblyProxy
    Inherits MarshalByRefObject

    Sub New()

    End Sub

    ''' <summary>
    ''' Only shows a message box.
    ''' </summary>
    Public Sub RunStuff()

        MsgBox("going stuff")

    End Sub
End Class


''' <summary>
''' Forwards to the PowerSuite tool in the companion assembly.
''' </summary>
<Transaction(TransactionMode.Manual)> _
<Regeneration(RegenerationOption.Manual)> _
<Journaling(JournalingMode.UsingCommandData)> _
Public Class UpdatePowerSuite
    Implements IExternalCommand

    Public Function Execute(revit As ExternalCommandData, ByRef message As String, elements As ElementSet) As Autodesk.Revit.UI.Result Implements IExternalCommand.Execute
        Dim inquiry As Integer = FileRoutines.GetInquiry()
        If inquiry = 3 Then Return 0

        'If you want to dump a class from another assembly:
        Dim strNamespace As String = "Revit.GARRILOR.PowerSuite"
        Dim assemblyPath As String = GetType(UpdatePowerSuite).
        Assembly.Location.Replace("2017Bridge.dll", "2017AddIns.dll")

        Dim myNetworkDir As String
        Dim myCommon As New CommonRoutines

        myNetworkDir = myCommon.GetNetworkPathForDll("2017AddIns.dll")

        FileRoutines.GetFileUpdates(assemblyPath, myNetworkDir)

        Dim ObjAssembly As System.Reflection.Assembly = System.Reflection.Assembly.LoadFrom(assemblyPath)
        ' The type name is matched against the loaded assembly; if the companion DLL does not
        ' define it, ObjInstance is Nothing.
        Dim ObjInstance As Object = ObjAssembly.CreateInstance(strNamespace)
        Dim args As Object() = {revit, message, elements}
        Dim Ret As Integer = CInt(ObjInstance.GetType.InvokeMember("Execute", System.Reflection.BindingFlags.InvokeMethod, Nothing, ObjInstance, args))
        message = CStr(args(1))
        Return Ret
    End Function

End Class


''' <summary>
''' Forwards to the database-changes tool in the companion assembly.
''' </summary>
<Transaction(TransactionMode.Manual)> _
<Regeneration(RegenerationOption.Manual)> _
<Journaling(JournalingMode.UsingCommandData)> _
Public Class UpdateRetrieveDBChanges
    Implements IExternalCommand

    Public Function Execute(revit As ExternalCommandData, ByRef message As String, elements As ElementSet) As Autodesk.Revit.UI.Result Implements IExternalCommand.Execute
        Dim inquiry As Integer = FileRoutines.GetInquiry()
        If inquiry = 3 Then Return 0

        'If you want to dump a class from another assembly:
        Dim strNamespace As String = "Revit.GARRILOR.RetrieveDBChanges"
        Dim assemblyPath As String = GetType(UpdateRetrieveDBChanges).
        Assembly.Location.Replace("2017Bridge.dll", "2017AddIns.dll")

        Dim myNetworkDir As String
        Dim myCommon As New CommonRoutines

        myNetworkDir = myCommon.GetNetworkPathForDll("2017AddIns.dll")

        FileRoutines.GetFileUpdates(assemblyPath, myNetworkDir)

        Dim ObjAssembly As System.Reflection.Assembly = System.Reflection.Assembly.LoadFrom(assemblyPath)
        Dim ObjInstance As Object = ObjAssembly.CreateInstance(strNamespace)
        Dim args As Object() = {revit, message, elements}
        Dim Ret As Integer = CInt(ObjInstance.GetType.InvokeMember("Execute", System.Reflection.BindingFlags.InvokeMethod, Nothing, ObjInstance, args))
        message = CStr(args(1))
        Return Ret
    End Function

End Class


''' <summary>
''' Forwards to the circuit-removal tool in the companion assembly.
''' </summary>
<Transaction(TransactionMode.Manual)> _
<Regeneration(RegenerationOption.Manual)> _
<Journaling(JournalingMode.UsingCommandData)> _
Public Class UpdateRemoveFromCkt
    Implements IExternalCommand

    Public Function Execute(revit As ExternalCommandData, ByRef message As String, elements As ElementSet) As Autodesk.Revit.UI.Result Implements IExternalCommand.Execute
        Dim inquiry As Integer = FileRoutines.GetInquiry()
        If inquiry = 3 Then Return 0

        'If you want to dump a class from another assembly:
        Dim strNamespace As String = "Revit.GARRILOR.RemoveFromCkt"
        Dim assemblyPath As String = GetType(UpdateRemoveFromCkt).
        Assembly.Location.Replace("2017Bridge.dll", "2017AddIns.dll")

        Dim myNetworkDir As String
        Dim myCommon As New CommonRoutines

        myNetworkDir = myCommon.GetNetworkPathForDll("2017AddIns.dll")

        FileRoutines.GetFileUpdates(assemblyPath, myNetworkDir)

        Dim ObjAssembly As System.Reflection.Assembly = System.Reflection.Assembly.LoadFrom(assemblyPath)
        Dim ObjInstance As Object = ObjAssembly.CreateInstance(strNamespace)
        Dim args As Object() = {revit, message, elements}
        ' The tool's Execute must take the same three parameters in this order, or the reflective
        ' call fails at run time.
        Dim Ret As Integer = CInt(ObjInstance.GetType.InvokeMember("Execute", System.Reflection.BindingFlags.InvokeMethod, Nothing, ObjInstance, args))
        message = CStr(args(1))
        Return Ret
    End Function

End Class


''' <summary>
''' Forwards to the circuit-merge tool in the companion assembly.
''' </summary>
<Transaction(TransactionMode.Manual)> _
<Regeneration(RegenerationOption.Manual)> _
<Journaling(JournalingMode.UsingCommandData)> _
Public Class UpdateMergeCkts
    Implements IExternalCommand

    Public Function Execute(revit As ExternalCommandData, ByRef message As String, elements As ElementSet) As Autodesk.Revit.UI.Result Implements IExternalCommand.Execute
        Dim inquiry As Integer = FileRoutines.GetInquiry()
        If inquiry = 3 Then Return 0

        'If you want to dump a class from another assembly:
        Dim strNamespace As String = "Revit.GARRILOR.MergeCkts"
        Dim assemblyPath As String = GetType(UpdateMergeCkts).
        Assembly.Location.Replace("2017Bridge.dll", "2017AddIns.dll")

        Dim myNetworkDir As String
        Dim myCommon As New CommonRoutines

        myNetworkDir = myCommon.GetNetworkPathForDll("2017AddIns.dll")

        FileRoutines.GetFileUpdates(assemblyPath, myNetworkDir)

        Dim ObjAssembly As System.Reflection.Assembly = System.Reflection.Assembly.LoadFrom(assemblyPath)
        Dim ObjInstance As Object = ObjAssembly.CreateInstance(strNamespace)
        Dim args As Object() = {revit, message, elements}
        Dim Ret As Integer = CInt(ObjInstance.GetType.InvokeMember("Execute", System.Reflection.BindingFlags.InvokeMethod, Nothing, ObjInstance, args))
        message = CStr(args(1))
        Return Ret
    End Function

End Class


''' <summary>
''' Forwards to the workset-merge tool in the companion assembly.
''' </summary>
<Transaction(TransactionMode.Manual)> _
<Regeneration(RegenerationOption.Manual)> _
<Journaling(JournalingMode.UsingCommandData)> _
Public Class UpdateWorksetMerge
    Implements IExternalCommand

    Public Function Execute(revit As ExternalCommandData, ByRef message As String, elements As ElementSet) As Autodesk.Revit.UI.Result Implements IExternalCommand.Execute
        Dim inquiry As Integer = FileRoutines.GetInquiry()
        If inquiry = 3 Then Return 0

        'If you want to dump a class from another assembly:
        Dim strNamespace As String = "Revit.GARRILOR.WorksetMerge"
        Dim assemblyPath As String = GetType(UpdateWorksetMerge).
        Assembly.Location.Replace("2017Bridge.dll", "2017AddIns.dll")

        Dim myNetworkDir As String
        Dim myCommon As New CommonRoutines

        myNetworkDir = myCommon.GetNetworkPathForDll("2017AddIns.dll")

        FileRoutines.GetFileUpdates(assemblyPath, myNetworkDir)

        Dim ObjAssembly As System.Reflection.Assembly = System.Reflection.Assembly.LoadFrom(assemblyPath)
        Dim ObjInstance As Object = ObjAssembly.CreateInstance(strNamespace)
        Dim args As Object() = {revit, message, elements}
        Dim Ret As Integer = CInt(ObjInstance.GetType.InvokeMember("Execute", System.Reflection.BindingFlags.InvokeMethod, Nothing, ObjInstance, args))
        message = CStr(args(1))
        Return Ret
    End Function

End Class

''' <summary>
''' Forwards to the space and zone tool in the companion assembly.
''' </summary>
<Transaction(TransactionMode.Manual)> _
<Regeneration(RegenerationOption.Manual)> _
<Journaling(JournalingMode.UsingCommandData)> _
Public Class UpdateSpaceAndZoneTools
    Implements IExternalCommand

    Public Function Execute(revit As ExternalCommandData, ByRef message As String, elements As ElementSet) As Autodesk.Revit.UI.Result Implements IExternalCommand.Execute
        Dim inquiry As Integer = FileRoutines.GetInquiry()
        If inquiry = 3 Then Return 0

        'If you want to dump a class from another assembly:
        Dim strNamespace As String = "Revit.GARRILOR.SpaceAndZoneTools"
        Dim assemblyPath As String = GetType(UpdateSpaceAndZoneTools).
        Assembly.Location.Replace("2017Bridge.dll", "2017AddIns.dll")

        Dim myNetworkDir As String
        Dim myCommon As New CommonRoutines

        myNetworkDir = myCommon.GetNetworkPathForDll("2017AddIns.dll")

        FileRoutines.GetFileUpdates(assemblyPath, myNetworkDir)

        Dim ObjAssembly As System.Reflection.Assembly = System.Reflection.Assembly.LoadFrom(assemblyPath)
        Dim ObjInstance As Object = ObjAssembly.CreateInstance(strNamespace)
        Dim args As Object() = {revit, message, elements}
        Dim Ret As Integer = CInt(ObjInstance.GetType.InvokeMember("Execute", System.Reflection.BindingFlags.InvokeMethod, Nothing, ObjInstance, args))
        message = CStr(args(1))
        Return Ret
    End Function

End Class

''' <summary>
''' Forwards to the window-copy tool in the companion assembly.
''' </summary>
<Transaction(TransactionMode.Manual)> _
<Regeneration(RegenerationOption.Manual)> _
<Journaling(JournalingMode.UsingCommandData)> _
Public Class UpdateRaytraceCopyWindows
    Implements IExternalCommand

    Public Function Execute(revit As ExternalCommandData, ByRef message As String, elements As ElementSet) As Autodesk.Revit.UI.Result Implements IExternalCommand.Execute
        Dim inquiry As Integer = FileRoutines.GetInquiry()
        If inquiry = 3 Then Return 0

        'If you want to dump a class from another assembly:
        Dim strNamespace As String = "Revit.GARRILOR.RaytraceCopyWindows"
        Dim assemblyPath As String = GetType(UpdateRaytraceCopyWindows).
        Assembly.Location.Replace("2017Bridge.dll", "2017AddIns.dll")

        Dim myNetworkDir As String
        Dim myCommon As New CommonRoutines

        myNetworkDir = myCommon.GetNetworkPathForDll("2017AddIns.dll")

        FileRoutines.GetFileUpdates(assemblyPath, myNetworkDir)

        Dim ObjAssembly As System.Reflection.Assembly = System.Reflection.Assembly.LoadFrom(assemblyPath)
        Dim ObjInstance As Object = ObjAssembly.CreateInstance(strNamespace)
        Dim args As Object() = {revit, message, elements}
        Dim Ret As Integer = CInt(ObjInstance.GetType.InvokeMember("Execute", System.Reflection.BindingFlags.InvokeMethod, Nothing, ObjInstance, args))
        message = CStr(args(1))
        Return Ret
    End Function

End Class


''' <summary>
''' Shows the license-information form and returns without touching the model.
''' </summary>
<Transaction(TransactionMode.Manual)> _
<Regeneration(RegenerationOption.Manual)> _
<Journaling(JournalingMode.UsingCommandData)> _
Public Class UpdateLicenseInfo
    Implements IExternalCommand

    Public Function Execute(revit As ExternalCommandData, ByRef message As String, elements As ElementSet) As Autodesk.Revit.UI.Result Implements IExternalCommand.Execute
        ' Never assigned, so the command returns the enum's default zero value, Succeeded, once
        ' the form closes.
        Dim commandResult As Autodesk.Revit.UI.Result

        Dim myRFLicInfo As LicenseInfoForm
        myRFLicInfo = New LicenseInfoForm

        ' ShowDialog blocks until the user closes the form; a form shown this way is not disposed
        ' on close, so it is disposed explicitly afterwards.
        myRFLicInfo.ShowDialog()
        myRFLicInfo.Dispose()
        Return commandResult

    End Function


End Class

''' <summary>
''' Shows the options form as a modal dialog and returns once it is closed.
''' </summary>
<Transaction(TransactionMode.Manual)> _
<Regeneration(RegenerationOption.Manual)> _
<Journaling(JournalingMode.UsingCommandData)> _
Public Class ConfigureToolbar
    Implements IExternalCommand

    Public Function Execute(revit As ExternalCommandData, ByRef message As String, elements As ElementSet) As Autodesk.Revit.UI.Result Implements IExternalCommand.Execute
        ' Left at its default, so the command reports the zero value of Result.
        Dim commandResult As Autodesk.Revit.UI.Result

        Dim myRFOptionsWindow As RFOptionsForm
        myRFOptionsWindow = New RFOptionsForm

        myRFOptionsWindow.ShowDialog()
        myRFOptionsWindow.Dispose()
        Return commandResult

    End Function
End Class

''' <summary>
''' Forwards to the reference-database tool in the companion assembly.
''' </summary>
<Transaction(TransactionMode.Manual)> _
<Regeneration(RegenerationOption.Manual)> _
<Journaling(JournalingMode.UsingCommandData)> _
Public Class UpdateReferenceDB
    Implements IExternalCommand

    Public Function Execute(revit As ExternalCommandData, ByRef message As String, elements As ElementSet) As Autodesk.Revit.UI.Result Implements IExternalCommand.Execute
        Dim inquiry As Integer = FileRoutines.GetInquiry()
        If inquiry = 3 Then Return 0

        'If you want to dump a class from another assembly:
        Dim strNamespace As String = "Revit.GARRILOR.ReferenceDB"
        Dim assemblyPath As String = GetType(UpdateReferenceDB).
        Assembly.Location.Replace("2017Bridge.dll", "2017AddIns.dll")

        Dim myNetworkDir As String
        Dim myCommon As New CommonRoutines

        myNetworkDir = myCommon.GetNetworkPathForDll("2017AddIns.dll")

        FileRoutines.GetFileUpdates(assemblyPath, myNetworkDir)

        Dim ObjAssembly As System.Reflection.Assembly = System.Reflection.Assembly.LoadFrom(assemblyPath)
        Dim ObjInstance As Object = ObjAssembly.CreateInstance(strNamespace)
        Dim args As Object() = {revit, message, elements}
        Dim Ret As Integer = CInt(ObjInstance.GetType.InvokeMember("Execute", System.Reflection.BindingFlags.InvokeMethod, Nothing, ObjInstance, args))
        message = CStr(args(1))
        Return Ret
    End Function

End Class

''' <summary>
''' One of three commands that drive the same MultiTag class; they differ only in the text passed in
''' the message slot.
''' </summary>
<Transaction(TransactionMode.Manual)> _
<Regeneration(RegenerationOption.Manual)> _
<Journaling(JournalingMode.UsingCommandData)> _
Public Class UpdateMultiTagMechHex
    Implements IExternalCommand

    Public Function Execute(revit As ExternalCommandData, ByRef message As String, elements As ElementSet) As Autodesk.Revit.UI.Result Implements IExternalCommand.Execute
        Dim inquiry As Integer = FileRoutines.GetInquiry()
        If inquiry = 3 Then Return 0

        'If you want to dump a class from another assembly:
        Dim strNamespace As String = "Revit.GARRILOR.MultiTag"
        Dim assemblyPath As String = GetType(UpdateMultiTagMechHex).
        Assembly.Location.Replace("2017Bridge.dll", "2017AddIns.dll")

        Dim myNetworkDir As String
        Dim myCommon As New CommonRoutines

        myNetworkDir = myCommon.GetNetworkPathForDll("2017AddIns.dll")

        FileRoutines.GetFileUpdates(assemblyPath, myNetworkDir)

        Dim ObjAssembly As System.Reflection.Assembly = System.Reflection.Assembly.LoadFrom(assemblyPath)
        Dim ObjInstance As Object = ObjAssembly.CreateInstance(strNamespace)
        ' The literal "MechHex" takes the place of Revit's message, so the tool can tell which
        ' command called it; the args array is not kept, so any message the tool writes back is
        ' discarded.
        Dim Ret As Integer = CInt(ObjInstance.GetType.InvokeMember("Execute", System.Reflection.BindingFlags.InvokeMethod, Nothing, ObjInstance, New Object() {revit, "MechHex", elements}))
        Return Ret
    End Function

End Class

''' <summary>
''' Drives the shared MultiTag tool with its own selector text.
''' </summary>
<Transaction(TransactionMode.Manual)> _
<Regeneration(RegenerationOption.Manual)> _
<Journaling(JournalingMode.UsingCommandData)> _
Public Class UpdateMultiTagMechKey
    Implements IExternalCommand

    Public Function Execute(revit As ExternalCommandData, ByRef message As String, elements As ElementSet) As Autodesk.Revit.UI.Result Implements IExternalCommand.Execute
        Dim inquiry As Integer = FileRoutines.GetInquiry()
        If inquiry = 3 Then Return 0

        'If you want to dump a class from another assembly:
        Dim strNamespace As String = "Revit.GARRILOR.MultiTag"
        Dim assemblyPath As String = GetType(UpdateMultiTagMechKey).
        Assembly.Location.Replace("2017Bridge.dll", "2017AddIns.dll")

        Dim myNetworkDir As String
        Dim myCommon As New CommonRoutines

        myNetworkDir = myCommon.GetNetworkPathForDll("2017AddIns.dll")

        FileRoutines.GetFileUpdates(assemblyPath, myNetworkDir)

        Dim ObjAssembly As System.Reflection.Assembly = System.Reflection.Assembly.LoadFrom(assemblyPath)
        Dim ObjInstance As Object = ObjAssembly.CreateInstance(strNamespace)
        ' Passes "MechKey" as the selector in the message position; nothing the tool writes there
        ' reaches Revit.
        Dim Ret As Integer = CInt(ObjInstance.GetType.InvokeMember("Execute", System.Reflection.BindingFlags.InvokeMethod, Nothing, ObjInstance, New Object() {revit, "MechKey", elements}))
        Return Ret
    End Function

End Class

''' <summary>
''' Drives the shared MultiTag tool with its own selector text.
''' </summary>
<Transaction(TransactionMode.Manual)> _
<Regeneration(RegenerationOption.Manual)> _
<Journaling(JournalingMode.UsingCommandData)> _
Public Class UpdateMultiTagLight2
    Implements IExternalCommand

    Public Function Execute(revit As ExternalCommandData, ByRef message As String, elements As ElementSet) As Autodesk.Revit.UI.Result Implements IExternalCommand.Execute
        Dim inquiry As Integer = FileRoutines.GetInquiry()
        If inquiry = 3 Then Return 0

        'If you want to dump a class from another assembly:
        Dim strNamespace As String = "Revit.GARRILOR.MultiTag"
        Dim assemblyPath As String = GetType(UpdateMultiTagLight2).
        Assembly.Location.Replace("2017Bridge.dll", "2017AddIns.dll")

        Dim myNetworkDir As String
        Dim myCommon As New CommonRoutines

        myNetworkDir = myCommon.GetNetworkPathForDll("2017AddIns.dll")

        FileRoutines.GetFileUpdates(assemblyPath, myNetworkDir)

        Dim ObjAssembly As System.Reflection.Assembly = System.Reflection.Assembly.LoadFrom(assemblyPath)
        Dim ObjInstance As Object = ObjAssembly.CreateInstance(strNamespace)
        ' Passes "Light2" as the selector; the tool's integer result is returned as this command's
        ' Result.
        Dim Ret As Integer = CInt(ObjInstance.GetType.InvokeMember("Execute", System.Reflection.BindingFlags.InvokeMethod, Nothing, ObjInstance, New Object() {revit, "Light2", elements}))
        Return Ret
    End Function

End Class
