' Example for the Graph library: a timer feeds a wandering value into TheGraph and refreshes it.
Public Class ExampleForm
    Inherits Form

    ''' <summary>
    ''' The timer ticks every 200 ms, and each tick feeds the graph one new value.
    ''' </summary>
    Private WithEvents Timer1 As New Timer With {.Interval = 200}
    Private ReadOnly Graph1 As New Graph.TheGraph With {.Dock = DockStyle.Fill, .BackColor = Color.Black, .GridColor = Color.DarkGreen}
    Private ReadOnly rnd As New Random()
    Private level As Single = 50

    Public Sub New()
        Text = "TheGraph example"
        ClientSize = New Size(480, 240)
        Controls.Add(Graph1)
        Timer1.Start()
    End Sub

    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Timer1.Tick
        ' Moves the level by a random step from -10 to +10 (the upper bound of Next is exclusive)
        ' and clamps it to 0..100. For example, 95 plus 9 gives 104, which is stored as 100.
        level = Math.Max(0, Math.Min(100, level + rnd.Next(-10, 11)))
        Graph1.Value = level
        Graph1.RefreshGraph()
        Graph1.Invalidate()
    End Sub

    <STAThread()>
    Public Shared Sub Main()
        Application.Run(New ExampleForm())
    End Sub
End Class
