''' <summary>
''' xUnit tests check each Serializar routine against the same two students, Ana aged 20 and Bruno
''' aged 31, comparing names and ages in order after each round trip. XML tests work on text or the
''' saved file. Binary tests write into a fresh random temp folder that is deleted in Finally, so
''' runs share no files. The tests also fix the failures callers see: InvalidOperationException for
''' other XML, an Exception with a set message for a missing folder, and SerializationException or
''' FileNotFoundException when reading binary.
''' </summary>
Public Class SerializarTests

    Private ReadOnly _serializar As New Serializar()

    Private Shared Function Alunos() As List(Of Aluno)
        Return New List(Of Aluno) From {
            New Aluno With {.Nome = "Ana", .Idade = 20},
            New Aluno With {.Nome = "Bruno", .Idade = 31}}
    End Function

    Private Shared Sub ConfereAlunos(lidos As List(Of Aluno))
        ' Assert.Equal compares the sequences element by element, so order matters as well as
        ' values.
        Assert.Equal({"Ana", "Bruno"}, lidos.Select(Function(a) a.Nome))
        Assert.Equal({20, 31}, lidos.Select(Function(a) a.Idade))
    End Sub

    Private Shared Function PastaTemporaria() As String
        Return Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName
    End Function

    <Fact>
    Public Sub SerializacaoXML_TextoTemNomeEIdadeDeCadaAluno()
        Dim texto As String = _serializar.SerializacaoXML(Alunos())
        Assert.Contains("<Nome>Ana</Nome>", texto)
        Assert.Contains("<Idade>20</Idade>", texto)
        Assert.Contains("<Nome>Bruno</Nome>", texto)
        Assert.Contains("<Idade>31</Idade>", texto)
    End Sub

    <Fact>
    Public Sub SerializaSalvaXML_GravaListaNoCaminhoFixo()
        Assert.True(_serializar.SerializaSalvaXML(Alunos()))
        ' The result is read back from the fixed path, so this test needs c:\dados to exist and be
        ' writable.
        ConfereAlunos(_serializar.DeserializacaoXML(File.ReadAllText("c:\dados\AlunosXML.xml")))
    End Sub

    <Fact>
    Public Sub DeserializacaoXML_LeTextoDeSerializacaoXMLERecusaOutroFormato()
        ConfereAlunos(_serializar.DeserializacaoXML(_serializar.SerializacaoXML(Alunos())))
        Assert.Throws(Of InvalidOperationException)(Function() _serializar.DeserializacaoXML("<Aluno><Nome>Ana</Nome></Aluno>"))
    End Sub

    <Fact>
    Public Sub SerializacaoBinaria_IdaEVoltaERecusaPastaInexistente()
        Dim pasta As String = PastaTemporaria()
        Try
            Dim local As String = Path.Combine(pasta, "alunos.bin")
            Assert.True(_serializar.SerializacaoBinaria(Alunos(), local))
            ConfereAlunos(_serializar.DeserializacaoBinaria(local))

            ' The subfolder "nao" is never created, so writing here must fail with exactly this
            ' message.
            Dim ex = Assert.Throws(Of Exception)(Function() _serializar.SerializacaoBinaria(Alunos(), Path.Combine(pasta, "nao", "alunos.bin")))
            Assert.Equal("O local do arquivo informado não existe.", ex.Message)
        Finally
            Directory.Delete(pasta, True)
        End Try
    End Sub

    <Fact>
    Public Sub DeserializacaoBinaria_RecusaTipoNaoPermitidoEArquivoAusente()
        Dim pasta As String = PastaTemporaria()
        Try
            Dim local As String = Path.Combine(pasta, "dicionario.bin")
            Using stream As Stream = File.Create(local)
                Dim formatador As New BinaryFormatter
                ' The file is written straight with BinaryFormatter as a Dictionary keyed by name,
                ' a type DeserializacaoBinaria must refuse.
                formatador.Serialize(stream, Alunos().ToDictionary(Function(a) a.Nome))
            End Using
            Dim ex = Assert.Throws(Of SerializationException)(Function() _serializar.DeserializacaoBinaria(local))
            Assert.StartsWith("Tipo não permitido: ", ex.Message)

            Assert.Throws(Of FileNotFoundException)(Function() _serializar.DeserializacaoBinaria(Path.Combine(pasta, "ausente.bin")))
        Finally
            Directory.Delete(pasta, True)
        End Try
    End Sub

End Class
