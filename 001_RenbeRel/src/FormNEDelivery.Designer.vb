<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormNEDelivery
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormNEDelivery))
        Me.Rodape = New System.Windows.Forms.TableLayoutPanel()
        Me.BtnCancelar = New System.Windows.Forms.Button()
        Me.Lista = New System.Windows.Forms.ListView()
        Me.BtnCadastrar = New System.Windows.Forms.Button()
        Me.LbMensagem = New System.Windows.Forms.Label()
        Me.PanelMsg = New System.Windows.Forms.Panel()
        Me.PanelMsg.SuspendLayout()
        Me.SuspendLayout()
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
        Me.Rodape.Location = New System.Drawing.Point(12, 467)
        Me.Rodape.Name = "Rodape"
        Me.Rodape.RowCount = 2
        Me.Rodape.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.Rodape.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.Rodape.Size = New System.Drawing.Size(860, 50)
        Me.Rodape.TabIndex = 25
        '
        'BtnCancelar
        '
        Me.BtnCancelar.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.BtnCancelar.Image = CType(resources.GetObject("BtnCancelar.Image"), System.Drawing.Image)
        Me.BtnCancelar.Location = New System.Drawing.Point(797, 523)
        Me.BtnCancelar.Name = "BtnCancelar"
        Me.BtnCancelar.Size = New System.Drawing.Size(75, 25)
        Me.BtnCancelar.TabIndex = 2
        Me.BtnCancelar.Text = "Fechar"
        Me.BtnCancelar.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.BtnCancelar.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.BtnCancelar.UseVisualStyleBackColor = True
        '
        'Lista
        '
        Me.Lista.CheckBoxes = True
        Me.Lista.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Lista.FullRowSelect = True
        Me.Lista.HideSelection = False
        Me.Lista.Location = New System.Drawing.Point(12, 13)
        Me.Lista.MultiSelect = False
        Me.Lista.Name = "Lista"
        Me.Lista.Size = New System.Drawing.Size(860, 448)
        Me.Lista.TabIndex = 0
        Me.Lista.UseCompatibleStateImageBehavior = False
        Me.Lista.View = System.Windows.Forms.View.Details
        '
        'BtnCadastrar
        '
        Me.BtnCadastrar.Image = CType(resources.GetObject("BtnCadastrar.Image"), System.Drawing.Image)
        Me.BtnCadastrar.Location = New System.Drawing.Point(709, 523)
        Me.BtnCadastrar.Name = "BtnCadastrar"
        Me.BtnCadastrar.Size = New System.Drawing.Size(82, 25)
        Me.BtnCadastrar.TabIndex = 1
        Me.BtnCadastrar.Text = "Cadastrar"
        Me.BtnCadastrar.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.BtnCadastrar.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.BtnCadastrar.UseVisualStyleBackColor = True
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
        'PanelMsg
        '
        Me.PanelMsg.BackColor = System.Drawing.Color.MistyRose
        Me.PanelMsg.Controls.Add(Me.LbMensagem)
        Me.PanelMsg.Location = New System.Drawing.Point(12, 203)
        Me.PanelMsg.Name = "PanelMsg"
        Me.PanelMsg.Size = New System.Drawing.Size(860, 50)
        Me.PanelMsg.TabIndex = 26
        Me.PanelMsg.Visible = False
        '
        'FormNEDelivery
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(884, 561)
        Me.Controls.Add(Me.PanelMsg)
        Me.Controls.Add(Me.BtnCadastrar)
        Me.Controls.Add(Me.Rodape)
        Me.Controls.Add(Me.BtnCancelar)
        Me.Controls.Add(Me.Lista)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormNEDelivery"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Produtos ERP não encontrados DeliveryVIP"
        Me.PanelMsg.ResumeLayout(False)
        Me.PanelMsg.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Rodape As TableLayoutPanel
    Friend WithEvents BtnCancelar As Button
    Friend WithEvents Lista As ListView
    Friend WithEvents BtnCadastrar As Button
    Friend WithEvents LbMensagem As Label
    Friend WithEvents PanelMsg As Panel
End Class
