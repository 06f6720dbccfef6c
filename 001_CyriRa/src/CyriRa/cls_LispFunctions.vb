' Declares an empty class in the CyriRa namespace, with no members.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.EditorInput
Namespace CyriRa
Public Class cls_LispFunctions
End Class
End Namespace
