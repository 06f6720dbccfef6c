' Reads a rebar block reference into its geometric extents, bar count, diameter, unit flag, length
' and hook flag. A length matching either pattern is a formula: its leading number times the
' diameter, converted when the bar's unit matches the imperial setting. Any other length goes
' through ValX with the feet flag. Failures while reading the length or hook leave Length 0 or
' HasHook False.
Imports JTBW_AutoCAD
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports CyriRa.Commons
Imports App.Resources

Namespace RalleVia
Public Class infoRebar
    Inherits BeamItem
    Friend BarCount As Integer
    Friend IsMetric As Boolean
    Friend Diameter As Double
    ''' <summary>
    ''' Return value with Metric ALSO
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property DiameterText()
        Get
            ' Prefixes the metric or imperial rebar symbol to the number, so a metric bar of 16
            ' yields the metric symbol followed by 16.
            Return IIf(IsMetric, Settings_RebarSymbolM, Settings_RebarSymbolI) + Diameter.ToString
        End Get
    End Property

    Friend Length As Double
    Friend IsFormula As Boolean
    Friend HasHook As Boolean

    Public Sub New(ByVal abref As AcadBlockReference)

        Dim eX As Extents3d = abref.BlockReference.GeometricExtents
        Me.StartX = eX.MinPoint.X
        Me.endX = eX.MaxPoint.X
        Me.StartY = eX.MinPoint.Y
        Me.endY = eX.MaxPoint.Y
        Dim Additionaltext As String = abref.GetAttString(LazyStringTable.GetString60())
        Dim Feet As Boolean
        If Additionaltext <> LazyStringTable.GetString44() Then
            Feet = (Additionaltext.Substring(0, 1).ToUpper = LazyStringTable.GetString27())
        End If

        Dim spacing As Double

        ' The spacing is parsed but not kept.
        Call Callbacks.RebarHelpers.ParseRebarText(abref.GetAttString(LazyStringTable.GetString191()), Me.BarCount, Diameter, spacing, IsMetric)
        Additionaltext = abref.GetAttString(LazyStringTable.GetString192())
        Try
            If Additionaltext Like LazyStringTable.GetString62() Or Additionaltext Like LazyStringTable.GetString63() Then
                Me.IsFormula = True : Me.Length = Val(Additionaltext) : Me.Length *= Diameter

                ' Runs when IsMetric equals Settings_Imperial. For example, factor 20 on a metric
                ' 16 bar under imperial settings gives 320 / 25.4, about 12.6.
                If Not (IsMetric Xor Settings_Imperial) Then
                    If Settings_Imperial Then
                        Me.Length /= 25.4
                    Else
                        Me.Length *= 2.54
                    End If
                End If
            Else
                Me.Length = ValX(Additionaltext, Feet)
            End If
        Catch
        End Try
        Try
            Me.HasHook = abref.GetAttString(LazyStringTable.GetString193()).Trim.ToUpper Like LazyStringTable.GetString194()
        Catch

        End Try

    End Sub

End Class
End Namespace
