Imports System.Reflection

''' <summary>
''' The game's own Form1, shown as Sub Main shows it, with the keys, the loss of focus and the
''' timer ticks that a player and the clock would give raised by the test.
''' </summary>
Public Class GameForm
    Inherits Form1

    Public Shared ReadOnly HsPath As String = Path.Combine(Path.GetDirectoryName(GetType(Form1).Assembly.Location), "hs")

    Public Sub New(Optional ByVal clientHeight As Integer = 0)
        If clientHeight > 0 Then ClientSize = New Size(ClientSize.Width, clientHeight)
        Show()
    End Sub

    Public Sub Press(ByVal key As Keys)
        OnKeyDown(New KeyEventArgs(key))
    End Sub

    Public Sub LoseFocus()
        OnLostFocus(EventArgs.Empty)
    End Sub

    Public Shared Sub Raise(ByVal target As Object, ByVal method As String, ByVal e As EventArgs)
        target.GetType().GetMethod(method, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(target, New Object() {e})
    End Sub

    ''' <summary>Timer1's ticks: the row moves one cell a tick.</summary>
    Public Sub Tick(Optional ByVal times As Integer = 1)
        For i As Integer = 1 To times
            Raise(Timer1, "OnTick", EventArgs.Empty)
        Next
    End Sub

    ''' <summary>A private field of Form1, where nothing shown carries the value.</summary>
    Public Function Field(ByVal name As String) As Object
        Return GetType(Form1).GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Me)
    End Function

    ''' <summary>Start, the first row on the bottom, then a whole row over the empty columns.</summary>
    Public Sub LoseLife()
        menuStart.PerformClick()
        Tick()
        Press(Keys.Enter)
        Tick(5)
        Press(Keys.Enter)
    End Sub

    ''' <summary>Six lives lost, each after one row of 200: a game over with a score of 1200.</summary>
    Public Sub LoseGame()
        For i As Integer = 0 To 5
            LoseLife()
        Next
    End Sub

    ''' <summary>Writes a table of ten entries "nX,score,2" for the given scores.</summary>
    Public Shared Sub WriteTable(ByVal ParamArray scores() As Integer)
        File.WriteAllLines(HsPath, scores.Select(Function(s, i) "n" & i & "," & s & ",2"))
    End Sub
End Class
