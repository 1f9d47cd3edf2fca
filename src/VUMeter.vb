''' <summary>
''' One channel's peak meter: a column of 10 steps lit from the bottom, on the linear scale
''' (0-100%, 10% steps) or the logarithmic one (0 dBFS to -60 dBFS, 6 dB steps).
''' </summary>
Public Class VUMeter
    Inherits UserControl

    Const Steps As Integer = 10
    Shared ReadOnly LitBrush As Brush = Brushes.LimeGreen
    Shared ReadOnly UnlitBrush As Brush = New SolidColorBrush(Color.FromRgb(0, 48, 0))

    Dim stepBorders(Steps - 1) As Border
    Dim _level As Single
    Dim _logScaling As Boolean

    Public Sub New()
        Dim column As Grid = New Grid()
        For i As Integer = 0 To Steps - 1
            column.RowDefinitions.Add(New RowDefinition())
            stepBorders(i) = New Border()
            stepBorders(i).Margin = New Thickness(2, 1, 2, 1)
            ' Step 0 sits in the bottom row.
            stepBorders(i).SetValue(Grid.RowProperty, Steps - 1 - i)
            column.Children.Add(stepBorders(i))
        Next
        Content = column
        Redraw()
    End Sub

    ''' <summary>The peak, from 0 to 1.</summary>
    Public Property Level As Single
        Get
            Return _level
        End Get
        Set(value As Single)
            _level = value
            Redraw()
        End Set
    End Property

    Public Property LogScaling As Boolean
        Get
            Return _logScaling
        End Get
        Set(value As Boolean)
            _logScaling = value
            Redraw()
        End Set
    End Property

    Private Sub Redraw()
        ' Example: Level 0.5 lights 5 steps on the linear scale and 8 on the dB scale (-6.02 dB).
        Dim lit As Double = _level * Steps
        If _logScaling Then lit = (20 * Math.Log10(_level) + 60) / 6
        ' Level 0 gives -Infinity on the dB scale; it is held to 0 before the conversion.
        lit = Math.Min(Math.Max(Math.Floor(lit), 0), Steps)

        For i As Integer = 0 To Steps - 1
            If i < lit Then
                stepBorders(i).Background = LitBrush
            Else
                stepBorders(i).Background = UnlitBrush
            End If
        Next
    End Sub

End Class
