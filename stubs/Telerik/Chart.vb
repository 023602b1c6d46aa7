' Replacement for Telerik UI for ASP.NET AJAX, which no registry serves: the chart. A chart is a
' renderer, so this is a plain stand-in: it keeps the series, items, axes and marked zones that
' the pages set and shows the series values as a table.
Imports System.Drawing

Namespace Telerik.Charting.Styles

    Public Enum FillType
        Solid
        Gradient
        Hatch
        Image
    End Enum

    Public Enum ChartValueFormat
        NotSet
        Numeric
        NumericNoDecimals
        ShortDate
        ShortDate1
        ShortTime
        ShortTimeLong
        ShortTimeAMPM
        FullDateTime
    End Enum

    ''' <summary>A length in pixels.</summary>
    Public Class Unit
        Public ReadOnly Property Value As Double
        Private Sub New(ByVal v As Double)
            Value = v
        End Sub
        Public Shared Function Pixel(ByVal v As Double) As Unit
            Return New Unit(v)
        End Function
    End Class

    Public Class Margins
        Public Property Top As Unit
        Public Property Bottom As Unit
        Public Property Left As Unit
        Public Property Right As Unit
    End Class

    Public Class Dimensions
        Public ReadOnly Property Margins As New Margins
        Public Property AutoSize As Boolean
        Public Property Width As Double
        Public Property Height As Double
        Public Sub SetDimensions(ByVal width As Double, ByVal height As Double)
            Me.Width = width
            Me.Height = height
        End Sub
    End Class

    Public Class FillStyle
        Public Property FillType As FillType
        Public Property MainColor As Color
    End Class

    Public Class Border
        Public Property Color As Color
    End Class

    Public Class GridLines
        Public Property Visible As Boolean = True
        Public Property Color As Color
    End Class

    Public Class LabelAppearance
        Public Property RotationAngle As Integer
    End Class

    Public Class AxisAppearance
        Public ReadOnly Property LabelAppearance As New LabelAppearance
        Public ReadOnly Property MajorGridLines As New GridLines
        Public ReadOnly Property MinorGridLines As New GridLines
        Public Property ValueFormat As ChartValueFormat
        Public Property CustomFormat As String = ""
    End Class

    Public Class PointMark
        Public ReadOnly Property Dimensions As New Dimensions
        Public ReadOnly Property FillStyle As New FillStyle
        Public ReadOnly Property Border As New Border
    End Class

    Public Class SeriesAppearance
        Public ReadOnly Property Border As New Border
        Public ReadOnly Property FillStyle As New FillStyle
        Public ReadOnly Property PointMark As New PointMark
        Public Property ShowLabels As Boolean = True
    End Class

    Public Class AreaAppearance
        Public ReadOnly Property Dimensions As New Dimensions
        Public ReadOnly Property FillStyle As New FillStyle
        Public ReadOnly Property Border As New Border
        Public Property Visible As Boolean = True
    End Class

End Namespace

Namespace Telerik.Charting

    Public Enum ChartSeriesType
        Bar
        Line
        Area
        Point
    End Enum

    Public Class ChartSeriesItem
        Public Property XValue As Double
        Public Property YValue As Double
        Public Sub New(ByVal x As Double, ByVal y As Double)
            XValue = x
            YValue = y
        End Sub
    End Class

    Public Class ChartSeries
        Public Property Name As String = ""
        Public Property Type As ChartSeriesType
        Public ReadOnly Property Appearance As New Styles.SeriesAppearance
        Public ReadOnly Property Items As New List(Of ChartSeriesItem)
        Public Sub AddItem(ByVal item As ChartSeriesItem)
            Items.Add(item)
        End Sub
        Public Sub Clear()
            Items.Clear()
        End Sub
    End Class

    Public Class TextBlock
        Public Property Text As String = ""
    End Class

    Public Class ChartAxisItem
        Public Property Value As Double
        Public ReadOnly Property TextBlock As New TextBlock
    End Class

    Public Class ChartAxis
        Public Property AutoScale As Boolean = True
        Public Property IsZeroBased As Boolean = True
        Public ReadOnly Property Appearance As New Styles.AxisAppearance
        Public ReadOnly Property Items As New List(Of ChartAxisItem)

        Public Sub Clear()
            Items.Clear()
        End Sub

        ''' <summary>The axis items from minValue to maxValue in steps of stepValue.</summary>
        Public Sub AddRange(ByVal minValue As Double, ByVal maxValue As Double, ByVal stepValue As Double)
            Dim n As Integer = CInt(Math.Floor((maxValue - minValue) / stepValue + 0.000001))
            For i As Integer = 0 To n
                Dim it As New ChartAxisItem With {.Value = minValue + i * stepValue}
                it.TextBlock.Text = FormatValue(it.Value)
                Items.Add(it)
            Next
        End Sub

        ''' <summary>A value as the axis shows it: a date (OLE Automation) or a number, by ValueFormat.</summary>
        Public Function FormatValue(ByVal value As Double) As String
            Select Case Appearance.ValueFormat
                Case Styles.ChartValueFormat.ShortDate, Styles.ChartValueFormat.ShortDate1 : Return Date.FromOADate(value).ToString("dd/MM")
                Case Styles.ChartValueFormat.ShortTime, Styles.ChartValueFormat.ShortTimeLong : Return Date.FromOADate(value).ToString("ddd HH:mm")
                Case Styles.ChartValueFormat.ShortTimeAMPM : Return Date.FromOADate(value).ToString("hh:mm tt")
                Case Styles.ChartValueFormat.FullDateTime : Return Date.FromOADate(value).ToString("g")
                Case Styles.ChartValueFormat.NumericNoDecimals : Return value.ToString("N0")
                Case Else : Return value.ToString
            End Select
        End Function
    End Class

    Public Class ChartMarkedZone
        Public Property ValueStartY As Double
        Public Property ValueEndY As Double
        Public ReadOnly Property Appearance As New Styles.AreaAppearance
    End Class

    Public Class ChartPlotArea
        Public ReadOnly Property Appearance As New Styles.AreaAppearance
        Public ReadOnly Property XAxis As New ChartAxis
        Public ReadOnly Property YAxis As New ChartAxis
        Public ReadOnly Property MarkedZones As New List(Of ChartMarkedZone)
    End Class

    Public Class ChartTitle
        Public Property Visible As Boolean = True
        Public ReadOnly Property Appearance As New Styles.AreaAppearance
    End Class

    Public Class ChartLegend
        Public Property Visible As Boolean = True
        Public ReadOnly Property Appearance As New Styles.AreaAppearance
    End Class

End Namespace

Namespace Telerik.Web.UI

    ''' <summary>Stand-in for the chart: renders its series values as a table.</summary>
    Public Class RadChart
        Inherits WebControl

        Public Event BeforeLayout(ByVal sender As Object, ByVal e As EventArgs)
        Public Property IntelligentLabelsEnabled As Boolean
        Public ReadOnly Property ChartTitle As New Charting.ChartTitle
        Public ReadOnly Property Legend As New Charting.ChartLegend
        Public ReadOnly Property PlotArea As New Charting.ChartPlotArea
        Public ReadOnly Property Series As New List(Of Charting.ChartSeries)

        Public Sub New()
            MyBase.New(HtmlTextWriterTag.Div)
        End Sub

        ''' <summary>
        ''' Unlike Telerik's RadChart, which draws the chart as an image, this stub writes only a
        ''' table with one row for each item of every series (the X value formatted by the X axis,
        ''' the Y value unformatted), then the Y axis items' texts and each marked zone's start and
        ''' end values. Titles, the legend, colours, dimensions, series types and label settings are
        ''' kept but never drawn.
        ''' </summary>
        Protected Overrides Sub RenderContents(ByVal writer As HtmlTextWriter)
            RaiseEvent BeforeLayout(Me, EventArgs.Empty)
            writer.Write("<table class=""chartValues"">")
            For Each s As Charting.ChartSeries In Series
                For Each it As Charting.ChartSeriesItem In s.Items
                    writer.Write("<tr><td>{0}</td><td>{1}</td></tr>", HttpUtility.HtmlEncode(PlotArea.XAxis.FormatValue(it.XValue)), it.YValue)
                Next
            Next
            writer.Write("</table>")
            If PlotArea.YAxis.Items.Count > 0 Then
                writer.Write("<div class=""chartAxisY"">{0}</div>", HttpUtility.HtmlEncode(String.Join(" ", PlotArea.YAxis.Items.Select(Function(i) i.TextBlock.Text))))
            End If
            For Each z As Charting.ChartMarkedZone In PlotArea.MarkedZones
                writer.Write("<div class=""chartMarkedZone"">{0} - {1}</div>", z.ValueStartY, z.ValueEndY)
            Next
        End Sub
    End Class

End Namespace
