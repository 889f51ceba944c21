''' <summary>
''' Holds one high-score entry, storing the integer score and level as text.
''' </summary>
Public Class HScore
    Public Name As String
    Public Score As String
    Public Level As String

    Sub New(ByVal pname As String, ByVal pscore As Integer, ByVal plevel As Integer)
        Name = pname
        Score = pscore
        Level = plevel
    End Sub
End Class
