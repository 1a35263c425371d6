' Stand-in for the third-party trend chart control, written from its callers so that ELH
' (001_ELH) builds and runs here. A plain drawing, not a rebuild of the control.
' The chart: it keeps the points of its variables and draws its tracks, bands, lines, labels
' and the data cursor, which the left mouse button drags over the plot area.

Public Class Trend
    Inherits Control

    ''' <summary>Raised at each move of the data cursor; X is an OLE date.</summary>
    Public Event cstDataCursorChanged(ByVal X As Double)

    Private dragging As Boolean

    Public Sub New()
        SetStyle(ControlStyles.OptimizedDoubleBuffer Or ControlStyles.AllPaintingInWmPaint Or
                 ControlStyles.UserPaint Or ControlStyles.ResizeRedraw, True)
    End Sub

    Public ReadOnly Property Tracks As New List(Of TrackItem)
    Public ReadOnly Property Vars As New List(Of VarItem)
    Public ReadOnly Property XBands As New List(Of BandItem)

    ' Plot area, as fractions of the control size.
    Public Property AreaLeft As Double = 0.1#
    Public Property AreaTop As Double = 0.05#
    Public Property AreaWidth As Double = 0.8#
    Public Property AreaHeight As Double = 0.8#

    ' Full and shown time range, OLE dates.
    Public Property XMin As Double = 0.0#
    Public Property XMax As Double = 1.0#
    Public Property XDisplayMin As Double = 0.0#
    Public Property XDisplayMax As Double = 1.0#

    ' Read back with CDate by the program, so the current culture's general date and time.
    Public Property XLabelFormat As String = "G"
    Public Property XLabelFont As Font = DefaultFont
    Public Property XLabelColor As Color = Color.Black

    Public Property GridColor As Color = Color.Silver
    Public Property GridVisible As Boolean = False

    Public Property DataCursorX As Double = -1
    Public Property DataCursorColor As Color = Color.Black
    Public Property DataCursorWindowtext As String
    Public Property DataCursorWindowtextFont As Font = DefaultFont
    Public Property DataCursorMode As Short
    Public Property DataCursorStyle As Short

    Public Property BorderColor As Color = Color.Black
    Public Property BorderLight As Color = Color.White
    Public Property BorderShadow As Color = Color.Gray
    Public Property BorderWidth As Integer
    Public Property BufferSize As Integer
    Public Property DigitalFont As Font = DefaultFont
    Public Property EnablePanning As Boolean
    Public Property EnableTrackSizing As Boolean
    Public Property GridMove As Boolean
    Public Property InLineWidth As Integer
    Public Property OutLineWidth As Integer
    Public Property StatEnabled As Boolean
    Public Property SweepLineColor As Color = Color.Black
    Public Property TrackBorder As Integer
    Public Property XSliderVisible As Boolean

    ''' <summary>Adds a point to the variable at position varIndex of Vars; no such variable, no point.</summary>
    Public Sub cstAddXY(ByVal varIndex As Integer, ByVal x As Double, ByVal y As Double)
        If varIndex < 0 Or varIndex >= Vars.Count Then Exit Sub
        Vars(varIndex).Xs.Add(x)
        Vars(varIndex).Ys.Add(y)
    End Sub

    Public Sub cstClearAll()
        For Each v As VarItem In Vars
            v.Xs.Clear()
            v.Ys.Clear()
        Next
        Invalidate()
    End Sub

    ''' <summary>Value of variable varIndex at DataCursorX.</summary>
    Public Function cstCursorValue(ByVal varIndex As Integer) As Double
        If varIndex < 0 Or varIndex >= Vars.Count Then Return 0
        Return Vars(varIndex).ValueAt(DataCursorX)
    End Function

    Public Sub cstSetXDisplay(ByVal min As Double, ByVal max As Double)
        XDisplayMin = min
        XDisplayMax = max
        Invalidate()
    End Sub

    Public Sub cstRedrawDynamic()
        Invalidate()
    End Sub

    ''' <summary>A new bitmap of the chart as it is drawn on screen.</summary>
    Public ReadOnly Property Image As Bitmap
        Get
            Dim bmp As New Bitmap(Math.Max(1, Width), Math.Max(1, Height))
            Using g As Graphics = Graphics.FromImage(bmp)
                Draw(g)
            End Using
            Return bmp
        End Get
    End Property

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        Draw(e.Graphics)
        MyBase.OnPaint(e)
    End Sub

    Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
        If e.Button = MouseButtons.Left AndAlso PlotArea().Contains(e.X, e.Y) Then
            dragging = True
            MoveCursor(e.X)
        End If
        MyBase.OnMouseDown(e)
    End Sub

    Protected Overrides Sub OnMouseMove(ByVal e As MouseEventArgs)
        If dragging Then MoveCursor(e.X)
        MyBase.OnMouseMove(e)
    End Sub

    Protected Overrides Sub OnMouseUp(ByVal e As MouseEventArgs)
        If e.Button = MouseButtons.Left Then dragging = False
        MyBase.OnMouseUp(e)
    End Sub

    ' Puts the cursor at the time under pixel column px, kept inside the plot area.
    Private Sub MoveCursor(ByVal px As Integer)
        Dim plot As RectangleF = PlotArea()
        Dim x As Single = Math.Min(Math.Max(px, plot.Left), plot.Right)
        DataCursorX = XDisplayMin + (x - plot.Left) / plot.Width * (XDisplayMax - XDisplayMin)
        RaiseEvent cstDataCursorChanged(DataCursorX)
        Invalidate()
    End Sub

    Private Function PlotArea() As RectangleF
        Return New RectangleF(CSng(AreaLeft * Width), CSng(AreaTop * Height),
                              CSng(AreaWidth * Width), CSng(AreaHeight * Height))
    End Function

    Private Function XToPixel(ByVal x As Double, ByVal plot As RectangleF) As Single
        Return CSng(plot.Left + (x - XDisplayMin) / (XDisplayMax - XDisplayMin) * plot.Width)
    End Function

    ' The scale's DisplayMin..DisplayMax fills its StartPos..StopPos of the track, bottom up.
    Private Function YToPixel(ByVal y As Double, ByVal sc As ScaleItem, ByVal r As RectangleF) As Single
        Dim f As Double = sc.StartPos + (y - sc.DisplayMin) / (sc.DisplayMax - sc.DisplayMin) * (sc.StopPos - sc.StartPos)
        Return CSng(r.Bottom - f * r.Height)
    End Function

    Private Sub Draw(ByVal g As Graphics)
        g.Clear(BackColor)
        If BorderWidth > 0 Then
            Using p As New Pen(BorderColor, BorderWidth)
                g.DrawRectangle(p, BorderWidth / 2.0F, BorderWidth / 2.0F, Width - BorderWidth, Height - BorderWidth)
            End Using
        End If
        Dim plot As RectangleF = PlotArea()
        If plot.Width < 1 Or plot.Height < 1 Or XDisplayMax <= XDisplayMin Then Exit Sub

        ' Evenly spaced times for the labels, as many as fit.
        Dim labelWidth As Single = g.MeasureString(Format$(Date.FromOADate(XDisplayMax), XLabelFormat), XLabelFont).Width
        Dim n As Integer = Math.Min(Math.Max(CInt(Math.Floor(plot.Width / (labelWidth + 20))) + 1, 2), 8)
        Dim ticks(n - 1) As Double
        For i As Integer = 0 To n - 1
            ticks(i) = XDisplayMin + i * (XDisplayMax - XDisplayMin) / (n - 1)
        Next

        g.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
        For k As Integer = 0 To Tracks.Count - 1
            DrawTrack(g, k, plot, ticks)
        Next

        Using b As New SolidBrush(XLabelColor)
            For Each t As Double In ticks
                Dim s As String = Format$(Date.FromOADate(t), XLabelFormat)
                Dim size As SizeF = g.MeasureString(s, XLabelFont)
                Dim x As Single = Math.Max(0, Math.Min(XToPixel(t, plot) - size.Width / 2, Width - size.Width))
                g.DrawString(s, XLabelFont, b, x, plot.Bottom + 4)
            Next
        End Using

        If DataCursorX <> -1 And DataCursorX >= XDisplayMin And DataCursorX <= XDisplayMax Then
            Dim cx As Single = XToPixel(DataCursorX, plot)
            Using p As New Pen(DataCursorColor)
                g.DrawLine(p, cx, plot.Top, cx, plot.Bottom)
                If Not String.IsNullOrEmpty(DataCursorWindowtext) Then
                    Dim size As SizeF = g.MeasureString(DataCursorWindowtext, DataCursorWindowtextFont)
                    Dim box As New RectangleF(cx + 6, plot.Top + 4, size.Width + 6, size.Height + 4)
                    If box.Right > Width Then box.X = cx - 6 - box.Width
                    g.FillRectangle(Brushes.White, box)
                    g.DrawRectangle(p, box.X, box.Y, box.Width, box.Height)
                    Using b As New SolidBrush(DataCursorColor)
                        g.DrawString(DataCursorWindowtext, DataCursorWindowtextFont, b, box.X + 3, box.Y + 2)
                    End Using
                End If
            End Using
        End If
    End Sub

    ' Track k: background, bands, grid and its variables' lines clipped to it, then its frame,
    ' time tics and the labels of its first scale.
    Private Sub DrawTrack(ByVal g As Graphics, ByVal k As Integer, ByVal plot As RectangleF, ByVal ticks As Double())
        Dim trk As TrackItem = Tracks(k)
        Dim r As New RectangleF(plot.Left, CSng(plot.Top + trk.StartPos * plot.Height),
                                plot.Width, CSng((trk.StopPos - trk.StartPos) * plot.Height))
        If r.Height <= 0 Then Exit Sub
        Dim sc As ScaleItem = Nothing
        If trk.Scales.Count > 0 AndAlso trk.Scales(0).DisplayMax <> trk.Scales(0).DisplayMin Then sc = trk.Scales(0)
        Dim majors As Integer = 0
        If sc IsNot Nothing Then majors = Math.Max(sc.MajorTicNum, 2)

        Using b As New SolidBrush(trk.BackColor)
            g.FillRectangle(b, r)
        End Using
        Dim saved As Drawing2D.GraphicsState = g.Save()
        g.SetClip(r)

        For Each band As BandItem In XBands
            Dim x1 As Double = Math.Max(band.StartValue, XDisplayMin)
            Dim x2 As Double = Math.Min(band.StopValue, XDisplayMax)
            If x2 > x1 Then
                Using b As New SolidBrush(band.Color)
                    g.FillRectangle(b, XToPixel(x1, plot), r.Top, XToPixel(x2, plot) - XToPixel(x1, plot), r.Height)
                End Using
            End If
        Next

        If GridVisible Then
            Using p As New Pen(GridColor)
                For Each t As Double In ticks
                    g.DrawLine(p, XToPixel(t, plot), r.Top, XToPixel(t, plot), r.Bottom)
                Next
                For i As Integer = 0 To majors - 1
                    Dim y As Single = YToPixel(sc.DisplayMin + i * (sc.DisplayMax - sc.DisplayMin) / (majors - 1), sc, r)
                    g.DrawLine(p, r.Left, y, r.Right, y)
                Next
            End Using
        End If

        If sc IsNot Nothing Then
            For Each v As VarItem In Vars
                If v.Visible And v.TrackID = k Then DrawVar(g, v, sc, plot, r)
            Next
        End If
        g.Restore(saved)

        Using p As New Pen(trk.XTicColor)
            g.DrawRectangle(p, r.X, r.Y, r.Width, r.Height)
            For Each t As Double In ticks
                g.DrawLine(p, XToPixel(t, plot), r.Bottom, XToPixel(t, plot), r.Bottom + 4)
            Next
        End Using

        If sc Is Nothing Then Exit Sub
        Using p As New Pen(sc.TicColor), b As New SolidBrush(sc.LabelColor), sf As New StringFormat()
            sf.Alignment = StringAlignment.Far
            sf.LineAlignment = StringAlignment.Center
            For i As Integer = 0 To majors - 1
                Dim value As Double = sc.DisplayMin + i * (sc.DisplayMax - sc.DisplayMin) / (majors - 1)
                Dim y As Single = YToPixel(value, sc, r)
                g.DrawLine(p, r.Left - 4, y, r.Left, y)
                g.DrawString(Format$(value, sc.LabelFormat), sc.LabelFont, b, r.Left - 6, y, sf)
            Next
        End Using
    End Sub

    ' The points from the last one at or before the shown range to the first one at or after it:
    ' straight lines for GraphType 0, steps for the others.
    Private Sub DrawVar(ByVal g As Graphics, ByVal v As VarItem, ByVal sc As ScaleItem, ByVal plot As RectangleF, ByVal r As RectangleF)
        Dim first As Integer = 0
        Dim last As Integer = v.Xs.Count - 1
        For i As Integer = 0 To v.Xs.Count - 1
            If v.Xs(i) <= XDisplayMin Then first = i
            If v.Xs(i) >= XDisplayMax Then
                last = i
                Exit For
            End If
        Next
        If last - first < 1 Then Exit Sub

        Dim pts As New List(Of PointF)
        For i As Integer = first To last
            Dim x As Single = XToPixel(v.Xs(i), plot)
            If v.GraphType <> 0 And i > first Then pts.Add(New PointF(x, YToPixel(v.Ys(i - 1), sc, r)))
            pts.Add(New PointF(x, YToPixel(v.Ys(i), sc, r)))
        Next
        Using p As New Pen(v.LineColor, Math.Max(v.LineWidth, 1))
            g.DrawLines(p, pts.ToArray())
        End Using
    End Sub
End Class
