''' <summary>
''' The three jobs through Main, their error paths, and the rule that the SQL lists rest on. The
''' database jobs run against the SQL Server stand-in, started here on a free port.
''' </summary>
Public Class ProgramTest
    <Fact>
    Public Sub SqlInviaOgniScriptInOrdine()
        VerificaBatchInviati("sql", GetScriptSql())
    End Sub

    <Fact>
    Public Sub WebInviaOgniScriptInOrdine()
        VerificaBatchInviati("web", GetScriptSqlWeb())
    End Sub

    <Fact>
    Public Sub XmlAggiungeSoloLeChiaviMancanti()
        Dim fileImpostazioni As String = Path.GetTempFileName()
        File.WriteAllText(fileImpostazioni, "<Impostazioni><InterfacciaTouch>True</InterfacciaTouch>" &
                          "<stampaBolle><chkSoloBolleInUscita>False</chkSoloBolleInUscita></stampaBolle></Impostazioni>")
        Assert.Equal(0, Program.Main({"xml", fileImpostazioni}))
        Dim documento As New XmlDocument()
        documento.Load(fileImpostazioni)
        Dim radice As XmlElement = documento.DocumentElement
        For Each elemento As ElementoXML In GetXmlTag()
            Assert.NotNull(radice(elemento.Chiave))
        Next
        For Each elemento As ElementoNodoXML In GetNodoXmlTag()
            Assert.NotNull(radice(elemento.Nodo)(elemento.Chiave))
        Next
        ' 24 keys and 5 nodes: nothing added twice.
        Assert.Equal(29, radice.ChildNodes.Count)
        Assert.Equal("True", radice("InterfacciaTouch").InnerText)
        Assert.Equal("False", radice("stampaBolle")("chkSoloBolleInUscita").InnerText)
        Assert.Equal("GRAZIE PER LA PREFERENZA" & vbCrLf & "BUONA GIORNATA", radice("StringaFinaleScontrinoFiscale").InnerText)
        Dim primaEsecuzione As String = File.ReadAllText(fileImpostazioni)
        Assert.Equal(0, Program.Main({"xml", fileImpostazioni}))
        Assert.Equal(primaEsecuzione, File.ReadAllText(fileImpostazioni))
        File.Delete(fileImpostazioni)
    End Sub

    <Fact>
    Public Sub ArgomentiMancantiOErroriRestituiscono1()
        Assert.Equal(1, Program.Main({}))
        Assert.Equal(1, Program.Main({"csv", "impostazioni.xml"}))
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        Dim portaSenzaServer As Integer = CType(listener.LocalEndpoint, IPEndPoint).Port
        listener.Stop()
        Assert.Equal(1, Program.Main({"sql", StringaConnessione(portaSenzaServer) & ";Connect Timeout=1"}))
        Assert.Equal(1, Program.Main({"xml", Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString() & ".xml")}))
    End Sub
    ''' <summary>
    ''' CREATE TRIGGER, FUNCTION and PROCEDURE must open their batch, and each entry drops the
    ''' object that the next one creates again.
    ''' </summary>
    <Fact>
    Public Sub OgniCreateApreIlBatchDopoIlDropDelloStessoOggetto()
        For Each listaScriptSql As List(Of QueryDaEseguire) In {GetScriptSql(), GetScriptSqlWeb()}
            For i As Integer = 0 To listaScriptSql.Count - 1
                Dim create As Match = Regex.Match(listaScriptSql(i).ScriptSql, "CREATE\s+(TRIGGER|FUNCTION|PROCEDURE)\s+(\S+)")
                If create.Success Then
                    Assert.StartsWith("CREATE", listaScriptSql(i).ScriptSql.TrimStart())
                    Assert.Contains("DROP " & create.Groups(1).Value & " " & create.Groups(2).Value, listaScriptSql(i - 1).ScriptSql)
                End If
            Next
        Next
    End Sub

    Private Sub VerificaBatchInviati(ByVal comando As String, ByVal listaScriptSql As List(Of QueryDaEseguire))
        Dim server As New ServerTds(0)
        Assert.Equal(0, Program.Main({comando, StringaConnessione(server.Porta)}))
        Assert.Equal(listaScriptSql.Select(Function(query) query.ScriptSql), server.BatchRicevuti)
    End Sub

    Private Function StringaConnessione(ByVal porta As Integer) As String
        Return "Server=127.0.0.1," & porta & ";User ID=sa;Password=x;Encrypt=False"
    End Function
End Class
