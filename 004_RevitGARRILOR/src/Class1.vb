Imports Autodesk.Revit.UI
Imports Autodesk.Revit.DB

''' <summary>
''' Manual transaction mode means Revit opens no transaction for this command, so any transactions
''' are left to the code it calls; the other class carries the same attributes.
''' </summary>
<Autodesk.Revit.Attributes.Transaction(Autodesk.Revit.Attributes.TransactionMode.Manual)>
<Autodesk.Revit.Attributes.Regeneration(Autodesk.Revit.Attributes.RegenerationOption.Manual)>
<Autodesk.Revit.Attributes.Journaling(Autodesk.Revit.Attributes.JournalingMode.UsingCommandData)>
Public Class Updateparametermodifier : Implements IExternalCommand
    ''' <summary>
    ''' Acts as a bridge: it refreshes two sibling DLLs from their network copies, loads one of them
    ''' by path and forwards this call to a class inside it, returning that class's result.
    ''' </summary>
    Public Function Execute(ByVal revit As Autodesk.Revit.UI.ExternalCommandData, ByRef message As String, ByVal elements As Autodesk.Revit.DB.ElementSet) As Autodesk.Revit.UI.Result Implements Autodesk.Revit.UI.IExternalCommand.Execute
        Dim licensetype As Integer
        licensetype = GetInquiry()

        ' A value of 3 from GetInquiry ends the command before any file is touched, and Execute
        ' returns the default Result value.
        If licensetype = 3 Then
            Exit Function
        End If

        Dim aNamespaceDotClass As String = "Revit.GARRILOR.parametermodifier" 'The name of this class. 
        ' Sibling paths come from this assembly's own path by swapping the file name; if this file
        ' isn't named "2017Bridge.dll", Replace changes nothing and the path stays this assembly's
        ' own.
        Dim aDllName As String = GetType(Updateparametermodifier).Assembly.Location.Replace("2017Bridge.dll", "2017ParameterXfmr.dll")
        Dim formGraphDllName As String = GetType(Updateparametermodifier).Assembly.Location.Replace("2017Bridge.dll", "2017FormGraph.dll")
        Dim networkpath2017ParameterXfmr, networkpath2017FormGraph As String
        Dim anassembly As System.Reflection.Assembly
        Dim instance As New CommonRoutines()
        networkpath2017ParameterXfmr = instance.GetNetworkPathForDll("2017ParameterXfmr.dll")
        networkpath2017FormGraph = instance.GetNetworkPathForDll("2017FormGraph.dll")

        ' Both refreshes run before LoadFrom, so the loaded file is the refreshed one; FormGraph
        ' is refreshed here but not loaded.
        FileRoutines.GetFileUpdates(aDllName, networkpath2017ParameterXfmr)
        FileRoutines.GetFileUpdates(formGraphDllName, networkpath2017FormGraph)

        anassembly = System.Reflection.Assembly.LoadFrom(aDllName)
        Dim anObject = anassembly.CreateInstance(aNamespaceDotClass)

        Dim parameters(2) As Object
        parameters(0) = revit
        ' The slot that Execute's signature uses for the message gets the fixed text "RFProjects",
        ' and nothing is read back from it afterward.
        parameters(1) = "RFProjects"
        parameters(2) = elements

        ' Late binding: InvokeMember finds Execute by name on the created object, matches the
        ' three array items to its parameters, and the returned object is converted to Result.
        Dim result As Autodesk.Revit.UI.Result = anObject.GetType.InvokeMember("Execute", Reflection.BindingFlags.InvokeMethod, Nothing, anObject, parameters)

        Return result
    End Function


End Class

<Autodesk.Revit.Attributes.Transaction(Autodesk.Revit.Attributes.TransactionMode.Manual)>
<Autodesk.Revit.Attributes.Regeneration(Autodesk.Revit.Attributes.RegenerationOption.Manual)>
<Autodesk.Revit.Attributes.Journaling(Autodesk.Revit.Attributes.JournalingMode.UsingCommandData)>
Public Class UpdateAshraeViewer : Implements IExternalCommand
    Public Function Execute(revit As ExternalCommandData, ByRef message As String, elements As ElementSet) As Autodesk.Revit.UI.Result Implements Autodesk.Revit.UI.IExternalCommand.Execute
        Dim aNamespaceDotClass As String = "ADNPlugin.Revit.RMEAshraeViewer.AshraeGraphicsCommand"
        Dim aDllName As String = GetType(UpdateAshraeViewer).Assembly.Location.Replace("2017Bridge.dll", "ADNPlugin-RMEAshraeViewer.dll")
        Dim networkpathAshraeViewer As String
        Dim instance As New CommonRoutines()
        networkpathAshraeViewer = instance.GetNetworkPathForDll("ADNPlugin-RMEAshraeViewer.dll")

        ' A failed copy is swallowed, so the existence check below decides whether the command
        ' runs.
        If Not System.IO.File.Exists(aDllName) Then
            Try
                FileCopy(networkpathAshraeViewer, aDllName)
            Catch ex As Exception
                'No copy to be had (off the network): the check below stops the command
            End Try
        End If


        If System.IO.File.Exists(aDllName) Then

            ' Updates are fetched only once a local copy is known to exist.
            FileRoutines.GetFileUpdates(aDllName, networkpathAshraeViewer)

            'if file exists, do the following code

            Dim anassembly As System.Reflection.Assembly
            anassembly = System.Reflection.Assembly.LoadFrom(aDllName)
            Dim anObject = anassembly.CreateInstance(aNamespaceDotClass)

            Dim parameters(2) As Object
            parameters(0) = revit
            ' Reflection writes a ByRef parameter's new value back into its array slot, which is
            ' why the slot is copied back into message after the call.
            parameters(1) = message
            parameters(2) = elements

            Dim result As Autodesk.Revit.UI.Result = anObject.GetType.InvokeMember("Execute", Reflection.BindingFlags.InvokeMethod, Nothing, anObject, parameters)
            message = CStr(parameters(1))

            Return result

        Else
            'file does not exist, stop the program
            Exit Function

        End If
    End Function
End Class
