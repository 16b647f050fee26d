' Builds a grid of store products from a local database, compares it with the product catalogue of
' a delivery API, and uploads prices, stock and paused flags back to that API. MontarListaDados
' reads the products through one of five database branches. BtnBaixar_Click pages through the API
' and caches the result in ListaProdutos.json. VerificarItems joins that cache with the grid by
' product code, fills the delivery price and flag sub-items and rebuilds the two not-found lists,
' and AtualizarTotais then colours each row and counts the footer totals. BtnEnviar_Click posts
' only rows that VerificarItems matched, so a cache file must exist before an upload sends
' anything.
Imports System.IO
Imports System.Linq
Imports System.Text
Imports System.Windows.Forms.Design
Imports JsonApiSerializer
Imports Models
Imports MySql.Data.MySqlClient
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports Npgsql
Imports Oracle.ManagedDataAccess.Client
Imports Torronex.FrameworkVB

Public Class FormAplicativo

    ''' <summary>
    ''' Remote products whose external_code equals no grid code in an exact text comparison
    ''' (ProcuraItemLista). Rebuilt on every VerificarItems run and passed to FormNELocal.
    ''' </summary>
    Private ListaNELocal As New List(Of Models.ProductDTO)
    ''' <summary>
    ''' Grid rows with no remote product whose external_code matches after trimming and
    ''' lower-casing, each copied into a new ProductDTO. Rebuilt on every VerificarItems run and
    ''' passed to FormNEDelivery.
    ''' </summary>
    Private ListaNEDelivery As New List(Of Models.ProductDTO)


    ''' <summary>
    ''' Load runs before Shown, so the grid and its merge with the cache are finished before the
    ''' update check and the company lookup run in the Shown handlers.
    ''' </summary>
    Private Sub FormAtualiza_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.Text += " " + My.Application.Info.Version.ToString()
        MontarListaDados()
    End Sub


    Private Sub FormAplicativo_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown
        Dim versao As String = My.Application.Info.Version.Major & "." & Format(My.Application.Info.Version.Minor, "00") & "." & Format(My.Application.Info.Version.Revision, "000")
        ' True ends the form and the whole application here; False leaves the form running without
        ' a message, unlike the menu's manual check.
        If AppGlobals.objArquivos.VerificaVersaoWeb(objParametros.UrlAtualizacao, My.Application.Info.DirectoryPath, "installrenberel.exe", versao, False) Then
            Me.Close()
            Application.[Exit]()
        End If
    End Sub


    ''' <summary>
    ''' Fills the grid from the database chosen by objParametros.Aplicativo, then calls
    ''' VerificarItems to merge the cached API data. A value that none of the five branches handles
    ''' adds no rows but still reaches VerificarItems.
    ''' </summary>
    Private Sub MontarListaDados()

        Try
            ' Ten headers whose order matches the ten values each branch adds per row below.
            AppGlobals.objControles.ListView.AdicionarHeader(Lista, New String() {
                "Codigo,75,N",
                "EAN,100,S",
                "Nome,0,S",
                "Categoria,100,S",
                "V.Mercado,75,C2,R",
                "V.Promocao,75,C2,R",
                "V.Delivery,75,C2,R",
                "Estoque,75,C2,R",
                "Ativo,50,S,C",
                "ST,35,S,C"
            })

            ' The stored value is lower-cased before comparison, so its capitalisation does not
            ' matter.
            If LCase(AppGlobals.objParametros.Aplicativo) = "torronex" Then
                ' MySQL connection string with a 10-second connect timeout and a 60-second command
                ' timeout; the next branch builds the same string.
                Dim stringConnection As String = "server=" & AppGlobals.objParametros.EnderecoIP & ";port=" & AppGlobals.objParametros.Porta & ";database=" & AppGlobals.objParametros.Banco & ";user id=" & AppGlobals.objParametros.Usuario & ";pwd=" & AppGlobals.objParametros.Senha & ";persistsecurityinfo=True;Connect Timeout=10;default command timeout=60"
                ' The password text is replaced by asterisks before the string is written to the
                ' connection log.
                AppGlobals.objFuncoes.GravarLog("logConexao", "Conectar-Torronex", Replace(stringConnection, AppGlobals.objParametros.Senha, "****"), False)
                Dim connection As New MySqlConnection(stringConnection)
                ' Open throws when it cannot connect, so failures go to the Catch below instead of
                ' skipping this block.
                connection.Open()
                If connection.State = ConnectionState.Open Then
                    AppGlobals.objFuncoes.GravarLog("logConexao", "Conecta-Torronex", "Ok", False)
                    ' The INI default "1" is converted to Integer; a non-numeric value throws and
                    ' ends the load through the Catch. Because the value is an Integer, CStr puts
                    ' only digits into the WHERE clause.
                    Dim CodLoja As Integer = AppGlobals.objArquivos.ReadINI("Conexao", "CodLoja", "1", AppGlobals.objParametros.Arquivo)

                    ' Rows come from groups with EnviarWeb=1 whose stock row belongs to store
                    ' CodLoja, joined to price table 6 for the same company. The inner joins drop
                    ' any product without a stock or price row.
                    Dim command As New MySqlCommand("SELECT p.IDProduto,p.CodBarras,p.Nome as pNome,g.Nome as gNome,t.ValorVenda,t.ValorPromo,est.EstAtual FROM est_pro as p " &
                                                    "INNER JOIN est_pro_gru as g ON g.IDGrupo=p.IDGrupo " &
                                                    "INNER JOIN est_est as est ON est.IDProduto=p.IDProduto " &
                                                    "INNER JOIN est_pro_pre_tab as t ON t.IDProduto=p.IDProduto AND t.IDEmpresa=est.IDEmpresa AND t.IDTabPreco=6 " &
                                                    "WHERE est.IDEmpresa=" & CStr(CodLoja) & " AND g.EnviarWeb=1 " &
                                                    "ORDER BY p.Nome", connection)
                    Dim reader As MySqlDataReader = command.ExecuteReader()
                    While reader.Read()
                        ' Every branch adds the same ten values: code, EAN, name, category, sale
                        ' price, promotional price, delivery price (starting at 0), stock, then
                        ' empty flag and status texts. Later methods read these as sub-items 1 to
                        ' 10. A DBNull in any column read through CStr throws, so loading stops at
                        ' that row and the earlier rows stay.
                        AppGlobals.objControles.ListView.AdicionarItem(Lista, "", "", {CStr(reader("IDProduto")), CStr(reader("CodBarras")), CStr(reader("pNome")), CStr(reader("gNome")), CStr(reader("ValorVenda")), CStr(reader("ValorPromo")), CStr(0), CStr(reader("EstAtual")), "", ""})
                    End While
                    connection.Close()
                End If
            ElseIf LCase(AppGlobals.objParametros.Aplicativo) = "parse" Then
                Dim stringConnection As String = "server=" & AppGlobals.objParametros.EnderecoIP & ";port=" & AppGlobals.objParametros.Porta & ";database=" & AppGlobals.objParametros.Banco & ";user id=" & AppGlobals.objParametros.Usuario & ";pwd=" & AppGlobals.objParametros.Senha & ";persistsecurityinfo=True;Connect Timeout=10;default command timeout=60"
                AppGlobals.objFuncoes.GravarLog("logConexao", "Conectar-Parse", Replace(stringConnection, AppGlobals.objParametros.Senha, "****"), False)
                Dim connection As New MySqlConnection(stringConnection)
                connection.Open()
                If connection.State = ConnectionState.Open Then
                    AppGlobals.objFuncoes.GravarLog("logConexao", "Conecta-Parse", "Ok", False)
                    Dim CodLoja As Integer = AppGlobals.objArquivos.ReadINI("Conexao", "CodLoja", "1", AppGlobals.objParametros.Arquivo)

                    ' Single-table read filtered by store; ifnull turns a missing promotional
                    ' price into 0 so CStr does not meet DBNull in that column.
                    Dim command As New MySqlCommand("SELECT v.CodigoInt as Codigo,v.CodigoEan,v.Descricao as pNome,v.Categoria as gNome,ifnull(v.ValorPromo,0) as ValorPromo,v.Valor as ValorVenda,v.Estoque FROM ecommerce as v " &
                                                    "WHERE v.loja=" & CStr(CodLoja) & " " &
                                                    "ORDER BY v.Descricao", connection)
                    Dim reader As MySqlDataReader = command.ExecuteReader()
                    While reader.Read()
                        AppGlobals.objControles.ListView.AdicionarItem(Lista, "", "", {CStr(reader("Codigo")), CStr(reader("Codigoean")), CStr(reader("pNome")), CStr(reader("gNome")), CStr(reader("ValorVenda")), CStr(reader("ValorPromo")), CStr(0), CStr(reader("Estoque")), "", ""})
                    End While
                    connection.Close()
                End If
            ElseIf LCase(AppGlobals.objParametros.Aplicativo) = "telecon" Then
                ' SQL Server over TCP (DBMSSOCN), with the port appended after a comma in Data
                ' Source.
                Dim stringConnection As String = "Data Source=" & AppGlobals.objParametros.EnderecoIP & "," & AppGlobals.objParametros.Porta & ";Network Library=DBMSSOCN;Initial Catalog=" & AppGlobals.objParametros.Banco & ";" &
                                                 "User ID=" & AppGlobals.objParametros.Usuario & ";Password=" & AppGlobals.objParametros.Senha & ";"
                AppGlobals.objFuncoes.GravarLog("logConexao", "Conectar-Telecon", Replace(stringConnection, AppGlobals.objParametros.Senha, "****"), False)
                Dim connection As New System.Data.SqlClient.SqlConnection(stringConnection)
                connection.Open()
                If connection.State = ConnectionState.Open Then
                    AppGlobals.objFuncoes.GravarLog("logConexao", "Conecta-Telecon", "Ok", False)
                    Dim CodLoja As Integer = AppGlobals.objArquivos.ReadINI("Conexao", "CodLoja", "1", AppGlobals.objParametros.Arquivo)

                    ' isnull defaults the barcode, stock and prices. The LEFT JOIN keeps products
                    ' with no barcode of at least eight characters, giving them an empty EAN; a
                    ' product with several such barcodes yields one row per barcode.
                    Dim command As New System.Data.SqlClient.SqlCommand("SELECT v1.CodProduto,isnull(v3.Barras,'') as Barras,v1.NomeProduto,v1.NomeGrupo,isnull(v2.QtdEstoque,0) as QtdEstoque, isnull(v2.PrecoPromocao,0) as PrecoPromocao, isnull(v2.PrecoVenda,0) as PrecoVenda FROM VW_ECOMMERCE_PRODUTOS as v1 " &
                                                                        "INNER JOIN VW_ECOMMERCE_PRODUTOS_LOJAS as v2 ON v1.CodProduto=v2.CodProduto " &
                                                                        "LEFT JOIN VW_ECOMMERCE_PRODUTOS_BARRAS as v3 ON v3.CodProduto=v1.CodProduto AND LEN(v3.Barras)>=8 " &
                                                                        "WHERE v2.CodLoja=" & CStr(CodLoja) & " ORDER BY v1.NomeProduto", connection)
                    Dim reader As System.Data.SqlClient.SqlDataReader = command.ExecuteReader()
                    While reader.Read()
                        AppGlobals.objControles.ListView.AdicionarItem(Lista, "", "", {CStr(reader("CodProduto")), CStr(reader("Barras")), CStr(reader("NomeProduto")), CStr(reader("NomeGrupo")), CStr(reader("PrecoVenda")), CStr(reader("PrecoPromocao")), CStr(0), CStr(reader("QtdEstoque")), "", ""})
                    End While
                    connection.Close()
                End If
            ElseIf LCase(AppGlobals.objParametros.Aplicativo) = "sysmo" Then
                Dim stringConnection As String = "Server=" & AppGlobals.objParametros.EnderecoIP & ";Port=" & AppGlobals.objParametros.Porta & ";Database=" & AppGlobals.objParametros.Banco & ";" &
                                                 "User Id=" & AppGlobals.objParametros.Usuario & ";Password=" & AppGlobals.objParametros.Senha & ";"
                AppGlobals.objFuncoes.GravarLog("logConexao", "Conectar-Sysmo", Replace(stringConnection, AppGlobals.objParametros.Senha, "****"), False)
                ' PostgreSQL through Npgsql; the view names in the query are qualified with
                ' objParametros.Schema.
                Dim connection As New NpgsqlConnection(stringConnection)
                connection.Open()
                If connection.State = ConnectionState.Open Then
                    AppGlobals.objFuncoes.GravarLog("logConexao", "Conectar-Sysmo", "Ok", False)
                    Dim CodLoja As Integer = AppGlobals.objArquivos.ReadINI("Conexao", "CodLoja", "1", AppGlobals.objParametros.Arquivo)

                    ' A promotion joins only when Now() lies between its DataInicio and DataFim
                    ' for the same company; otherwise coalesce gives 0. More than one promotion
                    ' active at once yields one row per promotion.
                    Dim command As New NpgsqlCommand("SELECT vwp.codigoproduto,vwp.descricaoproduto,vwc.descricaocategoria,coalesce(vwpromo.valorliquido,0) as precopromocao,vwp.precoatual,vwp.estoqueatual " &
                            "FROM " & AppGlobals.objParametros.Schema & ".vw_produto as vwp " &
                            "INNER JOIN " & AppGlobals.objParametros.Schema & ".vw_categoria_produto as vwc ON vwc.codigocategoria=vwp.codigocategoriaproduto " &
                            "LEFT JOIN " & AppGlobals.objParametros.Schema & ".vw_promocao as vwpromo ON vwpromo.codigoproduto=vwp.codigoproduto AND vwp.CodigoEmpresa=vwpromo.CodigoEmpresa AND Now() BETWEEN vwpromo.DataInicio AND vwpromo.DataFim " &
                            "WHERE vwp.codigoempresa=" & CStr(CodLoja) & " " &
                            "ORDER BY vwp.descricaoproduto", connection)

                    Dim reader As NpgsqlDataReader = command.ExecuteReader()
                    While reader.Read()
                        ' There is no barcode column here, so EAN is empty. Matching in
                        ' VerificarItems still works because it uses the code, but the upload
                        ' sends an empty ean.
                        AppGlobals.objControles.ListView.AdicionarItem(Lista, "", "", {CStr(reader("codigoproduto")), "", CStr(reader("descricaoproduto")), CStr(reader("descricaocategoria")), CStr(reader("precoatual")), CStr(reader("precopromocao")), CStr(0), CStr(reader("estoqueatual")), "", ""})
                    End While
                    connection.Close()
                End If
            ElseIf LCase(AppGlobals.objParametros.Aplicativo) = "superus" Then
                ' Oracle connect descriptor: Schema supplies SERVICE_NAME here, while Banco
                ' qualifies the view name in the query.
                Dim stringConnection As String = "Data Source=(DESCRIPTION=(ADDRESS=(PROTOCOL=tcp)(HOST=" & AppGlobals.objParametros.EnderecoIP & ")(PORT=" & AppGlobals.objParametros.Porta & "))(CONNECT_DATA=(SERVICE_NAME=" & AppGlobals.objParametros.Schema & ")));User Id=" & AppGlobals.objParametros.Usuario & ";Password=" & AppGlobals.objParametros.Senha & ";"
                AppGlobals.objFuncoes.GravarLog("logConexao", "Conectar-Superus", Replace(stringConnection, AppGlobals.objParametros.Senha, "****"), False)
                Dim connection As New OracleConnection(stringConnection)
                connection.Open()
                If connection.State = ConnectionState.Open Then
                    AppGlobals.objFuncoes.GravarLog("logConexao", "Conectar-Superus", "Ok", False)
                    Dim CodLoja As Integer = AppGlobals.objArquivos.ReadINI("Conexao", "CodLoja", "1", AppGlobals.objParametros.Arquivo)

                    ' All view columns are read and picked by name below. Loja is constant after
                    ' the filter, so row order is whatever the database returns; VerificarItems
                    ' re-sorts the grid anyway.
                    Dim command As New OracleCommand("SELECT * FROM " & AppGlobals.objParametros.Banco & ".VI_SICON_DELIVERY_PRODUTOS WHERE Loja=" & CStr(CodLoja) & " ORDER BY Loja", connection)
                    Dim reader As OracleDataReader = command.ExecuteReader()
                    While reader.Read()
                        AppGlobals.objControles.ListView.AdicionarItem(Lista, "", "", {CStr(reader("CODIGO")), "", CStr(reader("NOME")), CStr(reader("GRUPO")), CStr(reader("PRECOVENDA")), CStr(reader("PROMOCAO")), CStr(0), CStr(reader("ESTOQUE")), "", ""})
                    End While
                    connection.Close()
                End If
            End If

            ' Reached only when loading raised no exception. It merges the cache file even when no
            ' branch matched.
            VerificarItems()
        Catch ex As Exception
            ' Connection, query and conversion failures all end here; VerificarItems is skipped
            ' for this load.
            AppGlobals.objFuncoes.GravarLogEx(Me.Name, "MontarListaDados", ex, True)
        End Try
    End Sub


    ''' <summary>
    ''' Second Shown handler. It fetches /v1/company with the same token header as the other API
    ''' calls and appends the company name and store code to the title. An unsuccessful call leaves
    ''' the title unchanged, and a missing JSON key throws into the Catch.
    ''' </summary>
    Private Sub FormAtualiza_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown
        Try
            Dim objApi As New clsApi
            objApi.Configure(objParametros.UrlApi, "Token token=" & objParametros.Token, True)
            objApi.Execute("GET", "/v1/company", "", "json")
            If objApi.Success Then
                Dim JsonP As JObject = JObject.Parse(objApi.Conteudo)
                ' The name is read from the JSON:API envelope path data.attributes.name.
                Me.Text += " / " & JsonP.Item("data").Item("attributes").Item("name").ToString()
                Me.Text += " / Loja " & AppGlobals.objArquivos.ReadINI("Conexao", "CodLoja", "1", AppGlobals.objParametros.Arquivo)
            End If
        Catch ex As Exception
            AppGlobals.objFuncoes.GravarLogEx(Me.Name, "Shown", ex, True)
        End Try
    End Sub


    Private Sub Lista_ColumnClick(sender As Object, e As ColumnClickEventArgs) Handles Lista.ColumnClick
        ' Passes the clicked column index and the grid's current Sorting value to the shared
        ' sorter.
        AppGlobals.objControles.ListView.OrdenarListView(Lista, e.Column, Lista.Sorting)
    End Sub


    Private Sub Lista_ItemCheck(sender As Object, e As System.Windows.Forms.ItemCheckEventArgs) Handles Lista.ItemCheck
        AppGlobals.objControles.ListView.ChecarItemBC(Lista, e)
    End Sub


    Private Sub Lista_KeyDown(sender As Object, e As KeyEventArgs) Handles Lista.KeyDown
        ' Keys.Add and Keys.Subtract are the numeric keypad plus and minus keys; they call
        ' ChecarItems with True and False respectively.
        If e.KeyCode = Keys.Add Then
            objControles.ListView.ChecarItems(Lista, True)
        End If
        If e.KeyCode = Keys.Subtract Then
            objControles.ListView.ChecarItems(Lista, False)
        End If
    End Sub


    Private Sub Lista_DoubleClick(sender As Object, e As EventArgs) Handles Lista.DoubleClick
        ' Only rows whose flag is already "S" or "N" flip. Rows with an empty flag have no remote
        ' product and stay out of the upload. The next VerificarItems run overwrites manual
        ' toggles with the API's paused value.
        If Lista.SelectedItems.Count > 0 Then
            If Lista.SelectedItems(0).SubItems(9).Text = "S" Then
                Lista.SelectedItems(0).SubItems(9).Text = "N"
            ElseIf Lista.SelectedItems(0).SubItems(9).Text = "N" Then
                Lista.SelectedItems(0).SubItems(9).Text = "S"
            End If
        End If
    End Sub


    Private Sub BtnBaixar_Click(sender As Object, e As EventArgs) Handles BtnBaixar.Click
        ExibirMensagem("Aguarde, baixando dados da API...")

        ' All pages are collected before anything is written. A failed page leaves the loop
        ' without saving, so the previous ListaProdutos.json stays in place.
        Dim listapdv As New List(Of Models.ProductDTO)
        Dim objApi As New clsApi
        objApi.Configure(objParametros.UrlApi, "Token token=" & objParametros.Token, True)

        ' Pages of 100 are followed through links.next. The base URL is stripped because
        ' Configure already prefixes it. The loop ends when next is absent or empty.
        Dim url = "/v2/products?page%5Bnumber%5D=1&page%5Bsize%5D=100"
        AppGlobals.objFuncoes.GravarLog("logApi", "BtnBaixar_Click", url, False)

        While True
            objApi.Execute("GET", url, "", "json")
            If objApi.Success Then
                Dim JsonO As JObject = JObject.Parse(objApi.Conteudo)
                ' The same body is read twice: as a JObject for the links section, and through
                ' JsonApiSerializer, which maps each data entry to a ProductDTO.
                Dim listaProdutos As List(Of Models.ProductDTO) = JsonConvert.DeserializeObject(Of List(Of Models.ProductDTO))(objApi.Conteudo, New JsonApiSerializerSettings())
                For Each obj As ProductDTO In listaProdutos
                    listapdv.Add(obj)
                Next

                If Not IsNothing(JsonO.Item("links").Item("next")) Then
                    url = JsonO.Item("links").Item("next").ToString.Replace(objParametros.UrlApi, "")
                    AppGlobals.objFuncoes.GravarLog("logApi", "BtnBaixar_Click", url, False)
                    If url <> "" Then
                        Continue While
                    End If
                End If
                ' Reached only after the last page, when no non-empty next link remains.
                Application.DoEvents()
                ' The cache is saved as a plain JSON array with default settings, which is the
                ' form VerificarItems reads back without the JSON:API settings.
                Dim lista As String = Newtonsoft.Json.JsonConvert.SerializeObject(listapdv, Formatting.Indented)
                AppGlobals.objArquivos.SalvarArquivo(My.Application.Info.DirectoryPath, "ListaProdutos.json", lista, False)
                ' This timestamp is what AtualizarTotais later shows as the last download.
                AppGlobals.objArquivos.WriteINI("Sistema", "Download", Date.Now, AppGlobals.objParametros.Arquivo)

                VerificarItems()
            End If
            ' Both the save path and a failed request exit here; Continue While is the only way
            ' the loop repeats.
            Exit While
        End While

        ExibirMensagem("")
    End Sub


    ''' <summary>
    ''' Merges the cached API products into the grid and rebuilds both not-found lists. The cache is
    ''' read from disk on every call, so after a reload it reuses the last download without
    ''' contacting the API.
    ''' </summary>
    Private Sub VerificarItems()
        ExibirMensagem("Aguarde, verificando itens...")
        ' New lists on each run keep counts from earlier runs from piling up.
        ListaNELocal = New List(Of Models.ProductDTO)
        ListaNEDelivery = New List(Of Models.ProductDTO)

        Try
            Dim filename = Path.Combine(My.Application.Info.DirectoryPath, "ListaProdutos.json")
            ' With no cache file, or an empty one, both lists stay empty and the grid flags keep
            ' their current texts.
            If File.Exists(filename) Then
                Dim listappdv As New List(Of Models.ProductDTO)
                Using reader = New StreamReader(filename)
                    listappdv = JsonConvert.DeserializeObject(Of List(Of ProductDTO))(reader.ReadToEnd())
                End Using

                If listappdv.Count > 0 Then
                    For Each listview1 As ListViewItem In Lista.Items
                        ' Find returns the first product whose trimmed, lower-cased external_code
                        ' equals the trimmed, lower-cased grid code. For example, " ABC12 "
                        ' matches "abc12". Each row scans the whole list.
                        Dim item As ProductDTO = listappdv.Find(Function(x) LCase(Trim(x.external_code)) = LCase(Trim(listview1.SubItems(1).Text)))

                        If Not IsNothing(item) Then
                            ' The delivery price is formatted with two decimals and
                            ' current-culture separators. AtualizarTotais compares this text with
                            ' the sale and promotional price texts.
                            listview1.SubItems(7).Text = Format(item.price, "#,##0.00")
                            ' A paused product gives "N", any other gives "S"; a non-empty flag is
                            ' what marks the row as present on the delivery side.
                            listview1.SubItems(9).Text = IIf(item.paused, "N", "S")
                        Else
                            Dim rp As ProductDTO = New ProductDTO()
                            rp.external_code = listview1.SubItems(1).Text
                            rp.ean = listview1.SubItems(2).Text
                            rp.name = listview1.SubItems(3).Text
                            rp.category_name = listview1.SubItems(4).Text
                            ' CDec throws on a non-numeric price or stock text. The Catch then
                            ' stops the merge partway, but sorting and totals below still run.
                            rp.price = CDec(listview1.SubItems(5).Text)
                            rp.stock = CDec(listview1.SubItems(8).Text)
                            rp.paused = (listview1.SubItems(9).Text = "S")
                            ListaNEDelivery.Add(rp)
                        End If
                    Next
                    ' This pass uses ProcuraItemLista's exact comparison. Remote "ABC12" against
                    ' grid "abc12" is matched in the first pass yet still lands in ListaNELocal
                    ' here.
                    For Each item As ProductDTO In listappdv
                        Dim result As Boolean = ProcuraItemLista(item.external_code)
                        If result = False Then
                            ListaNELocal.Add(item)
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            AppGlobals.objFuncoes.GravarLogEx(Me.Name, "VerificarItems", ex, True)
        End Try

        ' Runs outside the Try, so the grid is sorted on column 6 and totals are refreshed even
        ' after a failed merge.
        AppGlobals.objControles.ListView.OrdenarListView(Lista, 6, SortOrder.Ascending)
        AtualizarTotais()
        ExibirMensagem("")
    End Sub


    ''' <summary>
    ''' Linear scan that returns True on the first grid row whose code text equals Codigo exactly:
    ''' case-sensitive and untrimmed.
    ''' </summary>
    Private Function ProcuraItemLista(Codigo As String) As Boolean
        For Each lista As ListViewItem In Me.Lista.Items
            If lista.SubItems(1).Text = Codigo Then
                Return True
            End If
        Next
        Return False
    End Function


    ''' <summary>
    ''' Colours each row and counts it as not found remotely, outdated or updated, then writes the
    ''' footer. CDbl here has no Catch, so a non-numeric price text throws to the caller.
    ''' </summary>
    Private Sub AtualizarTotais()
        Dim NaoAchouDelivery As Integer
        Dim Desatualizados As Integer
        Dim Atualizados As Integer

        For Each listview1 As ListViewItem In Lista.Items
            ' The row is bold when the promotional price is above 0 and below the sale price, the
            ' same rule BtnEnviar_Click uses to send the promotional price. Example: 8.50 against
            ' 10.00 is bold; 0 is not.
            If CDbl(listview1.SubItems(6).Text) > 0 And CDbl(listview1.SubItems(6).Text) < CDbl(listview1.SubItems(5).Text) Then
                listview1.Font = New Font("Tahoma", 8, FontStyle.Bold)
            End If

            ' A non-empty flag means VerificarItems found the product remotely; an empty one gets
            ' red and status "C".
            If listview1.SubItems(9).Text <> "" Then
                listview1.ForeColor = Color.Green
                listview1.SubItems(10).Text = "A"
                ' This count runs before the outdated check, so ATUALIZADOS includes rows also
                ' counted as DESATUALIZADOS. With 100 matched rows and 7 differing, it shows 100
                ' and 7.
                Atualizados = Atualizados + 1

                ' The row is outdated when the delivery price text equals neither the sale nor the
                ' promotional price text. With sale "10,00", promo "8,50" and delivery "8,50" it
                ' stays "A"; with delivery "9,90" it becomes "D". Because the comparison is on
                ' text, the values must be formatted alike to count as equal.
                If listview1.SubItems(5).Text <> listview1.SubItems(7).Text And listview1.SubItems(6).Text <> listview1.SubItems(7).Text Then
                    listview1.ForeColor = Color.RoyalBlue
                    listview1.SubItems(10).Text = "D"
                    Desatualizados = Desatualizados + 1
                End If
            Else
                listview1.ForeColor = Color.Red
                listview1.SubItems(10).Text = "C"
                NaoAchouDelivery = NaoAchouDelivery + 1
            End If
        Next

        ' The footer is built only while the panel is empty, so later calls just rewrite texts and
        ' timestamps.
        If Rodape.Controls.Count = 0 Then
            AppGlobals.objControles.TableLayout.MontarTableTotal(Rodape, "", 0, New String() {"N.ACHOU.LOCAL,0", "N.ACHOU.DELIVERY,1", "DESATUALIZADOS,2", "ATUALIZADOS,3", "TOTAL ITENS,4"})
            Rodape.Controls(0).ForeColor = Color.DimGray
            Rodape.Controls(1).ForeColor = Color.DimGray
            Rodape.Controls(2).ForeColor = Color.Red
            Rodape.Controls(3).ForeColor = Color.Red
            Rodape.Controls(4).ForeColor = Color.RoyalBlue
            Rodape.Controls(5).ForeColor = Color.RoyalBlue
            Rodape.Controls(6).ForeColor = Color.Green
            Rodape.Controls(7).ForeColor = Color.Green
        End If
        ' Both timestamps come from the INI file and are empty until a download or upload has
        ' succeeded.
        DataDownload.Text = "ÚLTIMO DOWNLOAD: " + AppGlobals.objArquivos.ReadINI("Sistema", "Download", "", AppGlobals.objParametros.Arquivo)
        DataUpload.Text = "ÚLTIMO ENVIO: " + AppGlobals.objArquivos.ReadINI("Sistema", "Upload", "", AppGlobals.objParametros.Arquivo)

        ' Integers are assigned to Text by implicit conversion. The menu handler later compares
        ' these texts with "0".
        Rodape.Controls("NACHOULOCAL").Text = ListaNELocal.Count()
        Rodape.Controls("NACHOUDELIVERY").Text = NaoAchouDelivery
        Rodape.Controls("DESATUALIZADOS").Text = Desatualizados
        Rodape.Controls("ATUALIZADOS").Text = Atualizados
        Rodape.Controls("TOTALITENS").Text = Lista.Items.Count()
    End Sub


    Private Sub BtnExportar_Click(sender As Object, e As EventArgs)
    End Sub


    ''' <summary>
    ''' Sends every matched row in one bulk POST as a JSON:API body built by hand.
    ''' </summary>
    Private Sub BtnEnviar_Click(sender As Object, e As EventArgs) Handles BtnEnviar.Click
        Dim i As Integer
        Dim Status As String
        Dim preco As String
        Dim atualizado As String

        ' An empty token stops the upload before the confirmation prompt.
        If AppGlobals.objParametros.Token = "" Then
            MsgBox("Token inválido.", MsgBoxStyle.Critical)
            Exit Sub
        End If
        If MsgBox("Confirma envio de dados para o LanvoLor?", MsgBoxStyle.Question + MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
            ExibirMensagem("Aguarde, enviando itens...")

            Dim sb = New System.Text.StringBuilder()
            ' The envelope is {"data":{"type":"products","attributes":{"products":[...]}}}; the
            ' four closing appends after the loop balance these openings.
            sb.Append("{")
            sb.Append("""data"": {")
            sb.Append("""type"": " + """products"",")
            sb.Append("""attributes"": {")
            sb.Append("""products"": [")

            For Each listview1 As ListViewItem In Lista.Items
                ' Rows with an empty flag are skipped. i counts the products written so far, so
                ' commas go only between entries.
                If listview1.SubItems(9).Text <> "" Then
                    If i > 0 Then
                        sb.Append(",")
                    End If
                    ' Example: sale 10.00 and promo 8.50 send price 8.50 with promotion true;
                    ' promo 0 or promo 10.00 send price 10.00 with promotion false. price_original
                    ' is always the sale price.
                    If CDbl(listview1.SubItems(6).Text) > 0 And CDbl(listview1.SubItems(6).Text) < CDbl(listview1.SubItems(5).Text) Then
                        preco = listview1.SubItems(6).Text
                        Status = "true"
                    Else
                        preco = listview1.SubItems(5).Text
                        Status = "false"
                    End If
                    ' A flag of "N" becomes paused true; it is sent only when EnviarStatus is set.
                    If listview1.SubItems(9).Text = "N" Then
                        atualizado = "true"
                    Else
                        atualizado = "false"
                    End If

                    If objParametros.EnviarStatus Then
                        sb.Append("{ ""id"": """ + listview1.SubItems(1).Text + """, ""ean"": """ + listview1.SubItems(2).Text + """, ""price"": " + objFuncoes.sqlDecimalJson(preco) + ", ""price_original"": " + objFuncoes.sqlDecimalJson(listview1.SubItems(5).Text) + ", ""promotion"": " + Status + ", ""stock"": " + objFuncoes.sqlDecimalJson(listview1.SubItems(8).Text) + ", ""paused"": " + atualizado + "}")
                    Else
                        sb.Append("{ ""id"": """ + listview1.SubItems(1).Text + """, ""ean"": """ + listview1.SubItems(2).Text + """, ""price"": " + objFuncoes.sqlDecimalJson(preco) + ", ""price_original"": " + objFuncoes.sqlDecimalJson(listview1.SubItems(5).Text) + ", ""promotion"": " + Status + ", ""stock"": " + objFuncoes.sqlDecimalJson(listview1.SubItems(8).Text) + "}")
                    End If

                    i += 1
                End If
            Next

            sb.Append("]")
            sb.Append("}")
            sb.Append("}")
            sb.Append("}")

            Dim objApi As New clsApi
            objApi.Configure(objParametros.UrlApi, "Token token=" & objParametros.Token, True)
            ' The payload goes to Temp\UltimaCarga.json before the POST, so the last attempt is
            ' kept on disk whatever the result.
            AppGlobals.objArquivos.SalvarArquivo(My.Application.Info.DirectoryPath + "\Temp\", "UltimaCarga.json", sb.ToString(), False)
            objApi.Execute("POST", "/v2/bulk/products", sb.ToString(), "json")
            If objApi.Success Then
                MsgBox("Carga de dados efetuada com sucesso." & vbCrLf & "Aguarde de 5 a 10 minutos para fazer um novo Download.", MsgBoxStyle.Information)
                ' The upload timestamp is written only after a successful POST.
                AppGlobals.objArquivos.WriteINI("Sistema", "Upload", Date.Now, AppGlobals.objParametros.Arquivo)
            Else
                ' On failure both the payload and the response are logged with an empty log name,
                ' and the response is shown.
                AppGlobals.objFuncoes.GravarLog("", "BtnEnviar", sb.ToString, False)
                AppGlobals.objFuncoes.GravarLog("", "BtnEnviar", objApi.Resposta, False)
                MsgBox(objApi.Resposta, MsgBoxStyle.Critical)
            End If

            ' Refreshes the footer, including the upload time. The grid flags are not re-read from
            ' the API; that needs a new download.
            AtualizarTotais()
            ExibirMensagem("")
        End If
    End Sub


    ''' <summary>
    ''' Non-empty text shows the wait panel and disables download and upload, so a second click
    ''' cannot start either while one runs; empty text reverses this.
    ''' </summary>
    Private Sub ExibirMensagem(Texto As String)
        If Trim(Texto) <> "" Then
            BtnEnviar.Enabled = False
            BtnBaixar.Enabled = False
            LbMensagem.Text = Texto
            LbMensagem.Visible = True
            PanelMsg.Visible = True
        Else
            BtnEnviar.Enabled = True
            BtnBaixar.Enabled = True
            LbMensagem.Visible = False
            PanelMsg.Visible = False
        End If
        ' DoEvents lets the label repaint before the caller's synchronous work goes on, and it
        ' also processes any other queued input at that moment.
        Application.DoEvents()
    End Sub


    Private Sub BtnAtualizar_Click(sender As Object, e As EventArgs) Handles BtnAtualizar.Click
        MontarListaDados()
    End Sub


    Private Sub MenuComandos_DropDownItemClicked(sender As Object, e As ToolStripItemClickedEventArgs) Handles MenuComandos.DropDownItemClicked
        ' Dispatches on the visible item caption, so a caption changed in the designer needs the
        ' same change here.
        Select Case e.ClickedItem.Text
            Case "Parâmetros"
                Using form = New FormParametros()
                    form.ShowDialog()
                End Using
            Case "Atualizar Lista"
                MontarListaDados()
            Case "Baixar Dados Delivery"
                BtnBaixar.PerformClick()
            Case "Enviar Dados Delivery"
                BtnEnviar.PerformClick()
            Case "Cadastrar Produtos"
                ' Decided by the footer text from the last AtualizarTotais run, not by the list
                ' itself.
                If Rodape.Controls("NACHOUDELIVERY").Text = "0" Then
                    MsgBox("Nenhum item encontrado para Cadastro.", MsgBoxStyle.Critical)
                    Exit Sub
                End If
                Using form As New FormNEDelivery()
                    ' The form receives this list instance itself, not a copy.
                    form.listaprodutos = Me.ListaNEDelivery
                    form.ShowDialog()
                End Using
            Case "Listar Não Encontrados"
                ' Uses the NACHOULOCAL count, which is the ListaNELocal size written by
                ' AtualizarTotais.
                If Rodape.Controls("NACHOULOCAL").Text = "0" Then
                    MsgBox("Nenhum item encontrado para Cadastro.", MsgBoxStyle.Critical)
                    Exit Sub
                End If
                Using form As New FormNELocal()
                    form.listaprodutos = Me.ListaNELocal
                    form.ShowDialog()
                End Using
            Case "Sair do Aplicativo"
                If MsgBox("Confirma saída do Aplicativo?", MsgBoxStyle.Question + MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                    Application.Exit()
                End If
        End Select
    End Sub


    Private Sub MenuSobre_DropDownItemClicked(sender As Object, e As ToolStripItemClickedEventArgs) Handles MenuSobre.DropDownItemClicked
        Select Case e.ClickedItem.Text
            Case "Tutorial de Ajuda"
                Process.Start("https://ajuda.lanvolor.example/aplicativos/integrador-erps")
            Case "Buscar Atualização"
                ' Same version format as the startup check.
                Dim versao As String = My.Application.Info.Version.Major & "." & Format(My.Application.Info.Version.Minor, "00") & "." & Format(My.Application.Info.Version.Revision, "000")
                Dim result As Boolean = AppGlobals.objArquivos.VerificaVersaoWeb(objParametros.UrlAtualizacao, My.Application.Info.DirectoryPath, "installrenberel.exe", versao, False)
                ' True closes and exits as at startup; False reports that the application is
                ' current.
                If result = True Then
                    Me.Close()
                    Application.[Exit]()
                ElseIf result = False Then
                    MsgBox("O Aplicativo já encontra-se atualizado.", MsgBoxStyle.Information)
                End If
            Case "Sobre o Aplicativo"
                Using form As New WebPrint.FormSobre()
                    form.ShowDialog()
                End Using
        End Select
    End Sub


    Private Sub Busca_LostFocus(sender As Object, e As EventArgs) Handles Busca.LostFocus
        ' Prefix search over all columns starting at the first item (none when the list is
        ' empty). Only the first match is selected.
        Dim lista As ListViewItem = Me.Lista.FindItemWithText(Busca.Text)
        If Not IsNothing(lista) Then
            lista.EnsureVisible()
            lista.Selected = True
        End If
    End Sub


    Private Sub BtnCancelar_Click(sender As Object, e As EventArgs) Handles BtnCancelar.Click
        Me.Close()
    End Sub

End Class
