' Converts a list of Aluno objects to and from XML text, an XML file at a fixed path, and a binary
' file at a path the caller gives. The XML methods use an XmlSerializer for List(Of Aluno). The
' binary methods first check that the file's folder exists. Binary reading goes through a nested
' binder that resolves each type named in the stream and rejects any type it does not allow. Every
' method rethrows whatever exception it catches.
Imports System.IO
Imports System.Runtime.Serialization
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Xml.Serialization

Public Class Serializar

    Public Function SerializacaoXML(_alunos As List(Of Aluno)) As String
        Try
            ' The serializer is built from the list's runtime type, so a Nothing list fails here
            ' before anything is written.
            Dim _serialize As New XmlSerializer(_alunos.GetType)
            Dim _sw As New StringWriter()

            _serialize.Serialize(_sw, _alunos)

            _serialize = Nothing
            Return _sw.ToString()
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Public Function SerializaSalvaXML(_alunos As List(Of Aluno)) As Boolean
        Try
            Dim _serialize As New XmlSerializer(_alunos.GetType)

            ' FileMode.Create replaces an existing file, and FileShare.None keeps others from
            ' opening it while it is written.
            Using _stream As Stream = New FileStream("c:\dados\AlunosXML.xml", FileMode.Create, FileAccess.Write, FileShare.None)

                _serialize.Serialize(_stream, _alunos)

                _serialize = Nothing
            End Using

            ' True is returned only after the stream is closed; failures throw instead of
            ' returning False.
            Return True
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Public Function DeserializacaoXML(data As String) As List(Of Aluno)
        Try
            Dim _serialize As New XmlSerializer(GetType(List(Of Aluno)))
            Dim _str As TextReader = New StringReader(data)
            ' Malformed XML makes Deserialize throw, and the Catch passes that exception on.
            Return CType(_serialize.Deserialize(_str), List(Of Aluno))
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Public Function SerializacaoBinaria(_alunos As List(Of Aluno), local As String) As Boolean
        Try
            ' For "c:\x\a.bin" the folder checked is "c:\x"; if it is missing, nothing is created.
            If Directory.Exists(System.IO.Path.GetDirectoryName(local)) Then
                Using _Stream As Stream = File.Open(local, FileMode.Create)
                    Dim _bnF As New BinaryFormatter
                    _bnF.Serialize(_Stream, _alunos)
                End Using
                Return True
            Else
                Throw New Exception("O local do arquivo informado não existe.")
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Public Function DeserializacaoBinaria(local As String) As List(Of Aluno)
        Try
            If Directory.Exists(System.IO.Path.GetDirectoryName(local)) Then
                ' FileMode.Open needs an existing file, so a missing file throws even when the
                ' folder exists.
                Using _Stream As Stream = File.Open(local, FileMode.Open)
                    Dim _bnF As New BinaryFormatter
                    ' The binder is set before Deserialize, so every type named in the stream is
                    ' checked.
                    _bnF.Binder = New AlunoBinder()
                    Return CType(_bnF.Deserialize(_Stream), List(Of Aluno))
                End Using
            Else
                Throw New Exception("O local do arquivo informado não existe.")
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ' Restringe os tipos aceitos na leitura binária aos da lista de alunos.
    Private Class AlunoBinder
        Inherits SerializationBinder

        ''' <summary>
        ''' With throwOnError False an unknown name yields Nothing, which is rejected the same way
        ''' as a disallowed type. The exception stops the whole read.
        ''' </summary>
        Public Overrides Function BindToType(assemblyName As String, typeName As String) As Type
            Dim tipo As Type = Type.GetType(typeName & ", " & assemblyName, False)
            If tipo Is Nothing OrElse Not TipoPermitido(tipo) Then
                Throw New SerializationException("Tipo não permitido: " & typeName)
            End If
            Return tipo
        End Function

        ''' <summary>
        ''' Array types are checked by their element type. Only List and Nullable generics pass, and
        ''' only when every type argument also passes. For example, List(Of Aluno) passes, while
        ''' Dictionary(Of String, Aluno) fails at the definition check.
        ''' </summary>
        Private Shared Function TipoPermitido(tipo As Type) As Boolean
            If tipo.IsArray Then
                Return TipoPermitido(tipo.GetElementType())
            End If
            If tipo.IsGenericType Then
                Dim definicao As Type = tipo.GetGenericTypeDefinition()
                If definicao IsNot GetType(List(Of )) AndAlso definicao IsNot GetType(Nullable(Of )) Then
                    Return False
                End If
                For Each argumento As Type In tipo.GetGenericArguments()
                    If Not TipoPermitido(argumento) Then
                        Return False
                    End If
                Next
                Return True
            End If
            If tipo.Assembly Is GetType(Aluno).Assembly Then
                Return True
            End If
            Return tipo.IsPrimitive OrElse tipo.IsEnum OrElse tipo Is GetType(String) OrElse tipo Is GetType(Decimal) OrElse
                tipo Is GetType(DateTime) OrElse tipo Is GetType(TimeSpan) OrElse tipo Is GetType(Guid)
        End Function
    End Class

End Class
