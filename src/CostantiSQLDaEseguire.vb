Module CostantiSQLDaEseguire
    ''' <summary>
    ''' Pairs one SQL batch with the label that describes it. Both values are set once in the
    ''' constructor and exposed read-only, so an entry cannot change after it goes into a list.
    ''' Neither value is checked, so an empty or Nothing script is stored as given.
    ''' </summary>
    Public Class QueryDaEseguire
        ''' <summary>
        ''' Holds the text sent as one batch. GetScriptSql gives each CREATE FUNCTION, PROCEDURE or
        ''' TRIGGER an entry of its own, because SQL Server requires such a statement to start its
        ''' batch.
        ''' </summary>
        Private mScriptSql As String
        ''' <summary>
        ''' A free-text label shared by several entries, such as every default on tmpStartUP, so it
        ''' does not identify an entry.
        ''' </summary>
        Private mDescrizione As String
        ''' <summary>
        ''' The script comes first and the label second. Both are String, so swapping them at a call
        ''' site still compiles and would send the label to the server as SQL.
        ''' </summary>
        Public Sub New(ByVal scriptSql As String, ByVal Descrizione As String)
            mScriptSql = scriptSql
            mDescrizione = Descrizione
        End Sub
        Public ReadOnly Property ScriptSql() As String
            Get
                ' In Visual Basic, assigning to the property name sets the Get's return value;
                ' every getter in this module uses this pattern.
                ScriptSql = mScriptSql
            End Get
        End Property
        Public ReadOnly Property Descrizione() As String
            Get
                Descrizione = mDescrizione
            End Get
        End Property
    End Class
    ''' <summary>
    ''' Pairs a setting key with its default text and is read-only after construction. The default
    ''' is typed String, so numbers and booleans are carried as text such as "20" or "False".
    ''' </summary>
    Public Class ElementoXML
        ''' <summary>
        ''' The key is stored as given; neither this class nor GetXmlTag checks for a duplicate key.
        ''' </summary>
        Private mChiave As String
        Private mDefault As String
        ''' <summary>
        ''' Default is a Visual Basic keyword, so the value comes in as strDefault, is stored in
        ''' mDefault and is read back through ValoreDefault.
        ''' </summary>
        Public Sub New(ByVal Chiave As String, ByVal strDefault As String)
            mChiave = Chiave
            mDefault = strDefault
        End Sub
        Public ReadOnly Property Chiave() As String
            Get
                Chiave = mChiave
            End Get
        End Property
        Public ReadOnly Property ValoreDefault() As String
            Get
                ValoreDefault = mDefault
            End Get
        End Property
    End Class
    ''' <summary>
    ''' Adds a node name to the key and default that ElementoXML holds, for settings kept under a
    ''' named node. The two classes share no base type, so code that handles both must treat them
    ''' separately.
    ''' </summary>
    Public Class ElementoNodoXML
        ''' <summary>
        ''' Node name that qualifies the key; in GetNodoXmlTag the same key appears under more than
        ''' one node.
        ''' </summary>
        Private mNodo As String
        Private mChiave As String
        Private mDefault As String
        ''' <summary>
        ''' The arguments are node, key and default, in that order. All three are String, so a wrong
        ''' order compiles and goes unnoticed.
        ''' </summary>
        Public Sub New(ByVal Nodo As String, ByVal Chiave As String, ByVal strDefault As String)
            mNodo = Nodo
            mChiave = Chiave
            mDefault = strDefault
        End Sub
        Public ReadOnly Property Nodo() As String
            Get
                Nodo = mNodo
            End Get
        End Property
        Public ReadOnly Property Chiave() As String
            Get
                Chiave = mChiave
            End Get
        End Property
        Public ReadOnly Property ValoreDefault() As String
            Get
                ValoreDefault = mDefault
            End Get
        End Property
    End Class
    ''' <summary>
    ''' Returns a new list on each call, so a caller can change it without affecting later calls.
    ''' List(Of T) keeps the order of the Add calls below, and later entries rely on earlier ones:
    ''' added columns come before the updates and functions that read them, each table before its
    ''' defaults, cancellazioni before MovimentoCanc, and getMovSyncBen before the two functions
    ''' that select from it.
    ''' </summary>
    Public Function GetScriptSql() As List(Of QueryDaEseguire)
        ' Entries are only appended to this list and never removed or reordered before it is
        ' returned.
        Dim listaScriptSql As New List(Of QueryDaEseguire)
        ' Sets Stagione to whichever of the two Anno characters is P, E, A or I, and rebuilds Anno
        ' from the other Anno character and the old Stagione. SQL Server evaluates every
        ' right-hand side on the pre-update row, so Stagione inside the Anno expression is still
        ' the old value. Example: Anno 'P1' with Stagione '4' gives Stagione 'P' and Anno '14'.
        ' Anno '4P' with Stagione '1' also gives Stagione 'P' and Anno '14'. The WHERE clause selects
        ' a row only while one of the first two Anno characters is such a letter and Stagione is
        ' not, so a second run, or a row with another Stagione such as 'C', leaves it unchanged.
        ' Rows with Stagione NULL are never selected.
        listaScriptSql.Add(New QueryDaEseguire("UPDATE Movimento set stagione=case when (substring(anno,1,1) = 'P' or substring(anno,1,1) = 'E' or substring(anno,1,1) = 'A'  or substring(anno,1,1) = 'I') then substring(anno,1,1) else substring(anno,2,1) end , anno = case when (substring(anno,1,1) = 'P' or substring(anno,1,1) = 'E' or substring(anno,1,1) = 'A'  or substring(anno,1,1) = 'I') then substring(anno,2,1)+stagione else stagione+substring(anno,1,1)end where TipoDocumento= 'Scontrino' and stagione <>'E' and stagione <>'P' and  stagione <>'A' and  stagione <>'I' and (substring(anno,1,1) in ('P','E','A','I') or substring(anno,2,1) in ('P','E','A','I'))", "Aggiornamento anno-stagione in movimenti per scontrini modificati da storico.."))

        ' Adds both columns in one ALTER, guarded only by SostituitoDa. If that column is present
        ' the entry does nothing, whether or not SostituitoIl exists, and a second run is a no-op.
        listaScriptSql.Add(New QueryDaEseguire("IF NOT EXISTS( SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = 'Negozio' AND  COLUMN_NAME = 'SostituitoDa') BEGIN ALTER TABLE dbo.Negozio ADD SostituitoDa nvarchar(10) NULL,SostituitoIl datetime NULL End", "Colonne tabella negozi Sostituito..."))
        ' SyncStartUPBen is nullable and starts NULL for existing shops. It is a date boundary
        ' below: getMovSyncBen and getSalesSyncBen return nothing for a shop whose value is NULL,
        ' and getPreStartUPSyncBen takes rows dated on or before it. getMovIntSyncBen and
        ' getMovExtSyncBen route transfers by whether the receiving shop's value is NULL.
        listaScriptSql.Add(New QueryDaEseguire("IF NOT EXISTS( SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = 'Negozio' AND  COLUMN_NAME = 'SyncStartUPBen') BEGIN ALTER TABLE dbo.Negozio ADD SyncStartUPBen datetime NULL End", "Colonna tabella negozi SyncStartUPBen..."))

        ' The guard tests only TipoCodice, and both new columns start NULL. They must exist before
        ' the three Articolo updates that follow and before any function that reads TipoCodice
        ' through coalesce.
        listaScriptSql.Add(New QueryDaEseguire("IF NOT EXISTS( SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = 'Articolo' AND  COLUMN_NAME = 'TipoCodice') BEGIN ALTER TABLE dbo.Articolo ADD TipoCodice nvarchar(5) NULL,Fornitore nvarchar(5) NULL End", "Inserimento colonne TipoCodice e Fornitore in tabella Articolo"))
        ' These three entries must stay in this order. Packing lists set 'A' and the supplier first.
        ' Orders then overwrite the supplier where both exist. 'B' only fills rows still NULL.
        ' When one article joins several packing lists or orders, the supplier comes from one of
        ' them with no set order.
        listaScriptSql.Add(New QueryDaEseguire("UPDATE  Articolo SET   TipoCodice = N'A', Fornitore = PLT.Fornitore FROM Articolo INNER JOIN PLD ON Articolo.IDArticolo = PLD.IDArticolo INNER JOIN PLT ON PLD.IDPLT = PLT.IDPLT", "Aggiornamento TipoCodice 'A' e Fornitore in tabella Articolo da PL"))
        ' These updates have no guard and rewrite the columns on every run. An article marked 'B'
        ' earlier becomes 'A' once it joins a packing list or an order, and no step here turns 'A'
        ' back into 'B' or NULL.
        listaScriptSql.Add(New QueryDaEseguire("UPDATE Articolo SET TipoCodice = N'A', Fornitore = OrdineT.Fornitore FROM  Articolo INNER JOIN OrdineD ON Articolo.IDArticolo = OrdineD.IDArticolo INNER JOIN OrdineT ON OrdineD.IDOrdineT = OrdineT.IDOrdineT", "Aggiornamento TipoCodice 'A' e Fornitore in tabella Articolo da Ordini"))
        ' Depends on the two above having set 'A'. Rows with no 'A' row of the same Articolo keep
        ' TipoCodice NULL, which the export functions read as 'A' through coalesce.
        listaScriptSql.Add(New QueryDaEseguire("UPDATE Articolo SET TipoCodice = N'B', Fornitore = Articolo_1.Fornitore FROM Articolo INNER JOIN Articolo AS Articolo_1 ON Articolo.Articolo = Articolo_1.Articolo WHERE (Articolo.TipoCodice IS NULL) AND (Articolo_1.TipoCodice = N'A')", "Aggiornamento TipoCodice 'B' e Fornitore in tabella Articolo da altro articolo"))

        ' Creates tmpStartUP only when no user table (type U) of that name exists; an existing
        ' table keeps its columns as they are. The clustered key (IDArticolo, IDNegozio) allows
        ' one row per article per shop. The quantity columns are decimal(18,4) NOT NULL with no
        ' default at creation, so an insert must supply each of them until the entries below add
        ' zero defaults. UserIns and DataIns never get a default here.
        listaScriptSql.Add(New QueryDaEseguire(" IF NOT EXISTS (SELECT * FROM sys.objects WHERE object_id = OBJECT_ID(N'[dbo].[tmpStartUP]') AND type in (N'U')) " &
                                               "BEGIN " &
                                               " CREATE TABLE [dbo].[tmpStartUP]([IDArticolo] [nvarchar](50) NOT NULL," &
                                               "[IDNegozio] [nvarchar](10) NOT NULL,[Ordinato] [decimal](18, 4) NOT NULL, [PackingList] [decimal](18, 4) NOT NULL,[CaricoBolleServer] [decimal](18, 4) NOT NULL,[ScaricoBolleServer] [decimal](18, 4) NOT NULL, " &
                                               " [CaricoScontriniServer] [decimal](18, 4) NOT NULL,[ScaricoScontriniServer] [decimal](18, 4) NOT NULL,[CaricoBolleClient] [decimal](18, 4) NOT NULL, " &
                                               "[ScaricoBolleClient] [decimal](18, 4) NOT NULL,[CaricoScontriniClient] [decimal](18, 4) NOT NULL,[ScaricoScontriniClient] [decimal](18, 4) NOT NULL, " &
                                               "[CaricoRettifica] [decimal](18, 4) NOT NULL,[ScaricoRettifica] [decimal](18, 4) NOT NULL,[GiacenzaTotale] [decimal](18, 4) NOT NULL, " &
                                               "[DataAggTotaleGiacenza] [datetime] NULL,[UserIns] [nvarchar](50) NOT NULL,[DataIns] [datetime] NOT NULL,[UserMod] [nvarchar](50) NULL, " &
                                               "[DataMod] [datetime] NULL,CONSTRAINT [PK_tmpStartUP] PRIMARY KEY CLUSTERED ([IDArticolo] ASC,[IDNegozio] ASC)) " &
                                               "ON [PRIMARY] END", "Creazione Tabella tmpStartUP"))
        ' Each default is its own entry, found by its fixed constraint name with type D, so a
        ' second run skips it. If the column already has a default under another name, the ALTER
        ' fails, because SQL Server allows one default per column.
        listaScriptSql.Add(New QueryDaEseguire("IF NOT EXISTS (SELECT * FROM sys.objects WHERE object_id = OBJECT_ID(N'DF_tmpStartUP_Ordinato') AND type in (N'D')) " &
                                               "BEGIN ALTER TABLE [dbo].[tmpStartUP] ADD  CONSTRAINT [DF_tmpStartUP_Ordinato]  DEFAULT ((0)) FOR [Ordinato] END", "Struttura Tabella tmpStartUP"))
        listaScriptSql.Add(New QueryDaEseguire("IF NOT EXISTS (SELECT * FROM sys.objects WHERE object_id = OBJECT_ID(N'DF_tmpStartUP_PackingList') AND type in (N'D')) " &
                                               "BEGIN ALTER TABLE [dbo].[tmpStartUP] ADD  CONSTRAINT [DF_tmpStartUP_PackingList]  DEFAULT ((0)) FOR [PackingList] END", "Struttura Tabella tmpStartUP"))
        listaScriptSql.Add(New QueryDaEseguire("IF NOT EXISTS (SELECT * FROM sys.objects WHERE object_id = OBJECT_ID(N'DF_tmpStartUP_CaricoBolleServer') AND type in (N'D')) " &
                                               "BEGIN ALTER TABLE [dbo].[tmpStartUP] ADD  CONSTRAINT [DF_tmpStartUP_CaricoBolleServer]  DEFAULT ((0)) FOR [CaricoBolleServer] END", "Struttura Tabella tmpStartUP"))
        listaScriptSql.Add(New QueryDaEseguire("IF NOT EXISTS (SELECT * FROM sys.objects WHERE object_id = OBJECT_ID(N'DF_tmpStartUP_ScaricoBolleServer') AND type in (N'D')) " &
                                               "BEGIN ALTER TABLE [dbo].[tmpStartUP] ADD  CONSTRAINT [DF_tmpStartUP_ScaricoBolleServer]  DEFAULT ((0)) FOR [ScaricoBolleServer] END", "Struttura Tabella tmpStartUP"))
        listaScriptSql.Add(New QueryDaEseguire("IF NOT EXISTS (SELECT * FROM sys.objects WHERE object_id = OBJECT_ID(N'DF_tmpStartUP_CaricoScontriniServer') AND type in (N'D')) " &
                                               "BEGIN ALTER TABLE [dbo].[tmpStartUP] ADD  CONSTRAINT [DF_tmpStartUP_CaricoScontriniServer]  DEFAULT ((0)) FOR [CaricoScontriniServer] END", "Struttura Tabella tmpStartUP"))
        listaScriptSql.Add(New QueryDaEseguire("IF NOT EXISTS (SELECT * FROM sys.objects WHERE object_id = OBJECT_ID(N'DF_tmpStartUP_ScaricoScontriniServer') AND type in (N'D')) " &
                                               "BEGIN ALTER TABLE [dbo].[tmpStartUP] ADD  CONSTRAINT [DF_tmpStartUP_ScaricoScontriniServer]  DEFAULT ((0)) FOR [ScaricoScontriniServer] END", "Struttura Tabella tmpStartUP"))
        listaScriptSql.Add(New QueryDaEseguire("IF NOT EXISTS (SELECT * FROM sys.objects WHERE object_id = OBJECT_ID(N'DF_tmpStartUP_CaricoBolleClient') AND type in (N'D')) " &
                                               "BEGIN ALTER TABLE [dbo].[tmpStartUP] ADD  CONSTRAINT [DF_tmpStartUP_CaricoBolleClient]  DEFAULT ((0)) FOR [CaricoBolleClient] END", "Struttura Tabella tmpStartUP"))
        listaScriptSql.Add(New QueryDaEseguire("IF NOT EXISTS (SELECT * FROM sys.objects WHERE object_id = OBJECT_ID(N'DF_tmpStartUP_ScaricoBolleClient') AND type in (N'D')) " &
                                               "BEGIN ALTER TABLE [dbo].[tmpStartUP] ADD  CONSTRAINT [DF_tmpStartUP_ScaricoBolleClient]  DEFAULT ((0)) FOR [ScaricoBolleClient] END", "Struttura Tabella tmpStartUP"))
        listaScriptSql.Add(New QueryDaEseguire("IF NOT EXISTS (SELECT * FROM sys.objects WHERE object_id = OBJECT_ID(N'DF_tmpStartUP_CaricoScontriniClient') AND type in (N'D')) " &
                                               "BEGIN ALTER TABLE [dbo].[tmpStartUP] ADD  CONSTRAINT [DF_tmpStartUP_CaricoScontriniClient]  DEFAULT ((0)) FOR [CaricoScontriniClient] END", "Struttura Tabella tmpStartUP"))
        listaScriptSql.Add(New QueryDaEseguire("IF NOT EXISTS (SELECT * FROM sys.objects WHERE object_id = OBJECT_ID(N'DF_tmpStartUP_ScaricoScontriniClient') AND type in (N'D')) " &
                                               "BEGIN ALTER TABLE [dbo].[tmpStartUP] ADD  CONSTRAINT [DF_tmpStartUP_ScaricoScontriniClient]  DEFAULT ((0)) FOR [ScaricoScontriniClient] END", "Struttura Tabella tmpStartUP"))
        listaScriptSql.Add(New QueryDaEseguire("IF NOT EXISTS (SELECT * FROM sys.objects WHERE object_id = OBJECT_ID(N'DF_tmpStartUP_CaricoRettifica') AND type in (N'D')) " &
                                               "BEGIN ALTER TABLE [dbo].[tmpStartUP] ADD  CONSTRAINT [DF_tmpStartUP_CaricoRettifica]  DEFAULT ((0)) FOR [CaricoRettifica] END", "Struttura Tabella tmpStartUP"))
        listaScriptSql.Add(New QueryDaEseguire("IF NOT EXISTS (SELECT * FROM sys.objects WHERE object_id = OBJECT_ID(N'DF_tmpStartUP_ScaricoRettifica') AND type in (N'D')) " &
                                               "BEGIN ALTER TABLE [dbo].[tmpStartUP] ADD  CONSTRAINT [DF_tmpStartUP_ScaricoRettifica]  DEFAULT ((0)) FOR [ScaricoRettifica] END", "Struttura Tabella tmpStartUP"))
        ' GiacenzaTotale is the column that getStockSyncBen and getStartUP sum. With this default,
        ' a row inserted without it counts as 0 in those sums instead of failing the insert.
        listaScriptSql.Add(New QueryDaEseguire("IF NOT EXISTS (SELECT * FROM sys.objects WHERE object_id = OBJECT_ID(N'DF_tmpStartUP_GiacenzaTotale') AND type in (N'D')) " &
                                               "BEGIN ALTER TABLE [dbo].[tmpStartUP] ADD  CONSTRAINT [DF_tmpStartUP_GiacenzaTotale]  DEFAULT ((0)) FOR [GiacenzaTotale] END", "Struttura Tabella tmpStartUP"))
        ' Creates the deletion log that the sync functions read. Column order is part of its
        ' contract: MovimentoCanc inserts with no column list, so its 19 selected values fill
        ' these 19 columns by position, from Tabella to DataIns. The table has no key, so nothing
        ' prevents a movement from being logged twice. An existing table of this name is left
        ' unchanged.
        listaScriptSql.Add(New QueryDaEseguire("IF NOT EXISTS (SELECT * FROM sys.objects WHERE object_id = OBJECT_ID(N'cancellazioni') AND type in (N'U')) " &
                                               "BEGIN " &
                                               " CREATE TABLE [dbo].[cancellazioni]([Tabella] [nvarchar](50) NOT NULL,[IDTabella] [int] NOT NULL,[IDNegozio] [nvarchar](10) NULL, " &
                                               "[TipoDocumento] [nvarchar](50) NULL,[CodiceDocumento] [nvarchar](50) NULL,[DataDocumento] [datetime] NULL,[RigaDocumento] [nvarchar](50) NULL, " &
                                               "[Anno] [nvarchar](5) NULL,[Stagione] [nvarchar](5) NULL,[TipoMovimento] [nvarchar](10) NULL,[IDArticolo] [nvarchar](50) NULL,[Quantita] [int] NULL, " &
                                               "[Peso] [decimal](18, 4) NULL,[Prezzo] [decimal](18, 4) NULL,[Costo] [decimal](18, 4) NULL,[Fornitore] [nvarchar](150) NULL,[DataSpedizione] [datetime] NULL, " &
                                               "[DataInsTabella] [datetime] NULL,[DataIns] [datetime] NULL) END", "Tabella Cancellazioni"))
        ' Defaults apply only to inserts that omit the column. MovimentoCanc supplies all 19
        ' values, so a NULL it passes stays NULL and none of these defaults takes effect for its
        ' rows.
        listaScriptSql.Add(New QueryDaEseguire("IF NOT EXISTS (SELECT * FROM sys.objects WHERE object_id = OBJECT_ID(N'DF_cancellazioniMovimenti_IDMovimento') AND type in (N'D')) " &
                                               "BEGIN ALTER TABLE [dbo].[cancellazioni] ADD  CONSTRAINT [DF_cancellazioniMovimenti_IDMovimento]  DEFAULT ((0)) FOR [IDTabella] END", "Struttura Tabella Cancellazioni"))
        listaScriptSql.Add(New QueryDaEseguire("IF NOT EXISTS (SELECT * FROM sys.objects WHERE object_id = OBJECT_ID(N'DF_cancellazioniMovimenti_Quantita') AND type in (N'D')) " &
                                               "BEGIN ALTER TABLE [dbo].[cancellazioni] ADD  CONSTRAINT [DF_cancellazioniMovimenti_Quantita]  DEFAULT ((0)) FOR [Quantita] END", "Struttura Tabella Cancellazioni"))
        ' Peso's default is 1. The other cancellazioni defaults are 0, or the current time for
        ' DataIns.
        listaScriptSql.Add(New QueryDaEseguire("IF NOT EXISTS (SELECT * FROM sys.objects WHERE object_id = OBJECT_ID(N'DF_cancellazioniMovimenti_Peso') AND type in (N'D')) " &
                                               "BEGIN ALTER TABLE [dbo].[cancellazioni] ADD  CONSTRAINT [DF_cancellazioniMovimenti_Peso]  DEFAULT ((1)) FOR [Peso] END", "Struttura Tabella Cancellazioni"))
        listaScriptSql.Add(New QueryDaEseguire("IF NOT EXISTS (SELECT * FROM sys.objects WHERE object_id = OBJECT_ID(N'DF_cancellazioni_Prezzo') AND type in (N'D')) " &
                                               "BEGIN ALTER TABLE [dbo].[cancellazioni] ADD  CONSTRAINT [DF_cancellazioni_Prezzo]  DEFAULT ((0)) FOR [Prezzo] END", "Struttura Tabella Cancellazioni"))
        listaScriptSql.Add(New QueryDaEseguire("IF NOT EXISTS (SELECT * FROM sys.objects WHERE object_id = OBJECT_ID(N'DF_cancellazioni_Costo') AND type in (N'D')) " &
                                               "BEGIN ALTER TABLE [dbo].[cancellazioni] ADD  CONSTRAINT [DF_cancellazioni_Costo]  DEFAULT ((0)) FOR [Costo] END", "Struttura Tabella Cancellazioni"))
        ' The functions compare DataIns with @daData and @aData. The trigger passes getdate()
        ' itself as its last value, so its rows get the deletion time with or without this
        ' default.
        listaScriptSql.Add(New QueryDaEseguire("IF NOT EXISTS (SELECT * FROM sys.objects WHERE object_id = OBJECT_ID(N'DF_cancellazioni_DataIns') AND type in (N'D')) " &
                                               "BEGIN ALTER TABLE [dbo].[cancellazioni] ADD  CONSTRAINT [DF_cancellazioni_DataIns]  DEFAULT (getdate()) FOR [DataIns] END", "Struttura Tabella Cancellazioni"))
        ' Drops MovimentoCanc when present so the next entry can create it, since CREATE TRIGGER
        ' fails on an existing name. Running the pair again replaces the trigger with the text
        ' below.
        listaScriptSql.Add(New QueryDaEseguire("IF EXISTS (SELECT * FROM sys.triggers where object_id = OBJECT_ID(N'[dbo].[MovimentoCanc]')) " &
                                               "BEGIN DROP TRIGGER [dbo].[MovimentoCanc] END", "Eliminazione eventuale MovimentoCanc"))
        ' After each DELETE statement on Movimento, copies the deleted rows into cancellazioni in
        ' one insert, so a multi-row delete logs every row that qualifies. A row is logged only if
        ' its shop exists in Negozio and its last change, DataMod or else DataIns, is not after
        ' that shop's SyncBen. With SyncBen at 10:00, a row inserted at 9:30 and never changed is
        ' logged, but one changed at 10:15 is not. A NULL SyncBen logs nothing for that shop.
        ' DataInsTabella keeps that last-change time, and DataIns keeps the time of deletion.
        listaScriptSql.Add(New QueryDaEseguire("CREATE TRIGGER [dbo].[MovimentoCanc] ON [dbo].[Movimento] AFTER DELETE AS BEGIN insert into cancellazioni " &
                                               "SELECT 'Movimento', deleted.IDMovimento, deleted.IDNegozio, deleted.TipoDocumento, deleted.CodiceDocumento, deleted.Data,  deleted.RigaDocumento, " &
                                               "deleted.Anno, deleted.Stagione, deleted.TipoMovimento, deleted.IDArticolo, deleted.Quantita,  deleted.Peso, " &
                                               "deleted.Prezzo,  deleted.Costo,  NULL AS Fornitore, deleted.data AS DataSpedizione, ISNULL(deleted.datamod,deleted.datains), getdate() " &
                                               "FROM  Negozio INNER JOIN deleted ON Negozio.IDNegozio =  deleted.IDNegozio WHERE(ISNULL(deleted.datamod, deleted.datains) <= Negozio.SyncBen) END", "Creazione Trigger MovimentoCanc"))

        ' The guard matches all five function type codes: FN, IF, TF, FS and FT (scalar, inline
        ' table, multi-statement table, and the two CLR kinds). The CREATE that follows therefore
        ' never meets an existing function of that name, whatever its kind.
        listaScriptSql.Add(New QueryDaEseguire(" IF EXISTS (SELECT * FROM sys.objects WHERE object_id = OBJECT_ID(N'[dbo].[getMovSyncBen]') AND type in (N'FN', N'IF', N'TF', N'FS', N'FT')) " &
                                               "BEGIN DROP FUNCTION [dbo].[getMovSyncBen]  END", "Eliminazione eventuale getMovSyncBen"))
        ' Returns non-receipt movements of @negozio dated after Negozio.SyncStartUPBen and not
        ' after @aData, whose last change falls in (@daData, @aData]. The lower bound is exclusive
        ' and the upper inclusive, so consecutive calls where one @aData becomes the next @daData
        ' neither lose nor repeat a change. A NULL SyncStartUPBen makes the date test unknown, and
        ' that shop gets no rows. Deleted rows come back from cancellazioni with Quantita 0 and
        ' their logged TipoMovimento. That branch has no TipoDocumento filter, so deleted
        ' receipts come through too and callers must filter. Both branches must keep the same
        ' column count and order, because the callers read columns by name from this result.
        listaScriptSql.Add(New QueryDaEseguire("CREATE FUNCTION [dbo].[getMovSyncBen] (@negozio as nvarchar(10), @daData as datetime, @adata as datetime) " &
                                               "RETURNS TABLE AS  " &
                                               "RETURN (" & vbCrLf &
                                               " --movimenti delle giornate che hanno dei movimenti presenti " & vbCrLf &
                                               " SELECT Movimento.IDNegozio, IDArticolo, Quantita, Data, TipoMovimento, CodiceDocumento, TipoDocumento, Prezzo, Costo, Stagione, Anno, RigaDocumento,NULL AS Fornitore, " &
                                                   "Data AS DataSpedizione, Movimento.DataIns FROM Movimento  INNER JOIN " &
                                                   "Negozio on movimento.idnegozio=Negozio.idnegozio " &
                                                   "WHERE (Movimento.IDNegozio = @negozio) AND (Movimento.[data] > Negozio.SyncStartUPBen) AND (Movimento.[data] <= @aData) AND (TipoDocumento <> N'Scontrino') and isnull(movimento.datamod,Movimento.DataIns)>@daData  and isnull(movimento.datamod,Movimento.DataIns)<=@aData" & vbCrLf &
                                                   "  UNION ALL " & vbCrLf &
                                                   " -- azzeramento  delle giornate non più presenti" & vbCrLf &
                                                   " SELECT cancellazioni.IDNegozio,cancellazioni.IDArticolo, 0 AS Quantita, " &
                                                       " cancellazioni.DataDocumento AS Data, cancellazioni.TipoMovimento, " &
                                                       " cancellazioni.CodiceDocumento,cancellazioni.TipoDocumento, " &
                                                       " cancellazioni.Prezzo, cancellazioni.Costo, cancellazioni.Stagione, cancellazioni.Anno, cancellazioni.RigaDocumento, cancellazioni.fornitore, " &
                                                       "cancellazioni.dataspedizione, cancellazioni.DataInsTabella " &
                                                   " FROM cancellazioni  INNER JOIN Negozio on cancellazioni.idnegozio=Negozio.idnegozio " &
                                                   " WHERE (cancellazioni.Tabella='Movimento') AND (cancellazioni.DataDocumento > Negozio.SyncStartUPBen) AND (cancellazioni.DataDocumento <= @aData) and cancellazioni.DataIns>@daData and cancellazioni.DataIns<=@aData  AND ( cancellazioni.IDNegozio=@negozio) )", "Creazione getMovSyncBen"))
        ' A tab instead of a space separates the condition from BEGIN; SQL Server accepts either
        ' as whitespace.
        listaScriptSql.Add(New QueryDaEseguire(" IF EXISTS (SELECT * FROM sys.objects  " &
                                               " WHERE object_id = OBJECT_ID(N'[dbo].[getMovIntSyncBen]') AND type in (N'FN', N'IF', N'TF', N'FS', N'FT'))" & vbTab &
                                               "BEGIN DROP FUNCTION [dbo].[getMovIntSyncBen]  END", "Eliminazione eventuale getMovIntSyncBen"))
        listaScriptSql.Add(New QueryDaEseguire(" CREATE FUNCTION [dbo].[getMovIntSyncBen] (@negozio as nvarchar(10), @daData as datetime, @aData as datetime)" &
                                               " RETURNS TABLE AS Return (" & vbCrLf &
                                               " --- BOLLE DI CARICO DA NEGOZI DELLO STESSO PROPRIETARIO " & vbCrLf &
                                               " SELECT MovInt.IDNegozio, CONVERT(nvarchar(10), MovInt.Data, 102) AS Data, 'Movimento' AS TipoDocumento, 'Interno' AS StatoDocumento, 'N' AS TipoFornitore, " &
                                                    "MovInt.IDDestinazione AS IDFornitore , MovInt.DescDestinazione AS DescFornitore, MovInt.IDDestinazione AS BenIDFornitore, " &
                                                    " MovInt.Articolo, MovInt.Collezione, MovInt.Taglia, MovInt.Colore, " &
                                                    " SUM(MovInt.Quantita) AS Quantita, AVG(MovInt.Prezzo) AS Prezzo, AVG(MovInt.CMP) AS Costo, CONVERT(nvarchar(10), MovInt.DataSpedizione, 102) AS DataSpedizione, convert(nvarchar(18),IDTServer) as IDTServer, Tiposku" &
                                                    " FROM (SELECT Movimento.IDNegozio, Movimento.Data, CAST(TrasferimentoT.IDNegozioDestinazione AS nvarchar(6)) AS IDDestinazione, CAST(TrasferimentoT.DescrizioneDestinazione AS nvarchar(30)) AS DescDestinazione, " &
                                                        "Movimento.Data AS DataSpedizione, Articolo.Articolo, CASE Articolo.Stagione WHEN 'C' THEN 'CCC' ELSE Articolo.Anno + REPLACE(REPLACE(Articolo.Stagione,'I','A'),'E','P') END AS Collezione," &
                                                        "Articolo.Taglia, Articolo.Colore, Movimento.Quantita  AS Quantita, Articolo.Prezzo, Articolo.CMP, TrasferimentoT.IDTRasferimentoTServer as IDTServer, coalesce(Articolo.TipoCodice,'A') as TipoSku " &
                                                        " FROM (SELECT * FROM getMovSyncBen(@negozio,@daData, @aData) WHERE (TipoDocumento =  N'Bolla') AND (TipoMovimento='Scarico')) AS Movimento" &
                                                            " INNER JOIN Articolo ON Movimento.IDArticolo = Articolo.IDArticolo" &
                                                            " INNER JOIN TrasferimentoT ON Movimento.CodiceDocumento = TrasferimentoT.IDTrasferimentoTServer INNER JOIN Negozio on TrasferimentoT.IDNegozioDestinazione = Negozio.IDNegozio" &
                                                        " WHERE (TrasferimentoT.IDNegozioDestinazione <> '')" &
                                                        " And  NOT (Negozio.SyncStartUPBen IS NULL)) AS MovInt  GROUP BY MovInt.IDNegozio, MovInt.Data, MovInt.Articolo, MovInt.Collezione, MovInt.Taglia, MovInt.Colore, MovInt.DataSpedizione, " &
                                                        "MovInt.IDDestinazione, MovInt.DescDestinazione, IDTServer, TipoSku" & vbCrLf &
                                                        " UNION ALL " & vbCrLf &
                                               " SELECT MovInt.IDNegozio, CONVERT(nvarchar(10), MovInt.Data, 102) AS Data, 'Movimento' AS TipoDocumento, 'Interno' AS StatoDocumento, 'N' AS TipoFornitore, " &
                                                    "MovInt.IDDestinazione AS IDFornitore , MovInt.DescDestinazione AS DescFornitore, MovInt.IDDestinazione AS BenIDFornitore, MovInt.Articolo, MovInt.Collezione, " &
                                                    "MovInt.Taglia, MovInt.Colore, SUM(MovInt.Quantita) AS Quantita, AVG(MovInt.Prezzo) AS Prezzo, AVG(MovInt.CMP) AS Costo, " &
                                                    "CONVERT(nvarchar(10), MovInt.DataSpedizione, 102) AS DataSpedizione, convert(nvarchar(18),IDTServer) as IDTServer,Tiposku" &
                                                " FROM (SELECT Movimento.IDNegozio, Movimento.Data, CAST(TrasferimentoT.IDNegozio AS nvarchar(6)) " &
                                                    "AS IDDestinazione, CAST(TrasferimentoT.DescrizioneMittente AS nvarchar(30)) AS DescDestinazione, Movimento.Data AS DataSpedizione, " &
                                                    "Articolo.Articolo, CASE Articolo.Stagione WHEN 'C' THEN 'CCC' ELSE Articolo.Anno + REPLACE(REPLACE(Articolo.Stagione,'I','A'),'E','P') END AS Collezione," &
                                                    "Articolo.Taglia, Articolo.Colore, Movimento.Quantita AS Quantita, Articolo.Prezzo, Articolo.CMP, TrasferimentoT.IDTRasferimentoTServer as IDTServer, coalesce(Articolo.TipoCodice,'A') as TipoSku " &
                                                    " FROM (SELECT * FROM getMovSyncBen(@negozio,@daData, @aData) WHERE (TipoDocumento =  N'Bolla') AND (TipoMovimento='Carico')) AS  " &
                                                    " Movimento INNER JOIN Articolo ON Movimento.IDArticolo = Articolo.IDArticolo" &
                                                    " INNER JOIN TrasferimentoT ON Movimento.CodiceDocumento = TrasferimentoT.IDTrasferimentoTServer" &
                                                    " WHERE (TrasferimentoT.IDNegozioDestinazione <> '')) AS MovInt" &
                                                " GROUP BY MovInt.IDNegozio, MovInt.Data, MovInt.Articolo, MovInt.Collezione, MovInt.Taglia, MovInt.Colore, MovInt.DataSpedizione, MovInt.IDDestinazione, MovInt.DescDestinazione, IDTServer, TipoSku)", "Creazione getMovIntSyncBen"))
        listaScriptSql.Add(New QueryDaEseguire(" IF EXISTS (SELECT * FROM sys.objects WHERE object_id = OBJECT_ID(N'[dbo].[getMovExtSyncBen]') AND type in (N'FN', N'IF', N'TF', N'FS', N'FT')) " &
                                               "BEGIN DROP FUNCTION [dbo].[getMovExtSyncBen]  END", "Eliminazione eventuale getMovExtSyncBen"))
        ' Groups four unioned kinds of getMovSyncBen row by shop, day text in yyyy.mm.dd form
        ' (style 102), counterpart, SKU, ship day, IDTServer and TipoSku. Quantita is summed and
        ' Prezzo and Costo are averaged, so movements at two times of one day merge. PackingList
        ' rows get a fixed supplier and a 'P' prefix. 'Bolla' rows of either TipoMovimento get
        ' 'NOT FOUND' when their destination shop has no SyncStartUPBen or the destination is ''.
        ' In the empty-destination branch the WHERE drops rows with no TrasferimentoT match,
        ' despite the LEFT JOIN. 'Rettifica' rows take the calling shop, TipoFornitore 'A' and an
        ' 'R' prefix.
        listaScriptSql.Add(New QueryDaEseguire(" CREATE FUNCTION [dbo].[getMovExtSyncBen] (@negozio as nvarchar(10),@daData as datetime,@aData as datetime)" &
                                               " RETURNS TABLE AS Return (" & vbCrLf &
                                               "SELECT IDNegozio, CONVERT(nvarchar(10), Data, 102) AS Data, 'Movimento' AS TipoDocumento, 'Esterno' AS StatoDocumento, " &
                                               "IDFornitore , DescFornitore, TipoFornitore, Articolo, Collezione, Taglia, Colore, " &
                                               "SUM(Quantita) AS Quantita, AVG(Prezzo) AS Prezzo, AVG(Costo) AS Costo, CONVERT(nvarchar(10),DataSpedizione,102) AS DataSpedizione, IDTServer, TipoSku FROM (" & vbCrLf &
                                               "--PACKING LIST " & vbCrLf &
                                               " SELECT MovPL.IDNegozio, MovPL.Data, 'BEN' as IDFornitore, 'BENCOM' AS DescFornitore,'F' AS TipoFornitore, MovPL.Articolo, MovPL.Collezione, MovPL.Taglia, MovPL.Colore, " &
                                                    "MovPL.Quantita, MovPL.Prezzo, MovPL.Costo, MovPL.DataSpedizione, 'P' + CodiceDocumento as IDTServer, TipoSku" &
                                                    " FROM (SELECT Movimento.IDNegozio, Movimento.Data, Articolo.Articolo, " &
                                                    "CASE Articolo.Stagione WHEN 'C' THEN 'CCC' ELSE Articolo.Anno + REPLACE(REPLACE(Articolo.Stagione,'I','A'),'E','P') END AS Collezione, " &
                                                    "Articolo.Taglia, Articolo.Colore, Movimento.Quantita, Articolo.Prezzo, Articolo.CMP AS Costo,  " &
                                                    " Movimento.DataSpedizione AS DataSpedizione, Movimento.CodiceDocumento, coalesce(Articolo.TipoCodice,'A') as TipoSku" &
                                                    " FROM Articolo INNER JOIN " &
                                                    "(SELECT IDNegozio, IDArticolo, Quantita, Data, TipoMovimento, CodiceDocumento, TipoDocumento, Prezzo, Costo, Stagione, Anno, " &
                                                    " RigaDocumento, Fornitore, DataSpedizione FROM dbo.getMovSyncBen(@negozio, @daData, @aData) AS getMovSyncBen_1 WHERE (TipoDocumento = N'PackingList')) AS Movimento ON Articolo.IDArticolo = Movimento.IDArticolo ) AS MovPL " &
                                                    "UNION ALL  " & vbCrLf &
                                                    "  --- BOLLE A NEGOZI NON SINCRONIZZATI " & vbCrLf &
                                                    " SELECT Movimento.IDNegozio,Movimento.Data, '' as IDFornitore, 'NOT FOUND' AS DescFornitore, 'F' AS TipoFornitore, Articolo.Articolo," &
                                                    "CASE Articolo.Stagione WHEN 'C' THEN 'CCC' ELSE Articolo.Anno + REPLACE(REPLACE(Articolo.Stagione,'I','A'),'E','P') END AS Collezione, " &
                                                    " Articolo.Taglia, Articolo.Colore, Movimento.Quantita, Articolo.Prezzo, Articolo.CMP AS Costo, Movimento.Data AS DataSpedizione, " &
                                                    "CodiceDocumento as IDTServer, coalesce(Articolo.TipoCodice,'A') as TipoSku" &
                                                    " FROM (SELECT * FROM getMovSyncBen(@negozio,@daData, @aData) " &
                                                    "WHERE (TipoDocumento =  N'Bolla')) AS Movimento  INNER JOIN Articolo ON Movimento.IDArticolo = Articolo.IDArticolo " &
                                                    "INNER JOIN TrasferimentoT ON Movimento.CodiceDocumento = TrasferimentoT.IDTrasferimentoTServer " &
                                                    "INNER JOIN Negozio on TrasferimentoT.IDNegozioDestinazione = Negozio.IDNegozio " &
                                                    "WHERE (TrasferimentoT.IDNegozioDestinazione <> '' And Negozio.SyncStartUPBen IS NULL) " &
                                                    "UNION ALL " & vbCrLf &
                                                    "  --- BOLLE A FORNITORI/CLIENTI(SENZA NEGOZIO) " & vbCrLf &
                                                    " SELECT Movimento.IDNegozio,Movimento.Data, '' as IDFornitore, 'NOT FOUND' AS DescFornitore, 'F' AS TipoFornitore," &
                                                    " Articolo.Articolo,CASE Articolo.Stagione WHEN 'C' THEN 'CCC' ELSE Articolo.Anno + REPLACE(REPLACE(Articolo.Stagione,'I','A'),'E','P') END AS Collezione, " &
                                                    " Articolo.Taglia, Articolo.Colore, Movimento.Quantita, Articolo.Prezzo, Articolo.CMP AS Costo, Movimento.Data AS DataSpedizione, " &
                                                    "CodiceDocumento as IDTServer, coalesce(Articolo.TipoCodice,'A') as TipoSku" &
                                                    " FROM (SELECT * FROM getMovSyncBen(@negozio,@daData, @aData) " &
                                                    "WHERE (TipoDocumento =  N'Bolla')) AS Movimento  INNER JOIN Articolo ON Movimento.IDArticolo = Articolo.IDArticolo " &
                                                    "LEFT JOIN TrasferimentoT ON Movimento.CodiceDocumento = TrasferimentoT.IDTrasferimentoTServer " &
                                                    "WHERE (TrasferimentoT.IDNegozioDestinazione = '') " &
                                               "UNION ALL " & vbCrLf &
                                               " --- RETTIFICHE " & vbCrLf &
                                               " SELECT Movimento.IDNegozio,  Movimento.Data AS Data, @negozio AS IDFornitore, '' AS DescFornitore, 'A' AS TipoFornitore, " &
                                                    "Articolo.Articolo,CASE Articolo.Stagione WHEN 'C' THEN 'CCC' ELSE Articolo.Anno + REPLACE(REPLACE(Articolo.Stagione,'I','A'),'E','P') END AS Collezione, " &
                                                    " Articolo.Taglia, Articolo.Colore, Movimento.Quantita, Articolo.Prezzo, Articolo.CMP AS Costo, Movimento.Data AS DataSpedizione," &
                                                    " 'R' + CodiceDocumento as IDTServer, coalesce(Articolo.TipoCodice,'A') as TipoSku" &
                                               " FROM (SELECT * FROM getMovSyncBen(@negozio,@daData,@aData) " &
                                                   "WHERE (TipoDocumento =  N'Rettifica')  ) AS Movimento  INNER JOIN  " &
                                                   "Articolo ON Movimento.IDArticolo = Articolo.IDArticolo) AS MovExt " &
                                               "GROUP BY IDNegozio, CONVERT(nvarchar(10), Data, 102), IDFornitore, DescFornitore, TipoFornitore, Articolo, Collezione, Taglia, Colore,  " &
                                               "CONVERT(nvarchar(10), DataSpedizione, 102), IDTServer, TipoSku)", "Creazione getMovExtSyncBen"))
        listaScriptSql.Add(New QueryDaEseguire(" IF EXISTS (SELECT * FROM sys.objects WHERE object_id = OBJECT_ID(N'[dbo].[getSalesSyncBen]') AND type in (N'FN', N'IF', N'TF', N'FS', N'FT')) " &
                                               "BEGIN DROP FUNCTION [dbo].[getSalesSyncBen]  END", "Eliminazione eventuale getSalesSyncBen"))
        ' Returns receipts of @negozio as three branches with the same 19 columns, each limited to
        ' rows changed in (@daData, @aData] and dated after SyncStartUPBen. Sold lines pair each
        ' Scontrino movement with its ScontrinoD row. Quantita is the movement negated, Prezzo is
        ' Importo divided by the line quantity, and DeduzioneD is PrezzoAn minus that price: 90
        ' over 2 with PrezzoAn 50 gives 45 and 5. A line quantity of 0 makes the whole query fail.
        ' Coupon rows give one row per receipt, promo code and collection, numbered within the
        ' receipt in no set order. Deleted receipts give one 'Cancellato' row with IDD -1.
        listaScriptSql.Add(New QueryDaEseguire(" CREATE FUNCTION [dbo].[getSalesSyncBen] (@negozio as nvarchar(10), @daData as datetime, @aData as datetime)" &
                                              " RETURNS TABLE AS Return ( " & vbCrLf &
                                              " SELECT ScontrinoT.IDNegozio, CONVERT(nvarchar(10), ScontrinoT.Data, 102) AS Data, 'Scontrino' AS Tipo, " &
                                              "'Inserito' AS Stato, CONVERT(nvarchar(8), ScontrinoT.Data, 108) AS Tempo, ScontrinoT.IDScontrinoTServer AS IDT, " &
                                              "ScontrinoT.Totale AS Importo, ScontrinoT.Deduzione AS DeduzioneT,  Movimento.IDMovimento AS IDD, " &
                                              "Articolo.Articolo, CASE Articolo.Stagione WHEN 'C' THEN 'CCC' ELSE Articolo.Anno + REPLACE(REPLACE(Articolo.Stagione, 'I', 'A'), 'E', 'P') " &
                                              "END AS Collezione, Articolo.Taglia, Articolo.Colore, Movimento.Quantita * - 1 AS Quantita, CONVERT(decimal(18, 4),  " &
                                              "ScontrinoD.Importo / ScontrinoD.Quantita) AS Prezzo, ScontrinoD.PrezzoAn - CONVERT(decimal(18, 4), ScontrinoD.Importo / ScontrinoD.Quantita) AS DeduzioneD, " &
                                              "ScontrinoD.CostoAn AS Costo, coalesce(Articolo.TipoCodice,'A') as TipoSku, N'' AS CodiceSku " &
                                              "FROM ScontrinoD INNER JOIN " &
                                              "(SELECT     Movimento_1.IDMovimento, CodiceDocumento, RigaDocumento, Quantita, Stagione, Anno " &
                                              "FROM Movimento AS Movimento_1 INNER JOIN Negozio on movimento_1.idnegozio=Negozio.idnegozio " &
                                              "WHERE (Movimento_1.IDNegozio = @negozio) AND (isnull(Movimento_1.Datamod,Movimento_1.DataIns) > @dadata) AND " &
                                              "(isnull(Movimento_1.Datamod,Movimento_1.DataIns) <= @adata) AND ([Data] > Negozio.SyncStartUPBen) AND ([Data] <= @adata) AND (TipoDocumento = N'Scontrino')) " &
                                              "AS Movimento ON  ScontrinoD.IDScontrinoDServer = Movimento.RigaDocumento AND ScontrinoD.IDScontrinoTServer = Movimento.CodiceDocumento " &
                                              "INNER JOIN ScontrinoT ON ScontrinoD.IDScontrinoTServer = ScontrinoT.IDScontrinoTServer INNER JOIN " &
                                              "Articolo ON ScontrinoD.IDArticolo = Articolo.IDArticolo " & vbCrLf &
                                               " UNION ALL " & vbCrLf &
                                              " SELECT ScontrinoT.IDNegozio, CONVERT(nvarchar(10), ScontrinoT.Data, 102) AS Data, 'Scontrino' AS Tipo, 'Inserito' AS Stato, " &
                                              "CONVERT(nvarchar(8), ScontrinoT.Data, 108) AS Tempo, ScontrinoT.IDScontrinoTServer AS IDT, ScontrinoT.Totale AS Importo, ScontrinoT.Deduzione AS DeduzioneT,  " &
                                              "ROW_NUMBER () OVER(PARTITION BY ScontrinoT.IDScontrinoTServer ORDER BY ScontrinoT.IDScontrinoTServer ) AS IDD, 'COUPON' AS Articolo, " &
                                              "Movimento.Anno + Movimento.Stagione AS Collezione, 'UND' AS Taglia, 'UND' AS Colore, " &
                                              "1 AS Quantita, 0 AS Prezzo, 0 AS DeduzioneD, 0 AS Costo, 'C' AS TipoSku, ScontrinoT_Promo.Codice AS CodiceSku " &
                                              " FROM ScontrinoD INNER JOIN " &
                                              "(SELECT IDMovimento, CodiceDocumento, RigaDocumento, Quantita, Stagione, Anno FROM Movimento AS Movimento_1 INNER JOIN Negozio on movimento_1.idnegozio=Negozio.idnegozio " &
                                              "WHERE (Movimento_1.IDNegozio = @negozio) AND (isnull(Movimento_1.Datamod,Movimento_1.DataIns) > @daData) AND " &
                                              "(isnull(Movimento_1.Datamod,Movimento_1.DataIns) <= @aData) AND ([Data] > Negozio.SyncStartUPBen) AND ([Data] <= @aData) AND (TipoDocumento = N'Scontrino')) " &
                                              "AS Movimento ON ScontrinoD.IDScontrinoDServer = Movimento.RigaDocumento AND ScontrinoD.IDScontrinoTServer = Movimento.CodiceDocumento INNER JOIN  " &
                                              "ScontrinoT ON ScontrinoD.IDScontrinoTServer = ScontrinoT.IDScontrinoTServer INNER JOIN " &
                                              "ScontrinoT_Promo ON ScontrinoT.IDScontrinoTServer = ScontrinoT_Promo.IDScontrinoTServer " &
                                              "WHERE (ScontrinoT_Promo.Circuito = N'BENETTON') AND (ScontrinoT_Promo.Tipo = N'BS') " &
                                              " GROUP BY ScontrinoT.IDNegozio, CONVERT(nvarchar(10), ScontrinoT.Data, 102), CONVERT(nvarchar(8), ScontrinoT.Data, 108), " &
                                              "ScontrinoT.IDScontrinoTServer, ScontrinoT.Totale, ScontrinoT.Deduzione, Movimento.Anno + Movimento.Stagione, ScontrinoT_Promo.Codice " & vbCrLf &
                                               " UNION ALL " & vbCrLf &
                                               " -- Delle cancellazioni vengono comunicati solo i dati di testata!!!!" & vbCrLf &
                                              " SELECT Cancellazioni.IDNegozio, CONVERT(nvarchar(10), DataDocumento,102)AS Data, 'Scontrino' AS Tipo, 'Cancellato' AS Stato, " &
                                              "CONVERT(nvarchar(8), DataDocumento,108)AS Tempo, CodiceDocumento As IDT, 0 AS Importo, 0 AS DeduzioneT, -1 AS IDD, '' AS Articolo,'' AS Collezione,'' AS Taglia, " &
                                              "'' AS Colore, 0 AS Quantita, 0 AS Prezzo, 0 AS DeduzioneD,0 AS Costo,'A' AS TipoSku,N'' AS CodiceSku " &
                                              " FROM cancellazioni INNER JOIN Negozio on cancellazioni.idnegozio=Negozio.idnegozio WHERE (Tabella = N'Movimento') AND (Cancellazioni.DataIns > @daData) AND " &
                                              "(Cancellazioni.DataIns <= @aData) AND (DataDocumento > Negozio.SyncStartUPBen) AND (DataDocumento <= @aData) AND " &
                                              " (TipoDocumento = N'Scontrino') AND (Cancellazioni.IDNegozio = @negozio) " &
                                              " GROUP BY CodiceDocumento, DataDocumento, TipoDocumento, Cancellazioni.IDNegozio )", "Creazione Funzione getSalesSyncBen"))
        listaScriptSql.Add(New QueryDaEseguire(" IF EXISTS (SELECT * FROM sys.objects WHERE object_id = OBJECT_ID(N'[dbo].[getStockSyncBen]') AND type in (N'FN', N'IF', N'TF', N'FS', N'FT')) " &
                                               "BEGIN DROP FUNCTION [dbo].[getStockSyncBen]  END", "Eliminazione eventuale getStockSyncBen"))
        ' Reports the stock held in tmpStartUP for each SKU of @negozio that was touched in the
        ' window. ArticoliMov lists SKUs from movements changed in (@daData, @aData] and from
        ' deletions logged then, both dated up to @aData; unlike the other functions, it has no
        ' SyncStartUPBen test. Every matching tmpStartUP row of the shop is summed, so two ids for
        ' one SKU holding 3 and -1 give Giacenza 2. A touched SKU with no tmpStartUP row returns
        ' nothing, and data is the day of the call. The REPLACE calls run in the other order,
        ' which yields the same Collezione.
        listaScriptSql.Add(New QueryDaEseguire(" CREATE  FUNCTION [dbo].[getStockSyncBen] ( @negozio as nvarchar(10), @daData as datetime, @aData as datetime, @SoloQtaPositive as integer )" &
                                               " RETURNS TABLE AS Return ( " & vbCrLf &
                                               " select IDNegozio, Articolo,Collezione, Taglia, Colore, SUM(Giacenza) as Giacenza, MAX(Costo) as Costo,convert(nvarchar(10),getdate(),102) as data, TipoSku FROM" & vbCrLf &
                                               " (SELECT tmpStartUP.IDNegozio, CONVERT(nvarchar(10), tmpStartUP.DataAggTotaleGiacenza, 102) AS DataAgg,  " &
                                               "Articolo.Articolo, CASE Articolo.Stagione WHEN 'C' THEN 'CCC' ELSE Articolo.Anno + REPLACE(REPLACE(Articolo.Stagione,'E','P'),'I','A') END AS Collezione, " &
                                               "Articolo.Taglia, Articolo.Colore, tmpStartUP.GiacenzaTotale AS Giacenza, Articolo.CMP as Costo, coalesce(Articolo.TipoCodice,'A') as TipoSku " &
                                               "FROM tmpStartUP INNER JOIN Articolo ON tmpStartUP.IDArticolo = Articolo.IDArticolo INNER JOIN " & vbCrLf &
                                               " (SELECT IDNegozio, Articolo.Articolo, Articolo.Taglia, Articolo.Colore, CASE Articolo.Stagione WHEN 'C' THEN 'CCC' ELSE Articolo.Anno + REPLACE(REPLACE(Articolo.Stagione,'E','P'),'I','A') END AS Collezione " &
                                               "FROM (SELECT IDNegozio, IDArticolo FROM Movimento WHERE (IDNegozio = @negozio) AND (isnull(Datamod,DataIns) > @daData) AND (isnull(Datamod,DataIns) <= @aData) and ([Data]<=@aData) UNION ALL " &
                                               "SELECT IDNegozio, IDArticolo FROM cancellazioni AS cancellazioni_1 WHERE (Tabella = 'Movimento') AND (IDNegozio = @negozio) AND (DataIns > @daData) AND " &
                                               "(DataIns <= @aData) AND (DataDocumento <= @aData)) as ElencoArticoli inner join articolo on ElencoArticoli.IDArticolo=Articolo.IDArticolo GROUP BY IDNegozio, Articolo.Articolo, Articolo.Taglia, Articolo.Colore, " &
                                               "CASE Articolo.Stagione WHEN 'C' THEN 'CCC' ELSE Articolo.Anno + REPLACE(REPLACE(Articolo.Stagione,'E','P'),'I','A') END ) AS ArticoliMov " & vbCrLf &
                                               " ON Articolo.Articolo = ArticoliMov.Articolo AND Articolo.Taglia = ArticoliMov.Taglia  AND " &
                                               "Articolo.Colore = ArticoliMov.Colore AND (CASE Articolo.Stagione WHEN 'C' THEN 'CCC' ELSE Articolo.Anno + REPLACE(REPLACE(Articolo.Stagione,'E','P'),'I','A') END) = " &
                                               "ArticoliMov.Collezione AND  tmpStartUP.IDNegozio = ArticoliMov.IDNegozio) as Dati  group by IDNEgozio, Articolo,Collezione, Taglia, Colore, TipoSku)", "Creazione Funzione getStockSyncBen"))

        listaScriptSql.Add(New QueryDaEseguire("IF EXISTS (SELECT * FROM sys.objects WHERE object_id = OBJECT_ID(N'[dbo].[getStartUP]') AND type in (N'FN', N'IF', N'TF', N'FS', N'FT')) " &
                                                    "BEGIN DROP FUNCTION [dbo].[getStartUP]  END", "Eliminazione eventuale getStartUP"))

        ' Totals tmpStartUP.GiacenzaTotale for all shops at once, per Articolo, Collezione,
        ' Taglia, Colore and TipoSku, and drops groups whose total is zero, so rows of 5 and -5
        ' give no output. IDArticolo is the constant 0 because one output row can merge several
        ' article ids. Costo and Prezzo are the highest Articolo.costo and prezzo in the group;
        ' this function reads costo, whereas getStockSyncBen reads CMP.
        listaScriptSql.Add(New QueryDaEseguire(" CREATE FUNCTION [dbo].[getStartUP] () " &
                                  "RETURNS TABLE AS Return ( " & vbCrLf &
                                  " SELECT 0 as IDArticolo, IDNegozio, SUM(Quantita) as Quantita, Articolo, Collezione, Taglia, Colore, max(costo) as Costo, max(Prezzo) as Prezzo, TipoSku from " & vbCrLf &
                                  " (Select Articolo.[IDArticolo] ,[IDNegozio],[GiacenzaTotale] as Quantita ,Articolo.Articolo, CASE Articolo.Stagione WHEN 'C' THEN 'CCC' ELSE Articolo.Anno + REPLACE(REPLACE(Articolo.Stagione,'E','P'),'I','A') " &
                                  "END AS Collezione ,Articolo.Taglia,Articolo.Colore,articolo.costo,articolo.prezzo, coalesce(Articolo.TipoCodice,'A') as TipoSku " &
                                  "FROM [tmpStartUP] inner join Articolo on Articolo.IDArticolo=tmpstartup.idarticolo) as DAti" & vbCrLf &
                                  " group by IDNegozio, Articolo, Collezione, Taglia, Colore, TipoSku HAVING sum(Quantita)<>0) ", "Creazione Funzione getStartUP"))
        listaScriptSql.Add(New QueryDaEseguire("IF EXISTS (SELECT * FROM sys.objects WHERE object_id = OBJECT_ID(N'[dbo].[getPreStartUPSyncBen]') AND type in (N'FN', N'IF', N'TF', N'FS', N'FT')) " &
                                               "BEGIN DROP FUNCTION [dbo].[getPreStartUPSyncBen]  END", "Eliminazione eventuale getPreStartUPSyncBen"))
        ' Returns changes in (@daData, @aData] to movements of every TipoDocumento dated on or
        ' before the shop's SyncStartUPBen, the range that getMovSyncBen leaves out. Live rows
        ' keep their quantity. A logged deletion whose DataInsTabella is after SyncStartUPBen
        ' gives 0, and one on or before it gives the quantity negated, so 4 becomes -4. A NULL
        ' DataInsTabella matches neither branch. IDTServer keeps each movement on its own row, and
        ' Data and DataSpedizione both become SyncStartUPBen. Each -- comment in this text ends
        ' with vbCrLf; without it, the rest of the statement would be commented out.
        listaScriptSql.Add(New QueryDaEseguire(" CREATE FUNCTION [dbo].[getPreStartUPSyncBen] " & vbCrLf &
                                               " (-- Add the parameters for the function here" & vbCrLf &
                                               " @negozio as nvarchar(10), @daData as datetime, @aData  as datetime) " &
                                               "RETURNS TABLE AS RETURN (" & vbCrLf &
                                               " --movimenti delle giornate che hanno dei movimenti presenti" & vbCrLf &
                                               " SELECT IDTServer, Dati.IDNegozio, IDArticolo, SUM(Quantita) as Quantita, Negozio.SyncStartUpBEN as  Data, CodiceDocumento, AVG(Prezzo) as Prezzo, avg(Costo) as Costo, Stagione, Anno, Negozio.SyncStartUpBEN as  DataSpedizione, idFornitore, DescFornitore, TipoFornitore, Articolo, Collezione, Taglia, Colore, TipoSku" & vbCrLf &
                                               " from" & vbCrLf &
                                               " (SELECT Movimento.IDMovimento as IDTServer, Movimento.IDNegozio, Movimento.IDArticolo, Quantita, Data, TipoMovimento, CodiceDocumento, TipoDocumento, Movimento.Prezzo, Movimento.Costo, Movimento.Stagione, Movimento.Anno, RigaDocumento,Data AS DataSpedizione, Movimento.DataIns, @negozio as idFornitore, '' as DescFornitore, 'A' as TipoFornitore, " & vbCrLf &
                                               " Articolo.Articolo, CASE Articolo.Stagione WHEN 'C' THEN 'CCC' ELSE Articolo.Anno + REPLACE(REPLACE(Articolo.Stagione,'I','A'),'E','P') END AS Collezione, Articolo.Taglia, Articolo.Colore, coalesce(Articolo.TipoCodice,'A') as TipoSku FROM Movimento INNER JOIN Negozio on movimento.idnegozio=Negozio.idnegozio inner join Articolo on Movimento.IDArticolo = Articolo.IDArticolo" & vbCrLf &
                                               " WHERE (Movimento.IDNegozio = @negozio) AND (Movimento.[data] <= Negozio.SyncStartUPBen) AND (isnull(Movimento.Datamod,Movimento.DataIns) > @daData) AND (isnull(Movimento.Datamod,Movimento.DataIns) <= @aData) UNION ALL" & vbCrLf &
                                               " -- azzeramento  delle giornate non più presenti" & vbCrLf &
                                               " SELECT Cancellazioni.IDTabella, cancellazioni.IDNegozio,cancellazioni.IDArticolo, 0 as Quantita , " &
                                               " cancellazioni.DataDocumento AS Data, cancellazioni.TipoMovimento, " &
                                               " cancellazioni.CodiceDocumento,cancellazioni.TipoDocumento," &
                                               " cancellazioni.Prezzo, cancellazioni.Costo, cancellazioni.Stagione, cancellazioni.Anno, cancellazioni.RigaDocumento, coalesce(cancellazioni.dataspedizione,cancellazioni.DataDocumento) as dataspedizione ," &
                                               " cancellazioni.DataInsTabella, @negozio as idFornitore, '' as DescFornitore, 'A' as TipoFornitore, Articolo.Articolo, CASE Articolo.Stagione WHEN 'C' THEN 'CCC' ELSE Articolo.Anno + REPLACE(REPLACE(Articolo.Stagione,'I','A'),'E','P') END AS Collezione, Articolo.Taglia, Articolo.Colore, coalesce(Articolo.TipoCodice,'A') as TipoSku" &
                                               " FROM cancellazioni INNER JOIN Negozio on cancellazioni.idnegozio=Negozio.idnegozio inner join" &
                                               " Articolo on cancellazioni.IDArticolo = Articolo.IDArticolo" &
                                               " WHERE (cancellazioni.IDNegozio = @negozio) AND (cancellazioni.Tabella='Movimento')" &
                                               " AND (cancellazioni.DataDocumento <= Negozio.SyncStartUPBen)" &
                                               " AND (cancellazioni.[DataIns]>@daData) AND (cancellazioni.[DataIns]<=@aData)  and (Cancellazioni.[DataInsTabella]>Negozio.SyncStartUPBen)" &
                                               " UNION ALL " &
                                               " SELECT Cancellazioni.IDTabella, cancellazioni.IDNegozio,cancellazioni.IDArticolo, cancellazioni.Quantita * -1 as Quantita , " &
                                               " cancellazioni.DataDocumento AS Data, cancellazioni.TipoMovimento, " &
                                               " cancellazioni.CodiceDocumento,cancellazioni.TipoDocumento," &
                                               " cancellazioni.Prezzo, cancellazioni.Costo, cancellazioni.Stagione, cancellazioni.Anno, cancellazioni.RigaDocumento, coalesce(cancellazioni.dataspedizione,cancellazioni.DataDocumento) as dataspedizione ," &
                                               " cancellazioni.DataInsTabella, @negozio as idFornitore, '' as DescFornitore, 'A' as TipoFornitore, Articolo.Articolo, CASE Articolo.Stagione WHEN 'C' THEN 'CCC' ELSE Articolo.Anno + REPLACE(REPLACE(Articolo.Stagione,'I','A'),'E','P') END AS Collezione, Articolo.Taglia, Articolo.Colore, coalesce(Articolo.TipoCodice,'A') as TipoSku" &
                                               " FROM cancellazioni INNER JOIN Negozio on cancellazioni.idnegozio=Negozio.idnegozio inner join" &
                                               " Articolo on cancellazioni.IDArticolo = Articolo.IDArticolo" &
                                               " WHERE (cancellazioni.IDNegozio = @negozio) AND (cancellazioni.Tabella='Movimento')" &
                                               " AND (cancellazioni.DataDocumento <= Negozio.SyncStartUPBen)" &
                                               " AND (cancellazioni.[DataIns]>@daData) AND (cancellazioni.[DataIns]<=@aData) and (Cancellazioni.[DataInsTabella]<=Negozio.SyncStartUPBen)" &
                                               " ) AS Dati INNER JOIN Negozio ON Dati.IDNegozio= Negozio.IDNegozio" &
                                               " GROUP BY IDTServer, Dati.IDNegozio, IDArticolo, Data, CodiceDocumento, Stagione, Anno, DataSpedizione, idFornitore, DescFornitore, TipoFornitore, Articolo, Collezione, Taglia, Colore, TipoSku ,Negozio.SyncStartUpBEN)", "Creazione Funzione Pre-StartUP"))

        ' Removes NegozioInsMod if it exists. No entry in this list creates it again, so after a
        ' run Negozio has no trigger of that name.
        listaScriptSql.Add(New QueryDaEseguire("IF  EXISTS (SELECT * FROM sys.triggers WHERE object_id = OBJECT_ID(N'[dbo].[NegozioInsMod]')) DROP TRIGGER [dbo].[NegozioInsMod]", "Eliminazione dell'eventuale trigger di eliminazione cancellazione"))

        ' Type P restricts the match to a stored procedure, so another kind of object named
        ' creaTblColori is not dropped and makes the CREATE below fail.
        listaScriptSql.Add(New QueryDaEseguire("IF EXISTS (SELECT * FROM sys.objects WHERE object_id = OBJECT_ID(N'[dbo].[creaTblColori]') AND type = N'P') " &
                                                "BEGIN DROP PROCEDURE [dbo].[creaTblColori]  " &
                                                 "END", "Eliminazione creaTblColori"))

        ' Syncs tblColore in the database named by @dbDestinazione from local Desvar rows with
        ' Chiave 'COLORE', tagged with @cliente. Each step is built as text, with @cliente as a
        ' quoted literal and @dbDestinazione as the name prefix, and run through sp_executesql
        ' without a transaction. It updates matched codes whose Descrizione, Sequenza or RGB
        ' differ, keeping the old RGB when Lingue is NULL, and inserts new codes with 'FFFFFF'
        ' when Lingue is NULL. Then, for every Cliente, it turns '' into NULL and keeps the last
        ' six characters of longer values, so 'FF00AA11' becomes '00AA11'.
        listaScriptSql.Add(New QueryDaEseguire(" CREATE PROCEDURE [dbo].[creaTblColori] " & vbCrLf &
        "@cliente AS nvarchar(20)," & vbTab & "@dbDestinazione AS nvarchar(MAX) " & vbCrLf &
        "AS BEGIN    DECLARE @sql nvarchar(max)  " & vbCrLf &
        "-- aggiorno gli esistenti " & vbCrLf &
        "SET @sql = N'UPDATE ' + @dbDestinazione + '.[dbo].[tblColore] SET  [Descrizione] = [Colori].[Descrizione], [Sequenza] = [Colori].[Sequenza], [RGB] = ISNULL([Colori].[Lingue], ' + @dbDestinazione + '.[dbo].[tblColore].[RGB])" & vbTab &
        "FROM ' + @dbDestinazione + '.[dbo].[tblColore] INNER JOIN (SELECT ''' + @cliente + ''' AS Cliente, [Codice], [Descrizione], [Sequenza], [Lingue] FROM [Desvar] WHERE ([Chiave] = ''COLORE'')) AS [Colori] ON " &
        "' + @dbDestinazione + '.[dbo].[tblColore].[Codice] = [Colori].[Codice] AND ' + @dbDestinazione + '.[dbo].[tblColore].[Cliente] = [Colori].[Cliente] " &
        "WHERE ' + @dbDestinazione + '.[dbo].[tblColore].[Descrizione]<>[Colori].[Descrizione] " &
        "OR ' + @dbDestinazione + '.[dbo].[tblColore].[Sequenza]<>[Colori].[Sequenza] OR ISNULL(' + @dbDestinazione + '.[dbo].[tblColore].[RGB],''FFFFFF'')<>ISNULL([Colori].[Lingue], ' + @dbDestinazione + '.[dbo].[tblColore].[RGB])' " & vbCrLf &
        "EXEC sp_executesql @sql " & vbCrLf &
        "-- inserisco i nuovi valori " & vbCrLf &
        "SET @sql = N'INSERT INTO ' + @dbDestinazione + '.[dbo].[tblColore]([Cliente],[Codice],[Descrizione],[Sequenza],[RGB]) " &
        "SELECT Colori.Cliente, Colori.Codice, Colori.Descrizione, Colori.Sequenza, ISNULL(Colori.Lingue, N''FFFFFF'') AS RGB" & vbTab &
        "FROM ' + @dbDestinazione + '.[dbo].[tblColore] RIGHT OUTER JOIN (SELECT ''' + @cliente + ''' AS Cliente, Codice, Descrizione, Sequenza, Lingue FROM Desvar WHERE (Chiave = ''COLORE'')) AS Colori ON " &
        "' + @dbDestinazione + '.[dbo].[tblColore].Codice = Colori.Codice AND ' + @dbDestinazione + '.[dbo].[tblColore].[Cliente] = [Colori].[Cliente]" & vbTab &
        "WHERE (' + @dbDestinazione + '.[dbo].[tblColore].Codice IS NULL)' " & vbCrLf &
        "EXEC sp_executesql @sql " & vbCrLf &
        "-- aggiorno RGB vuoti " & vbCrLf &
        "SET @sql = N'update ' + @dbDestinazione + '.[dbo].[tblColore] set RGB=NULL where RGB ='''' ' " & vbCrLf &
        "EXEC sp_executesql @sql " & vbCrLf &
        "-- aggiorno da ARGB in RGB " & vbCrLf &
        "SET @sql = N'update ' + @dbDestinazione + '.[dbo].[tblColore] set RGB=RIGHT(rgb,6) where len(RGB)>6'     " & vbCrLf &
        "EXEC sp_executesql @sql " & vbCrLf &
        "END ", "Creazione Procedure creaTblColori"))
        ' Adds VAT code '22' at rate 22 only if tblIva lacks that code, so reruns add nothing.
        ' UserIns is a fixed literal, and DataIns is the time of the run.
        listaScriptSql.Add(New QueryDaEseguire("IF NOT EXISTS (SELECT * FROM tblIva " &
                                               "WHERE cod_iva='22') " &
                                               "INSERT INTO [tblIva]([cod_iva],[des_iva],[prc_iva],[prc_indetraibile],[flg_iva_esente],[flg_plafond],[UserIns],[DataIns]) VALUES('22','IVA 22',22,0,0,0,'PRIRIMEX',getdate())", "Creazione Aliquota Iva 22"))
        ' Comes after the entry above, so code '22' exists before articles switch to it.
        listaScriptSql.Add(New QueryDaEseguire("UPDATE Articolo SET Iva = '22' " &
                                               " WHERE Iva = '21'", "Aggiornamento Aliquota Iva da 21 a 22 in tabella Articoli"))

        ' Returns the list to the caller; nothing in this module runs the scripts.
        Return listaScriptSql
    End Function
    ''' <summary>
    ''' Builds a separate list, also new on each call, for a database whose Articoli, tblMarchio,
    ''' tblColore and tblTaglia rows are keyed by Cliente. It holds the drop and then the create of
    ''' aggiornaArticoli_daDB, because CREATE PROCEDURE must start its own batch and fails while a
    ''' procedure of that name exists.
    ''' </summary>
    Public Function GetScriptSqlWeb() As List(Of QueryDaEseguire)
        Dim listaScriptSql As New List(Of QueryDaEseguire)

        ' Type P restricts the drop to a stored procedure named aggiornaArticoli_daDB.
        listaScriptSql.Add(New QueryDaEseguire("IF EXISTS (SELECT * FROM sys.objects WHERE object_id = OBJECT_ID(N'[dbo].[aggiornaArticoli_daDB]') AND type = N'P') " &
                                                 "BEGIN DROP PROCEDURE [dbo].[aggiornaArticoli_daDB]  " &
                                                 "END", "Eliminazione creaTblColori"))

        ' Copies articles and Desvar codes for @cliente from the database named by @dbOrigine in
        ' one transaction; any error rolls back every step and returns 0, and success commits and
        ' returns 1. Articoli rows are added when missing on Cliente, Articolo, Taglia, Colore and
        ' Stagione, where Stagione is REPLACE(Anno,'00','CC') plus Stagione, so '00' and 'C' give
        ' 'CCC'. @soloMovimentati 0 or NULL takes every article; otherwise only articles with a
        ' nonzero Giacenza counter other than Ordinato. Updates test ISNULL(source, stored) <>
        ' stored, so a NULL source alone never triggers an update and a NULL stored value hides
        ' any change.
        listaScriptSql.Add(New QueryDaEseguire(" CREATE PROCEDURE [dbo].[aggiornaArticoli_daDB] " & vbCrLf &
                                               "@cliente AS nvarchar(20)," & vbTab & "@dbOrigine AS nvarchar(MAX)," & vbTab & "@soloMovimentati as bit " & vbCrLf &
                                               "AS BEGIN    DECLARE @sql nvarchar(max)  " & vbCrLf &
                                               "BEGIN TRY " & vbTab & "BEGIN TRANSACTION " & vbCrLf &
                                               "print '-- INSERT ARTICOLI'" & vbCrLf &
                                               "IF isnull(@soloMovimentati,0) = 0 " & vbTab & vbTab & vbTab & vbTab & "--inserisco tutti" & vbCrLf &
                                               "SET @sql = N'INSERT INTO [Articoli]([Cliente],[Articolo],[Taglia],[Colore],[Stagione],[Descrizione],[Marchio],[Prezzo],[Costo],[Stato]) " &
                                               "SELECT _Articoli.Cliente, _Articoli.Articolo, _Articoli.Taglia, _Articoli.Colore, _Articoli.Stagione, _Articoli.Descrizione, " &
                                               "_Articoli.Marchio, _Articoli.Prezzo, _Articoli.Costo, _Articoli.Stato " &
                                               "FROM (SELECT ''' + @cliente + ''' AS Cliente,[Articolo],[Taglia],[Colore],REPLACE([Anno],''00'',''CC'')+ [Stagione] AS Stagione,Descrizione,Marchio,MAX(Prezzo) AS Prezzo,MAX(Costo) AS Costo,Stato " &
                                               "FROM ' + @dbOrigine + '.dbo.Articolo GROUP BY [Articolo],[Taglia],[Colore],REPLACE([Anno],''00'',''CC'')+ [Stagione],Descrizione,Marchio,Stato) AS _Articoli " &
                                               "LEFT OUTER JOIN Articoli ON " &
                                               "_Articoli.Cliente = Articoli.Cliente AND _Articoli.Articolo = Articoli.Articolo AND _Articoli.Taglia = Articoli.Taglia " &
                                               "AND _Articoli.Colore = Articoli.Colore AND _Articoli.Stagione = Articoli.Stagione " &
                                               "WHERE  (Articoli.Cliente IS NULL)'  " & vbCrLf &
                                               "ELSE" & vbTab & vbTab & vbTab & vbTab & "--solo movimentati (no ordine)" & vbCrLf &
                                               "SET @sql = N'INSERT INTO [Articoli]([Cliente],[Articolo],[Taglia],[Colore],[Stagione],[Descrizione],[Marchio],[Prezzo],[Costo],[Stato]) " &
                                               "SELECT _Articoli.Cliente, _Articoli.Articolo, _Articoli.Taglia, _Articoli.Colore, _Articoli.Stagione, _Articoli.Descrizione, " &
                                               "_Articoli.Marchio, _Articoli.Prezzo, _Articoli.Costo, _Articoli.Stato " &
                                               "FROM (SELECT ''' + @cliente + ''' AS Cliente,Articolo.Articolo, Articolo.Taglia, Articolo.Colore, REPLACE(Articolo.Anno,''00'',''CC'') + Articolo.Stagione AS Stagione,Articolo.Descrizione,Articolo.Marchio,MAX(Articolo.Prezzo)AS Prezzo,MAX(Articolo.Costo) AS Costo,Articolo.Stato " &
                                               "FROM ' + @dbOrigine + '.dbo.Giacenza INNER JOIN " &
                                               "' + @dbOrigine + '.dbo.Articolo ON Giacenza.IDArticolo = Articolo.IDArticolo " &
                                               "WHERE (Giacenza.PackingList <> 0) OR " &
                                               "(Giacenza.CaricoBolleServer <> 0) OR " &
                                               "(Giacenza.ScaricoBolleServer <> 0) OR " &
                                               "(Giacenza.CaricoScontriniServer <> 0) OR " &
                                               "(Giacenza.ScaricoScontriniServer <> 0) OR" &
                                               "(Giacenza.CaricoBolleClient <> 0) OR " &
                                               "(Giacenza.ScaricoBolleClient <> 0) OR " &
                                               "(Giacenza.CaricoScontriniClient <> 0) OR " &
                                               "(Giacenza.ScaricoScontriniClient <> 0) OR " &
                                               "(Giacenza.CaricoRettifica <> 0) OR " &
                                               "(Giacenza.ScaricoRettifica <> 0)   " & vbCrLf &
                                               "GROUP BY Articolo.Articolo, Articolo.Taglia, Articolo.Colore, REPLACE(Articolo.Anno,''00'',''CC'') + Articolo.Stagione,Articolo.Descrizione,Articolo.Marchio,Articolo.Stato) " &
                                               "AS _Articoli LEFT OUTER JOIN Articoli ON " &
                                               "_Articoli.Cliente = Articoli.Cliente AND _Articoli.Articolo = Articoli.Articolo AND _Articoli.Taglia = Articoli.Taglia " &
                                               "AND _Articoli.Colore = Articoli.Colore AND _Articoli.Stagione = Articoli.Stagione " &
                                               "WHERE  (Articoli.Cliente IS NULL)' " & vbCrLf &
                                               "print @sql " & vbCrLf &
                                               "EXEC sp_executesql @sql " & vbCrLf &
                                               "print '-- UPDATE ARTICOLI' " & vbCrLf &
                                               "SET @sql = N'UPDATE Articoli " &
                                               "SET Descrizione = _Articoli.Descrizione, Marchio = _Articoli.Marchio, Prezzo = _Articoli.Prezzo, Costo = _Articoli.Costo, Stato = _Articoli.Stato " &
                                               "FROM (SELECT ''' + @cliente + ''' AS Cliente,[Articolo],[Taglia],[Colore],REPLACE([Anno],''00'',''CC'')+ [Stagione] AS Stagione,Descrizione,Marchio,MAX(Prezzo) AS Prezzo,MAX(Costo) AS Costo,Stato " &
                                               "FROM ' + @dbOrigine + '.dbo.Articolo GROUP BY [Articolo],[Taglia],[Colore],REPLACE([Anno],''00'',''CC'')+ [Stagione],Descrizione,Marchio,Stato) AS _Articoli  " & vbCrLf &
                                               "INNER JOIN Articoli " &
                                               "ON _Articoli.Cliente = Articoli.Cliente AND _Articoli.Articolo = Articoli.Articolo " &
                                               "AND _Articoli.Taglia = Articoli.Taglia " &
                                               "AND _Articoli.Colore = Articoli.Colore AND _Articoli.Stagione = Articoli.Stagione " &
                                               "WHERE  (_Articoli.Cliente = ''' + @cliente + ''') AND " &
                                               "( (ISNULL(_Articoli.Descrizione,Articoli.Descrizione) <> Articoli.Descrizione) " &
                                               "OR (ISNULL(_Articoli.Marchio,Articoli.Marchio) <> Articoli.Marchio) " &
                                               "OR (ISNULL(_Articoli.Prezzo,Articoli.Prezzo) <> Articoli.Prezzo) " &
                                               "OR (ISNULL(_Articoli.Costo,Articoli.Costo) <> Articoli.Costo) OR (ISNULL(_Articoli.Stato,Articoli.Stato) <> Articoli.Stato))' " & vbCrLf &
                                               "print @sql " & vbCrLf &
                                               "EXEC sp_executesql @sql " & vbCrLf &
                                               "print '-- UPDATE ARTICOLI' " & vbCrLf &
                                               "SET @sql = N'UPDATE Articoli " &
                                               "SET Descrizione = _Articoli.Descrizione, Marchio = _Articoli.Marchio, Prezzo = _Articoli.Prezzo, Costo = _Articoli.Costo, Stato = _Articoli.Stato " &
                                               "FROM (SELECT ''' + @cliente + ''' AS Cliente,[Articolo],[Taglia],[Colore],REPLACE([Anno],''00'',''CC'')+ [Stagione] AS Stagione,Descrizione,Marchio,MAX(Prezzo) AS Prezzo,MAX(Costo) AS Costo,Stato " &
                                               "FROM ' + @dbOrigine + '.dbo.Articolo GROUP BY [Articolo],[Taglia],[Colore],REPLACE([Anno],''00'',''CC'')+ [Stagione],Descrizione,Marchio,Stato) " &
                                               "AS _Articoli INNER JOIN Articoli ON " &
                                               "_Articoli.Cliente = Articoli.Cliente AND _Articoli.Articolo = Articoli.Articolo AND _Articoli.Taglia = Articoli.Taglia " &
                                               "AND _Articoli.Colore = Articoli.Colore AND _Articoli.Stagione = Articoli.Stagione " &
                                               "WHERE  (_Articoli.Cliente = ''' + @cliente + ''') AND ( (ISNULL(_Articoli.Descrizione,Articoli.Descrizione) <> Articoli.Descrizione) " &
                                               "OR (ISNULL(_Articoli.Marchio,Articoli.Marchio) <> Articoli.Marchio) " &
                                               "OR (ISNULL(_Articoli.Prezzo,Articoli.Prezzo) <> Articoli.Prezzo) " &
                                               "OR (ISNULL(_Articoli.Costo,Articoli.Costo) <> Articoli.Costo) OR (ISNULL(_Articoli.Stato,Articoli.Stato) <> Articoli.Stato))'  " & vbCrLf &
                                               "print @sql " & vbCrLf &
                                               "EXEC sp_executesql @sql " & vbCrLf &
                                               "print '-- INSERT MARCHI' " & vbCrLf &
                                               "SET @sql = N'INSERT INTO [tblMarchio]([Cliente],[Codice],[Descrizione],[Sequenza]) " &
                                               "SELECT _tblMarchio.Cliente,_tblMarchio.Codice, _tblMarchio.Descrizione, _tblMarchio.Sequenza " &
                                               "FROM (SELECT ''' + @cliente + ''' AS Cliente, Codice, ISNULL(Descrizione,Codice) AS Descrizione, ISNULL(Sequenza,-99) AS Sequenza FROM ' + @dbOrigine + '.dbo.Desvar WHERE (Chiave = ''MAR'')) AS _tblMarchio LEFT OUTER JOIN " &
                                               "tblMarchio ON _tblMarchio.Cliente = tblMarchio.Cliente AND _tblMarchio.Codice = tblMarchio.Codice WHERE (_tblMarchio.Cliente = ''' + @cliente + ''') AND (tblMarchio.Codice IS NULL)'" & vbCrLf &
                                               "print @sql " & vbCrLf &
                                               "EXEC sp_executesql @sql " & vbCrLf &
                                               "print '-- UPDATE MARCHI' " & vbCrLf &
                                               "SET @sql = N'UPDATE tblMarchio " &
                                               "SET Descrizione = _tblMarchio.Descrizione, Sequenza = _tblMarchio.Sequenza " &
                                               "FROM (SELECT ''' + @cliente + ''' AS Cliente, Codice, Descrizione, Sequenza FROM ' + @dbOrigine + '.dbo.Desvar WHERE (Chiave = ''MAR'')) AS _tblMarchio " &
                                               "INNER JOIN tblMarchio ON _tblMarchio.Cliente = tblMarchio.Cliente AND _tblMarchio.Codice = tblMarchio.Codice " &
                                               "WHERE (tblMarchio.Cliente = ''' + @cliente + ''') AND ((ISNULL(_tblMarchio.Descrizione,tblMarchio.Descrizione) <> tblMarchio.Descrizione) OR (ISNULL(_tblMarchio.Sequenza ,tblMarchio.Sequenza) <> tblMarchio.Sequenza ))'" & vbCrLf &
                                               "print @sql " & vbCrLf &
                                               "EXEC sp_executesql @sql " & vbCrLf &
                                               "print '-- INSERT COLORI' " & vbCrLf &
                                               "SET @sql = N'INSERT INTO [tblColore]([Cliente],[Codice],[Descrizione],[Sequenza],[RGB]) " &
                                               "SELECT _tblColore.Cliente,_tblColore.Codice, _tblColore.Descrizione, _tblColore.Sequenza, _tblColore.RGB FROM (SELECT ''' + @cliente + ''' AS Cliente, Codice, ISNULL(Descrizione,Codice) AS Descrizione, ISNULL(Sequenza,-99) AS Sequenza, ISNULL(Lingue, N''FFFFFF'') AS RGB FROM " &
                                               "' + @dbOrigine + '.dbo.Desvar WHERE (Chiave = ''COLORE'')) AS _tblColore LEFT OUTER JOIN tblColore ON _tblColore.Cliente = tblColore.Cliente AND _tblColore.Codice = tblColore.Codice WHERE (_tblColore.Cliente = ''' + @cliente + ''') AND (tblColore.Codice  IS NULL) '" & vbCrLf &
                                               "print @sql " & vbCrLf &
                                               "EXEC sp_executesql @sql " & vbCrLf &
                                               "print '-- UPDATE COLORI' " & vbCrLf &
                                               "SET @sql = N'UPDATE [tblColore] " &
                                               "SET Descrizione = _tblColore.Descrizione, Sequenza = _tblColore.Sequenza , RGB = _tblColore.RGB " &
                                               "FROM (SELECT ''' + @cliente + ''' AS Cliente, Codice, Descrizione, Sequenza, Lingue AS RGB FROM " &
                                               "' + @dbOrigine + '.dbo.Desvar WHERE (Chiave = ''COLORE'')) AS _tblColore INNER JOIN tblColore ON _tblColore.Cliente = tblColore.Cliente AND _tblColore.Codice = tblColore.Codice WHERE (tblColore.Cliente = ''' + @cliente + ''') " &
                                               "AND ((ISNULL(_tblColore.Descrizione,tblColore.Descrizione) <> tblColore.Descrizione) OR (ISNULL(_tblColore.Sequenza ,tblColore.Sequenza) <> tblColore.Sequenza) " &
                                               "OR (ISNULL(_tblColore.RGB , tblColore.RGB) <> ISNULL(tblColore.RGB,''FFFFFF'') )) '" & vbCrLf &
                                               "print @sql " & vbCrLf &
                                               "EXEC sp_executesql @sql " & vbCrLf &
                                               "-- UPDATE RGB VUOTI' " & vbCrLf &
                                               "SET @sql = N'update [tblColore] set RGB=NULL where RGB ='''' AND Cliente = ''' + @cliente + ''' ' " & vbCrLf &
                                               "print @sql " & vbCrLf &
                                               "EXEC sp_executesql @sql " & vbCrLf &
                                               "-- UPDATE RGB FROM ARGB' " & vbCrLf &
                                               "SET @sql = N'update [tblColore] set RGB=RIGHT(rgb,6) where len(RGB)>6 AND Cliente = ''' + @cliente + ''' ' " & vbCrLf &
                                               "print @sql " & vbCrLf &
                                               "EXEC sp_executesql @sql " & vbCrLf &
                                               "print '-- INSERT TAGLIE' " & vbCrLf &
                                               "SET @sql = N'INSERT INTO [tblTaglia]([Cliente],[Codice],[Descrizione],[Sequenza]) " &
                                               "SELECT _tblTaglia.Cliente,_tblTaglia.Codice, _tblTaglia.Descrizione, _tblTaglia.Sequenza " &
                                               "FROM (SELECT ''' + @cliente + ''' AS Cliente, Codice, ISNULL(Descrizione,Codice) AS Descrizione, ISNULL(Sequenza,-99) AS Sequenza FROM ' + @dbOrigine + '.dbo.Desvar WHERE (Chiave = ''TAGLIA'')) AS _tblTaglia " &
                                               "LEFT OUTER JOIN tblTaglia ON _tblTaglia.Cliente = tblTaglia.Cliente AND _tblTaglia.Codice = tblTaglia.Codice " &
                                               "WHERE (_tblTaglia.Cliente = ''' + @cliente + ''') AND (tblTaglia.Codice IS NULL)'" & vbCrLf &
                                               "print @sql " & vbCrLf &
                                               "EXEC sp_executesql @sql " & vbCrLf &
                                               "print '-- UPDATE TAGLIE' " & vbCrLf &
                                               "SET @sql = N'UPDATE tblTaglia " &
                                               "SET Descrizione = _tblTaglia.Descrizione, Sequenza = _tblTaglia.Sequenza " &
                                               "FROM (SELECT ''' + @cliente + ''' AS Cliente, Codice, Descrizione, Sequenza FROM ' + @dbOrigine + '.dbo.Desvar WHERE (Chiave = ''TAGLIA'')) AS _tblTaglia " &
                                               "INNER JOIN tblTaglia ON _tblTaglia.Cliente = tblTaglia.Cliente AND _tblTaglia.Codice = tblTaglia.Codice " &
                                               "WHERE (tblTaglia.Cliente = ''' + @cliente + ''') AND ((ISNULL(_tblTaglia.Descrizione,tblTaglia.Descrizione) <> tblTaglia.Descrizione) OR (ISNULL(_tblTaglia.Sequenza ,tblTaglia.Sequenza) <> tblTaglia.Sequenza ))'" & vbCrLf &
                                               "print @sql " & vbCrLf &
                                               "EXEC sp_executesql @sql " & vbCrLf &
                                               "COMMIT TRAN" & vbCrLf &
                                               "RETURN 1 -- Ritorna 1 perchè NON c'è stato un errore" & vbCrLf &
                                               "END TRY" & vbCrLf &
                                               "BEGIN CATCH" & vbCrLf &
                                               "IF @@TRANCOUNT > 0 ROLLBACK TRAN " & vbCrLf &
                                               "RETURN 0 -- Ritorna 0 perchè c'è stato un errore" & vbCrLf &
                                               "END CATCH" & vbCrLf &
                                               "END ", "Creazione Procedura aggiornaArticoli_daDB"))

        ' Returns the list, which always holds the two entries added above.
        Return listaScriptSql
    End Function
    ''' <summary>
    ''' Returns a new list of ElementoXML in the order added. Each default is text: booleans as
    ''' "True" or "False" and numbers as digit strings.
    ''' </summary>
    Public Function GetXmlTag() As List(Of ElementoXML)
        Dim listaElementoXML As New List(Of ElementoXML)

        listaElementoXML.Add(New ElementoXML("StampaStringaFinaleScontrinoFiscale", "False"))
        ' The default holds the literal text &#xD;&#xA;, the XML character references for CR and
        ' LF, between the two phrases; the String itself contains no line-break characters.
        listaElementoXML.Add(New ElementoXML("StringaFinaleScontrinoFiscale", "GRAZIE PER LA PREFERENZA&#xD;&#xA;BUONA GIORNATA"))
        listaElementoXML.Add(New ElementoXML("StampaStringaInizialeScontrinoNonFiscale", "False"))
        listaElementoXML.Add(New ElementoXML("StringaInizialeScontrinoNonFiscale", "SCONTRINO DI CORTESIA&#xD;&#xA;BUONA SPESA"))
        ' The length limits are stored as the text "20", not as numbers, so any code that needs a
        ' number must parse it.
        listaElementoXML.Add(New ElementoXML("LunghezzaStringaFinaleScontrinoFiscale", "20"))
        listaElementoXML.Add(New ElementoXML("LunghezzaStringaInizialeScontrinoNonFiscale", "20"))
        listaElementoXML.Add(New ElementoXML("NumeroContatoreBollaProgressivoInclusiEliminati", "False"))
        listaElementoXML.Add(New ElementoXML("InterfacciaTouch", "False"))
        listaElementoXML.Add(New ElementoXML("AbilitaScontoSoloDaServer", "False"))
        listaElementoXML.Add(New ElementoXML("ElaborazioneCassaSemplice", "False"))
        listaElementoXML.Add(New ElementoXML("AbilitaSitoWeb", "False"))
        listaElementoXML.Add(New ElementoXML("UserNameSitoWeb", ""))
        listaElementoXML.Add(New ElementoXML("PasswordSitoWeb", ""))
        listaElementoXML.Add(New ElementoXML("IndirizzoSitoWeb", "www.ralmetix.net"))
        ' The Cassa2 entries give serial-line defaults as text: baud rate, stop bits and data bits
        ' as digit strings, and parity as a single letter.
        listaElementoXML.Add(New ElementoXML("Tipologia2Cassa", "1"))
        listaElementoXML.Add(New ElementoXML("Cassa2Seriale", "3"))
        listaElementoXML.Add(New ElementoXML("Cassa2BaudRate", "115200"))
        listaElementoXML.Add(New ElementoXML("Cassa2BitStop", "1"))
        listaElementoXML.Add(New ElementoXML("Cassa2DataBit", "8"))
        listaElementoXML.Add(New ElementoXML("Cassa2Parita", "P"))
        listaElementoXML.Add(New ElementoXML("DisplayCassaAutonomo", "False"))
        ' COM4 is a Windows serial port name, stored as text like the other defaults.
        listaElementoXML.Add(New ElementoXML("SerialePerDisplayCassaAutonomo", "COM4"))
        ' The leading and trailing spaces inside these two strings are part of the default value.
        listaElementoXML.Add(New ElementoXML("MessaggioVideoDefaultRiga1", "    PRIRIMEX  SISTEMI    "))
        listaElementoXML.Add(New ElementoXML("MessaggioVideoDefaultRiga2", "## BUONA GIORNATA ##"))

        Return listaElementoXML
    End Function

    ''' <summary>
    ''' Returns a new list of node, key and default triples. A key alone is not unique:
    ''' chkMostraValoreAllaVendita and StampaImportoIvaInclusa each appear under two nodes, and
    ''' stampaStatisticaStagione holds two keys, so a setting is identified by node and key
    ''' together.
    ''' </summary>
    Public Function GetNodoXmlTag() As List(Of ElementoNodoXML)
        Dim listaElementoNodoXML As New List(Of ElementoNodoXML)
        listaElementoNodoXML.Add(New ElementoNodoXML("stampaScontrini", "chkVisualizzaSconto", "False"))
        listaElementoNodoXML.Add(New ElementoNodoXML("stampaOrdinatoVendutoStagione", "StampaImportoIvaInclusa", "False"))
        listaElementoNodoXML.Add(New ElementoNodoXML("stampaInventarioStagione", "chkMostraValoreAllaVendita", "False"))
        ' This is the only entry in this list whose default is "True"; the others start as
        ' "False".
        listaElementoNodoXML.Add(New ElementoNodoXML("stampaBolle", "chkSoloBolleInUscita", "True"))
        listaElementoNodoXML.Add(New ElementoNodoXML("stampaStatisticaStagione", "chkMostraValoreAllaVendita", "False"))
        listaElementoNodoXML.Add(New ElementoNodoXML("stampaStatisticaStagione", "StampaImportoIvaInclusa", "False"))
        Return listaElementoNodoXML
    End Function


End Module
