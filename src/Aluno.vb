''' <summary>
''' Student record with name and age, marked serializable for binary formatting.
''' </summary>
<Serializable()>
Public Class Aluno

    Public Property Nome As String
    Public Property Idade As Integer

End Class
