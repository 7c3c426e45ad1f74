' Stand-in of the tools library's Parameter Linker (2017AddIns.dll): reports the mode it got.
Public Class PLinker
    Public Function Execute(revit As Autodesk.Revit.UI.ExternalCommandData, message As String, elements As Autodesk.Revit.DB.ElementSet) As Autodesk.Revit.UI.Result
        Console.WriteLine("PLinker stand-in ran with mode: " & message)
        Return Autodesk.Revit.UI.Result.Succeeded
    End Function
End Class
