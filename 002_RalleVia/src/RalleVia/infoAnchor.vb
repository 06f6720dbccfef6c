' Reads an anchor block reference into a position, a size and a fixed flag. A unit attribute whose
' first letter matches a table letter makes the size read in feet. Size text matching either
' pattern is fixed, keeping its leading number. Numeric text goes through ValX. Anything else
' falls back to size 20, fixed, and shows a message.
Imports JTBW_AutoCAD
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports CyriRa.Commons
Imports App.Resources

Namespace RalleVia
Public Class infoAnchor
    Friend Position As Point3d
    Friend Size As Double
    Friend IsFixed As Boolean

    Public Sub New(ByVal abref As AcadBlockReference)
        Dim Additionaltext As String
        Additionaltext = abref.GetAttString(LazyStringTable.GetString60())
        Dim IsFeet As Boolean = False
        If Additionaltext <> LazyStringTable.GetString44() Then
            IsFeet = (Additionaltext.Substring(0, 1).ToUpper = LazyStringTable.GetString27())
        End If

        Additionaltext = abref.GetAttString(LazyStringTable.GetString61()).ToUpper

        If Additionaltext Like LazyStringTable.GetString62() Or Additionaltext Like LazyStringTable.GetString63() Then
            IsFixed = True
            ' Val reads only the leading number of the text.
            Size = Val(Additionaltext)
        ElseIf Additionaltext <> LazyStringTable.GetString44() Then
            If IsNumeric(Additionaltext) Then

                Me.Size = ValX(Additionaltext, IsFeet)

            Else
                Me.Size = 20 : IsFixed = True
                MessageBoxShow(LazyStringTable.GetString64() & Additionaltext & LazyStringTable.GetString65())
            End If
        End If

        Me.Position = abref.BlockReference.Position

    End Sub
End Class
End Namespace
