''' <summary>
''' Demonstrates the Serializar routines on two sample students: XML text and back, the saved XML,
''' then a binary file and back, printing each result.
''' </summary>
Module Program

    Sub Main(args As String())
        Dim alunos As New List(Of Aluno) From {
            New Aluno With {.Nome = "Ana", .Idade = 20},
            New Aluno With {.Nome = "Bruno", .Idade = 31}}
        ' The binary file path is the first argument or, without one, alunos.bin in the temp
        ' folder.
        Dim local As String = If(args.Length > 0, args(0), Path.Combine(Path.GetTempPath(), "alunos.bin"))
        Dim serializar As New Serializar()
        Try
            Dim texto As String = serializar.SerializacaoXML(alunos)
            Console.WriteLine(texto)
            Imprime(serializar.DeserializacaoXML(texto))
            Console.WriteLine(serializar.SerializaSalvaXML(alunos))
            Console.WriteLine(serializar.SerializacaoBinaria(alunos, local))
            Imprime(serializar.DeserializacaoBinaria(local))
        Catch ex As Exception
            ' The first failure ends the run, and only its message is printed.
            Console.WriteLine(ex.Message)
        End Try
    End Sub

    Private Sub Imprime(alunos As List(Of Aluno))
        For Each aluno As Aluno In alunos
            Console.WriteLine(aluno.Nome & ", " & aluno.Idade)
        Next
    End Sub

End Module
