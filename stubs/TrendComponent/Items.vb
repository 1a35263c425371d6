' Stand-in for the third-party trend chart control, written from its callers so that ELH
' (001_ELH) builds and runs here. A plain drawing, not a rebuild of the control.
' The items of the chart: tracks, their scales, time bands and the plotted variables.
Imports System.ComponentModel

''' <summary>
''' A horizontal strip of the plot area, from StartPos to StopPos (fractions of its height,
''' top down). Its variables are drawn against the first of its Scales.
''' </summary>
Public Class TrackItem
    Inherits Component

    Public Sub New()
    End Sub

    Public Sub New(ByVal container As IContainer)
        container.Add(Me)
    End Sub

    Public Property BackColor As Color = Color.White
    Public Property XTicColor As Color = Color.Black
    Public Property XTicMode As Integer
    Public Property StartPos As Double = 0.0#
    Public Property StopPos As Double = 1.0#
    Public ReadOnly Property Scales As New List(Of ScaleItem)
End Class

''' <summary>
''' The vertical scale of a track: DisplayMin..DisplayMax is drawn from StartPos to StopPos of
''' the track height (fractions, bottom up), with MajorTicNum labels in LabelFormat.
''' </summary>
Public Class ScaleItem
    Inherits Component

    Public Sub New()
    End Sub

    Public Sub New(ByVal container As IContainer)
        container.Add(Me)
    End Sub

    Public Property DisplayMax As Double = 100.0#
    Public Property DisplayMin As Double = 0.0#
    Public Property Max As Double = 100.0#
    Public Property Min As Double = 0.0#
    Public Property LabelColor As Color = Color.Black
    Public Property LabelFont As Font = Control.DefaultFont
    Public Property LabelFormat As String = "0"
    Public Property TicColor As Color = Color.Black
    Public Property MajorTicNum As Integer = 5
    Public Property MinorTicNum As Integer
    Public Property SliderVisible As Boolean
    Public Property StartPos As Double = 0.0#
    Public Property StopPos As Double = 1.0#
End Class

''' <summary>
''' A coloured span of time (OLE dates) across the tracks.
''' </summary>
Public Class BandItem
    Inherits Component

    Public Sub New()
    End Sub

    Public Sub New(ByVal container As IContainer)
        container.Add(Me)
    End Sub

    Public Property Color As Color = Color.LightYellow
    Public Property StartValue As Double
    Public Property StopValue As Double
End Class

''' <summary>
''' A plotted variable: its points (X as OLE date, Y as value), kept in the order given, and
''' how its line is drawn. GraphType 0 is a straight line between points, any other a step line.
''' </summary>
Public Class VarItem
    Friend ReadOnly Xs As New List(Of Double)
    Friend ReadOnly Ys As New List(Of Double)

    Public Sub New()
    End Sub

    Public Property GraphType As Integer
    Public Property LineColor As Color = Color.Black
    Public Property LineWidth As Integer = 1
    Public Property TrackID As Integer
    Public Property Visible As Boolean = True

    ''' <summary>Largest value of the points; 0 with no points.</summary>
    Public ReadOnly Property StatMax As Double
        Get
            If Ys.Count = 0 Then Return 0
            Dim m As Double = Ys(0)
            For Each y As Double In Ys
                If y > m Then m = y
            Next
            Return m
        End Get
    End Property

    ''' <summary>Smallest value of the points; 0 with no points.</summary>
    Public ReadOnly Property StatMin As Double
        Get
            If Ys.Count = 0 Then Return 0
            Dim m As Double = Ys(0)
            For Each y As Double In Ys
                If y < m Then m = y
            Next
            Return m
        End Get
    End Property

    ''' <summary>The value of the last point at or before x, or of the first point.</summary>
    Friend Function ValueAt(ByVal x As Double) As Double
        If Ys.Count = 0 Then Return 0
        For i As Integer = Xs.Count - 1 To 0 Step -1
            If Xs(i) <= x Then Return Ys(i)
        Next
        Return Ys(0)
    End Function
End Class
