Public Class clsMenuPainel
    'Criação do Objeto Painel
    Private MenuPainel As Panel = New Panel

    'Cor de Fundo do Painel
    Private MenuBackColor As Color

    'Cor de fundo do botão selecionado
    Private MenuSelBackColor As Color

    'Cor da Fonte
    Private MenuForeColor As Color

    'Font dos Botões
    Private ButtonFont As Font

    ''--------------------------
    ''Propriedades Internas
    ''--------------------------
    Private SomaAltura As Integer
    Private SomaLargura As Integer
    Private TipoMenu As String

    ''-------------------------------
    ''Subrotinas
    ''-------------------------------

    'Configura o Menu
    Public Sub ConfigMenu(ByVal BackColor As Color, ByVal SelBackColor As Color, _
    ByVal ForeColor As Color, ByVal BtnFont As Font)
        'Cor de Fundo Painel Menu
        If Not IsNothing(BackColor) Then MenuBackColor = BackColor

        'Cor de Fundo Selecionado Painel Menu
        If Not IsNothing(BackColor) Then MenuSelBackColor = SelBackColor

        'Cor da Fonte
        If Not IsNothing(ForeColor) Then MenuForeColor = ForeColor

        'Configura a Fonte
        If Not IsNothing(BtnFont) Then ButtonFont = BtnFont
    End Sub

    'Carrega o menu
    Public Sub MontarMenu(ByVal Painel As Panel, ByVal ListaImagens As System.Windows.Forms.ImageList, ByVal Tipo As String, ByVal ParamArray Botoes() As String)
        ' Store the type before any button is added, because AdicionarBotaoMenu reads it to choose
        ' the alignment.
        TipoMenu = Tipo
        ' Keep the panel so MarcarBotao repaints this menu. Until MontarMenu runs, MarcarBotao
        ' acts on an empty internal panel.
        MenuPainel = Painel

        'Cor Fundo
        Painel.BackColor = MenuBackColor

        ' Reset the offsets so a rebuilt menu starts again at the top-left corner.
        SomaLargura = 0
        SomaAltura = 0
        ' Iterate over a ToList snapshot so removing buttons does not change the collection being
        ' enumerated. Only Button controls are removed (disposed); other controls in the panel stay.
        For Each control As Control In Painel.Controls.OfType(Of Control).ToList()
            If TypeOf (control) Is Button Then control.Dispose()
        Next

        For Each botao In Botoes
            ' Each entry reads "Name,Text,Height,Width[,ImageKey]". Fewer than four fields, or
            ' non-numeric size fields, throw an exception. Fields after the fifth are ignored.
            Dim Itens As String() = Split(botao, ",")
            If UBound(Itens) >= 4 Then
                AdicionarBotaoMenu(Painel, ListaImagens, CStr(Itens(0)), CStr(Itens(1)), CInt(Itens(2)), CInt(Itens(3)), CStr(Itens(4)))
            Else
                AdicionarBotaoMenu(Painel, ListaImagens, CStr(Itens(0)), CStr(Itens(1)), CInt(Itens(2)), CInt(Itens(3)))
            End If
            If Tipo = "Horizontal" Then
                ' The running offset grows by each width in "Horizontal" mode. For widths 100 and
                ' 120, the buttons sit at Left 0, 100 and 220. Any other Tipo leaves both offsets
                ' at 0, so every button sits at the top-left corner.
                SomaLargura += Itens(3)
            ElseIf Tipo = "Vertical" Then
                SomaAltura += Itens(2)
            End If
        Next
    End Sub

    'Adicioanr Botão no Painel
    Private Sub AdicionarBotaoMenu(ByVal Painel As Panel, ByVal ListaImagens As System.Windows.Forms.ImageList, ByVal Name As String, ByVal Texto As String, ByVal Altura As Integer, ByVal Largura As Integer, Optional ByVal Imagem As String = "")
        '------------------------------------------
        'Criação do Objeto Botão
        '------------------------------------------
        Dim btMenu As New Button

        '-----------------------------------------------------------------------------------
        'Efine os principais detalhes do menu
        '-----------------------------------------------------------------------------------
        'Nome do Botão
        btMenu.Name = Name

        'Texto no Botão
        btMenu.Text = Space(1) & Texto

        'Tamanho
        btMenu.Height = Altura
        btMenu.Width = Largura

        'Posicionamento
        btMenu.Top += SomaAltura
        ' A new button starts at 0, so this places it at the running offset.
        btMenu.Left += SomaLargura

        'Separação entre os botões de menu é identificada pela cor de fundo do painel.
        btMenu.FlatStyle = FlatStyle.Flat
        btMenu.FlatAppearance.BorderSize = 0

        'Define Alinhamento
        If TipoMenu = "Horizontal" Then
            btMenu.TextAlign = ContentAlignment.MiddleCenter
            btMenu.ImageAlign = ContentAlignment.MiddleCenter
        Else
            ' Every type other than "Horizontal" gets left alignment.
            btMenu.TextAlign = ContentAlignment.MiddleLeft
            btMenu.ImageAlign = ContentAlignment.MiddleLeft
        End If

        'Ajuste do nome do button na lateral
        btMenu.TextImageRelation = TextImageRelation.ImageBeforeText

        '-----------------------------------------------------------------------------------
        'Insere Imagem para o menu
        '-----------------------------------------------------------------------------------

        'Fonte
        If Not IsNothing(ButtonFont) Then
            btMenu.Font = ButtonFont
        Else
            ' Default font used when ConfigMenu was not given a font, made once and kept for the
            ' later buttons.
            ButtonFont = New Font("Tahoma", 9, FontStyle.Regular)
            btMenu.Font = ButtonFont
        End If

        'Carrega Imagem
        If Not IsNothing(ListaImagens) And Not Imagem = "" Then
            ' An image key not found in the list leaves the button without an image.
            If Not IsNothing(ListaImagens.Images(Imagem)) Then
                btMenu.Image = ListaImagens.Images(Imagem)
                btMenu.UseVisualStyleBackColor = True
            End If
        End If

        '-----------------------------------------------------------------------------------
        'Define as cores do menu.
        '-----------------------------------------------------------------------------------

        'Cor da Letra
        btMenu.ForeColor = MenuForeColor

        '-----------------------------------------------------------------------------------
        'Adiciona botão ao painel
        '-----------------------------------------------------------------------------------
        Painel.Controls.Add(btMenu)

        '-----------------------------------------------------------------------------------
        'MARCAR COLOR a cor de fundo quando selecionar o botão
        '-----------------------------------------------------------------------------------
        If Not IsNothing(MenuSelBackColor) Then AddHandler btMenu.Click, AddressOf botao_click
    End Sub

    'Click do botão
    Private Sub botao_click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If Not IsNothing(MenuSelBackColor) Then
            Dim btSel As Button = CType(sender, Button)
            MarcarBotao(btSel.Name)
        End If
    End Sub

    'Marcar o botão do menu
    Public Sub MarcarBotao(ByVal Nome As String)
        'Identifcar os botões no painel e alterar a cor de fundo quando accionar um botão do menu.
        For Each controle In MenuPainel.Controls
            If TypeOf (controle) Is Button Then
                Dim botao As Button = DirectCast(controle, Button)

                ' Names are compared trimmed and case-insensitive. Every other button goes back to
                ' the panel colour, so a name not found clears the selection.
                If botao.Name.Trim.ToLower = Nome.Trim.ToLower Then
                    botao.BackColor = MenuSelBackColor
                Else
                    botao.BackColor = MenuBackColor
                End If
            End If
        Next
    End Sub

End Class
