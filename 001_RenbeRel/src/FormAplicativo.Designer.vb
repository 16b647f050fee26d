<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormAplicativo
    Inherits System.Windows.Forms.Form

    'Descartar substituições de formulário para limpar a lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Exigido pelo Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'OBSERVAÇÃO: o procedimento a seguir é exigido pelo Windows Form Designer
    'Pode ser modificado usando o Windows Form Designer.  
    'Não o modifique usando o editor de códigos.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormAplicativo))
        Me.Lista = New System.Windows.Forms.ListView()
        Me.PanelMsg = New System.Windows.Forms.Panel()
        Me.LbMensagem = New System.Windows.Forms.Label()
        Me.Rodape = New System.Windows.Forms.TableLayoutPanel()
        Me.DataDownload = New System.Windows.Forms.TextBox()
        Me.DataUpload = New System.Windows.Forms.TextBox()
        Me.BtnEnviar = New System.Windows.Forms.Button()
        Me.BtnCancelar = New System.Windows.Forms.Button()
        Me.BtnBaixar = New System.Windows.Forms.Button()
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.MenuComandos = New System.Windows.Forms.ToolStripMenuItem()
        Me.ParâmetrosToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AtualizarListaToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.BaixarAtualizaçõesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.EnviarAtualizaçõesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CompararDeliveryXERPToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ExibirNãoEncontradosToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SairDoAplicativoToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuSobre = New System.Windows.Forms.ToolStripMenuItem()
        Me.TutorialDeAjudaToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.BuscarAtualizaçãoToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SobreOAplicativoToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.BtnAtualizar = New System.Windows.Forms.Button()
        Me.Busca = New System.Windows.Forms.TextBox()
        Me.PanelMsg.SuspendLayout()
        Me.MenuStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Lista
        '
        Me.Lista.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Lista.FullRowSelect = True
        Me.Lista.HideSelection = False
        Me.Lista.Location = New System.Drawing.Point(12, 62)
        Me.Lista.MultiSelect = False
        Me.Lista.Name = "Lista"
        Me.Lista.Size = New System.Drawing.Size(860, 400)
        Me.Lista.TabIndex = 0
        Me.Lista.UseCompatibleStateImageBehavior = False
        Me.Lista.View = System.Windows.Forms.View.Details
        '
        'PanelMsg
        '
        Me.PanelMsg.BackColor = System.Drawing.Color.MistyRose
        Me.PanelMsg.Controls.Add(Me.LbMensagem)
        Me.PanelMsg.Location = New System.Drawing.Point(12, 223)
        Me.PanelMsg.Name = "PanelMsg"
        Me.PanelMsg.Size = New System.Drawing.Size(860, 50)
        Me.PanelMsg.TabIndex = 17
        Me.PanelMsg.Visible = False
        '
        'LbMensagem
        '
        Me.LbMensagem.AutoSize = True
        Me.LbMensagem.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LbMensagem.ForeColor = System.Drawing.Color.Red
        Me.LbMensagem.Location = New System.Drawing.Point(360, 20)
        Me.LbMensagem.Name = "LbMensagem"
        Me.LbMensagem.Size = New System.Drawing.Size(164, 13)
        Me.LbMensagem.TabIndex = 16
        Me.LbMensagem.Text = "Aguarde, verificando itens..."
        Me.LbMensagem.Visible = False
        '
        'Rodape
        '
        Me.Rodape.BackColor = System.Drawing.Color.LightYellow
        Me.Rodape.CellBorderStyle = System.Windows.Forms.TableLayoutPanelCellBorderStyle.[Single]
        Me.Rodape.ColumnCount = 5
        Me.Rodape.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 20.0!))
        Me.Rodape.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 20.0!))
        Me.Rodape.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 20.0!))
        Me.Rodape.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 20.0!))
        Me.Rodape.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 20.0!))
        Me.Rodape.Location = New System.Drawing.Point(12, 468)
        Me.Rodape.Name = "Rodape"
        Me.Rodape.RowCount = 2
        Me.Rodape.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.Rodape.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.Rodape.Size = New System.Drawing.Size(860, 50)
        Me.Rodape.TabIndex = 18
        '
        'DataDownload
        '
        Me.DataDownload.BackColor = System.Drawing.Color.WhiteSmoke
        Me.DataDownload.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.DataDownload.Enabled = False
        Me.DataDownload.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DataDownload.Location = New System.Drawing.Point(366, 35)
        Me.DataDownload.Name = "DataDownload"
        Me.DataDownload.ReadOnly = True
        Me.DataDownload.Size = New System.Drawing.Size(250, 21)
        Me.DataDownload.TabIndex = 19
        '
        'DataUpload
        '
        Me.DataUpload.BackColor = System.Drawing.Color.WhiteSmoke
        Me.DataUpload.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.DataUpload.Enabled = False
        Me.DataUpload.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DataUpload.Location = New System.Drawing.Point(622, 35)
        Me.DataUpload.Name = "DataUpload"
        Me.DataUpload.ReadOnly = True
        Me.DataUpload.Size = New System.Drawing.Size(250, 21)
        Me.DataUpload.TabIndex = 20
        '
        'BtnEnviar
        '
        Me.BtnEnviar.Image = CType(resources.GetObject("BtnEnviar.Image"), System.Drawing.Image)
        Me.BtnEnviar.Location = New System.Drawing.Point(720, 524)
        Me.BtnEnviar.Name = "BtnEnviar"
        Me.BtnEnviar.Size = New System.Drawing.Size(72, 25)
        Me.BtnEnviar.TabIndex = 12
        Me.BtnEnviar.Text = "Enviar"
        Me.BtnEnviar.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.BtnEnviar.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.BtnEnviar.UseVisualStyleBackColor = True
        '
        'BtnCancelar
        '
        Me.BtnCancelar.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.BtnCancelar.Image = CType(resources.GetObject("BtnCancelar.Image"), System.Drawing.Image)
        Me.BtnCancelar.Location = New System.Drawing.Point(797, 524)
        Me.BtnCancelar.Name = "BtnCancelar"
        Me.BtnCancelar.Size = New System.Drawing.Size(75, 25)
        Me.BtnCancelar.TabIndex = 13
        Me.BtnCancelar.Text = "Fechar"
        Me.BtnCancelar.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.BtnCancelar.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.BtnCancelar.UseVisualStyleBackColor = True
        '
        'BtnBaixar
        '
        Me.BtnBaixar.Image = CType(resources.GetObject("BtnBaixar.Image"), System.Drawing.Image)
        Me.BtnBaixar.Location = New System.Drawing.Point(640, 524)
        Me.BtnBaixar.Name = "BtnBaixar"
        Me.BtnBaixar.Size = New System.Drawing.Size(74, 25)
        Me.BtnBaixar.TabIndex = 14
        Me.BtnBaixar.Text = "Baixar"
        Me.BtnBaixar.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.BtnBaixar.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.BtnBaixar.UseVisualStyleBackColor = True
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MenuComandos, Me.MenuSobre})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(884, 24)
        Me.MenuStrip1.TabIndex = 21
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'MenuComandos
        '
        Me.MenuComandos.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ParâmetrosToolStripMenuItem, Me.AtualizarListaToolStripMenuItem, Me.BaixarAtualizaçõesToolStripMenuItem, Me.EnviarAtualizaçõesToolStripMenuItem, Me.CompararDeliveryXERPToolStripMenuItem, Me.ExibirNãoEncontradosToolStripMenuItem, Me.SairDoAplicativoToolStripMenuItem})
        Me.MenuComandos.Name = "MenuComandos"
        Me.MenuComandos.Size = New System.Drawing.Size(77, 20)
        Me.MenuComandos.Text = "Comandos"
        '
        'ParâmetrosToolStripMenuItem
        '
        Me.ParâmetrosToolStripMenuItem.Name = "ParâmetrosToolStripMenuItem"
        Me.ParâmetrosToolStripMenuItem.Size = New System.Drawing.Size(196, 22)
        Me.ParâmetrosToolStripMenuItem.Text = "Parâmetros"
        '
        'AtualizarListaToolStripMenuItem
        '
        Me.AtualizarListaToolStripMenuItem.Name = "AtualizarListaToolStripMenuItem"
        Me.AtualizarListaToolStripMenuItem.Size = New System.Drawing.Size(196, 22)
        Me.AtualizarListaToolStripMenuItem.Text = "Atualizar Lista"
        '
        'BaixarAtualizaçõesToolStripMenuItem
        '
        Me.BaixarAtualizaçõesToolStripMenuItem.Name = "BaixarAtualizaçõesToolStripMenuItem"
        Me.BaixarAtualizaçõesToolStripMenuItem.Size = New System.Drawing.Size(196, 22)
        Me.BaixarAtualizaçõesToolStripMenuItem.Text = "Baixar Dados Delivery"
        '
        'EnviarAtualizaçõesToolStripMenuItem
        '
        Me.EnviarAtualizaçõesToolStripMenuItem.Name = "EnviarAtualizaçõesToolStripMenuItem"
        Me.EnviarAtualizaçõesToolStripMenuItem.Size = New System.Drawing.Size(196, 22)
        Me.EnviarAtualizaçõesToolStripMenuItem.Text = "Enviar Dados Delivery"
        '
        'CompararDeliveryXERPToolStripMenuItem
        '
        Me.CompararDeliveryXERPToolStripMenuItem.Name = "CompararDeliveryXERPToolStripMenuItem"
        Me.CompararDeliveryXERPToolStripMenuItem.Size = New System.Drawing.Size(196, 22)
        Me.CompararDeliveryXERPToolStripMenuItem.Text = "Cadastrar Produtos"
        '
        'ExibirNãoEncontradosToolStripMenuItem
        '
        Me.ExibirNãoEncontradosToolStripMenuItem.Name = "ExibirNãoEncontradosToolStripMenuItem"
        Me.ExibirNãoEncontradosToolStripMenuItem.Size = New System.Drawing.Size(196, 22)
        Me.ExibirNãoEncontradosToolStripMenuItem.Text = "Listar Não Encontrados"
        '
        'SairDoAplicativoToolStripMenuItem
        '
        Me.SairDoAplicativoToolStripMenuItem.Name = "SairDoAplicativoToolStripMenuItem"
        Me.SairDoAplicativoToolStripMenuItem.Size = New System.Drawing.Size(196, 22)
        Me.SairDoAplicativoToolStripMenuItem.Text = "Sair do Aplicativo"
        '
        'MenuSobre
        '
        Me.MenuSobre.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.TutorialDeAjudaToolStripMenuItem, Me.BuscarAtualizaçãoToolStripMenuItem, Me.SobreOAplicativoToolStripMenuItem})
        Me.MenuSobre.Name = "MenuSobre"
        Me.MenuSobre.Size = New System.Drawing.Size(49, 20)
        Me.MenuSobre.Text = "Sobre"
        '
        'TutorialDeAjudaToolStripMenuItem
        '
        Me.TutorialDeAjudaToolStripMenuItem.Name = "TutorialDeAjudaToolStripMenuItem"
        Me.TutorialDeAjudaToolStripMenuItem.Size = New System.Drawing.Size(173, 22)
        Me.TutorialDeAjudaToolStripMenuItem.Text = "Tutorial de Ajuda"
        '
        'BuscarAtualizaçãoToolStripMenuItem
        '
        Me.BuscarAtualizaçãoToolStripMenuItem.Name = "BuscarAtualizaçãoToolStripMenuItem"
        Me.BuscarAtualizaçãoToolStripMenuItem.Size = New System.Drawing.Size(173, 22)
        Me.BuscarAtualizaçãoToolStripMenuItem.Text = "Buscar Atualização"
        '
        'SobreOAplicativoToolStripMenuItem
        '
        Me.SobreOAplicativoToolStripMenuItem.Name = "SobreOAplicativoToolStripMenuItem"
        Me.SobreOAplicativoToolStripMenuItem.Size = New System.Drawing.Size(173, 22)
        Me.SobreOAplicativoToolStripMenuItem.Text = "Sobre o Aplicativo"
        '
        'BtnAtualizar
        '
        Me.BtnAtualizar.Image = CType(resources.GetObject("BtnAtualizar.Image"), System.Drawing.Image)
        Me.BtnAtualizar.Location = New System.Drawing.Point(560, 524)
        Me.BtnAtualizar.Name = "BtnAtualizar"
        Me.BtnAtualizar.Size = New System.Drawing.Size(74, 25)
        Me.BtnAtualizar.TabIndex = 22
        Me.BtnAtualizar.Text = "Refresh"
        Me.BtnAtualizar.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.BtnAtualizar.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.BtnAtualizar.UseVisualStyleBackColor = True
        '
        'Busca
        '
        Me.Busca.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Busca.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.Busca.Location = New System.Drawing.Point(12, 35)
        Me.Busca.Name = "Busca"
        Me.Busca.Size = New System.Drawing.Size(348, 21)
        Me.Busca.TabIndex = 0
        '
        'FormAplicativo
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.BtnCancelar
        Me.ClientSize = New System.Drawing.Size(884, 561)
        Me.Controls.Add(Me.Busca)
        Me.Controls.Add(Me.BtnAtualizar)
        Me.Controls.Add(Me.DataUpload)
        Me.Controls.Add(Me.DataDownload)
        Me.Controls.Add(Me.Rodape)
        Me.Controls.Add(Me.PanelMsg)
        Me.Controls.Add(Me.BtnBaixar)
        Me.Controls.Add(Me.BtnCancelar)
        Me.Controls.Add(Me.BtnEnviar)
        Me.Controls.Add(Me.Lista)
        Me.Controls.Add(Me.MenuStrip1)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.HelpButton = True
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MainMenuStrip = Me.MenuStrip1
        Me.MaximizeBox = False
        Me.Name = "FormAplicativo"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Atualizador de Preços LanvoLor"
        Me.PanelMsg.ResumeLayout(False)
        Me.PanelMsg.PerformLayout()
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Lista As System.Windows.Forms.ListView
    Friend WithEvents PanelMsg As System.Windows.Forms.Panel
    Friend WithEvents LbMensagem As System.Windows.Forms.Label
    Friend WithEvents Rodape As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents DataDownload As System.Windows.Forms.TextBox
    Friend WithEvents DataUpload As System.Windows.Forms.TextBox
    Friend WithEvents BtnEnviar As System.Windows.Forms.Button
    Friend WithEvents BtnCancelar As System.Windows.Forms.Button
    Friend WithEvents BtnBaixar As System.Windows.Forms.Button
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents MenuComandos As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuSobre As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents BuscarAtualizaçãoToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SobreOAplicativoToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ParâmetrosToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SairDoAplicativoToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TutorialDeAjudaToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents BaixarAtualizaçõesToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents EnviarAtualizaçõesToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AtualizarListaToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CompararDeliveryXERPToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents BtnAtualizar As System.Windows.Forms.Button
    Friend WithEvents ExibirNãoEncontradosToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Busca As System.Windows.Forms.TextBox

End Class
