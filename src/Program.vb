''' <summary>
''' Start of doScript. sql and web run the batches of GetScriptSql and GetScriptSqlWeb on the
''' database of a connection string; xml adds the keys of GetXmlTag and GetNodoXmlTag that a
''' settings file lacks.
''' </summary>
Module Program
    Private Const USO As String = "Uso: doScript sql|web ""<stringa di connessione>"" oppure doScript xml <file impostazioni>"

    Public Function Main(ByVal args() As String) As Integer
        If args.Length <> 2 Then
            Console.WriteLine(USO)
            Return 1
        End If
        Try
            Select Case args(0)
                Case "sql"
                    EseguiScriptSql(args(1), GetScriptSql())
                Case "web"
                    EseguiScriptSql(args(1), GetScriptSqlWeb())
                Case "xml"
                    AggiornaImpostazioni(args(1))
                Case Else
                    Console.WriteLine(USO)
                    Return 1
            End Select
        Catch ex As Exception
            Console.WriteLine(ex.Message)
            Return 1
        End Try
        Return 0
    End Function
    ''' <summary>
    ''' Sends each entry as a batch of its own on one connection, in list order, because CREATE
    ''' TRIGGER, FUNCTION and PROCEDURE must open their batch. The first error stops the run.
    ''' </summary>
    Public Sub EseguiScriptSql(ByVal stringaConnessione As String, ByVal listaScriptSql As List(Of QueryDaEseguire))
        Using connessione As New SqlConnection(stringaConnessione)
            connessione.Open()
            For Each query As QueryDaEseguire In listaScriptSql
                Console.WriteLine(query.Descrizione)
                Using comando As New SqlCommand(query.ScriptSql, connessione)
                    comando.ExecuteNonQuery()
                End Using
            Next
        End Using
    End Sub
    ''' <summary>
    ''' Adds each key of GetXmlTag under the document element, and each key of GetNodoXmlTag under
    ''' its node there, made when missing; keys already there keep their values. A default is set
    ''' as InnerXml, so &amp;#xD;&amp;#xA; becomes CR LF, and CR is written back as &amp;#xD; so
    ''' that it survives the next load.
    ''' </summary>
    Public Sub AggiornaImpostazioni(ByVal fileImpostazioni As String)
        Dim documento As New XmlDocument()
        documento.Load(fileImpostazioni)
        Dim radice As XmlElement = documento.DocumentElement
        For Each elemento As ElementoXML In GetXmlTag()
            AggiungiChiave(radice, elemento.Chiave, elemento.ValoreDefault)
        Next
        For Each elemento As ElementoNodoXML In GetNodoXmlTag()
            Dim nodo As XmlElement = radice(elemento.Nodo)
            If nodo Is Nothing Then nodo = radice.AppendChild(documento.CreateElement(elemento.Nodo))
            AggiungiChiave(nodo, elemento.Chiave, elemento.ValoreDefault)
        Next
        Dim impostazioniScrittura As New XmlWriterSettings()
        impostazioniScrittura.Indent = True
        impostazioniScrittura.NewLineHandling = NewLineHandling.Entitize
        Using scrittore As XmlWriter = XmlWriter.Create(fileImpostazioni, impostazioniScrittura)
            documento.Save(scrittore)
        End Using
    End Sub

    Private Sub AggiungiChiave(ByVal padre As XmlElement, ByVal chiave As String, ByVal valoreDefault As String)
        If padre(chiave) Is Nothing Then
            padre.AppendChild(padre.OwnerDocument.CreateElement(chiave)).InnerXml = valoreDefault
            Console.WriteLine("Aggiunta chiave " & chiave & " in " & padre.Name)
        End If
    End Sub
End Module
