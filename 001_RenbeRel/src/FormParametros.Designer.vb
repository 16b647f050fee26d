<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FormParametros
    Inherits System.Windows.Forms.Form

    'Descartar substituições de formulário para limpar a lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.BtnCancelar = New System.Windows.Forms.Button()
        Me.BtnConfirmar = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.EnderecoIP = New System.Windows.Forms.TextBox()
        Me.Porta = New System.Windows.Forms.NumericUpDown()
        Me.Banco = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Usuario = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Senha = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Token = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Aplicativo = New System.Windows.Forms.ComboBox()
        Me.CodLoja = New System.Windows.Forms.NumericUpDown()
        Me.EnviarStatus = New System.Windows.Forms.CheckBox()
        CType(Me.Porta, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CodLoja, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'BtnCancelar
        '
        Me.BtnCancelar.BackColor = System.Drawing.Color.FromArgb(CType(CType(245, Byte), Integer), CType(CType(101, Byte), Integer), CType(CType(101, Byte), Integer))
        Me.BtnCancelar.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.BtnCancelar.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(245, Byte), Integer), CType(CType(101, Byte), Integer), CType(CType(101, Byte), Integer))
        Me.BtnCancelar.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.BtnCancelar.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnCancelar.ForeColor = System.Drawing.Color.White
        Me.BtnCancelar.Location = New System.Drawing.Point(379, 422)
        Me.BtnCancelar.Name = "BtnCancelar"
        Me.BtnCancelar.Size = New System.Drawing.Size(93, 27)
        Me.BtnCancelar.TabIndex = 10
        Me.BtnCancelar.Text = "CANCELAR"
        Me.BtnCancelar.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.BtnCancelar.UseVisualStyleBackColor = False
        '
        'BtnConfirmar
        '
        Me.BtnConfirmar.BackColor = System.Drawing.Color.FromArgb(CType(CType(72, Byte), Integer), CType(CType(187, Byte), Integer), CType(CType(120, Byte), Integer))
        Me.BtnConfirmar.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(72, Byte), Integer), CType(CType(187, Byte), Integer), CType(CType(120, Byte), Integer))
        Me.BtnConfirmar.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.BtnConfirmar.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnConfirmar.ForeColor = System.Drawing.Color.White
        Me.BtnConfirmar.Location = New System.Drawing.Point(279, 422)
        Me.BtnConfirmar.Name = "BtnConfirmar"
        Me.BtnConfirmar.Size = New System.Drawing.Size(93, 27)
        Me.BtnConfirmar.TabIndex = 9
        Me.BtnConfirmar.Text = "SALVAR"
        Me.BtnConfirmar.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.BtnConfirmar.UseVisualStyleBackColor = False
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(42, 125)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(82, 14)
        Me.Label1.TabIndex = 22
        Me.Label1.Text = "Endereço IP :"
        '
        'EnderecoIP
        '
        Me.EnderecoIP.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.EnderecoIP.Location = New System.Drawing.Point(128, 122)
        Me.EnderecoIP.Name = "EnderecoIP"
        Me.EnderecoIP.Size = New System.Drawing.Size(326, 22)
        Me.EnderecoIP.TabIndex = 3
        '
        'Porta
        '
        Me.Porta.Location = New System.Drawing.Point(369, 166)
        Me.Porta.Maximum = New Decimal(New Integer() {9999999, 0, 0, 0})
        Me.Porta.Name = "Porta"
        Me.Porta.Size = New System.Drawing.Size(85, 22)
        Me.Porta.TabIndex = 5
        Me.Porta.Value = New Decimal(New Integer() {3600, 0, 0, 0})
        '
        'Banco
        '
        Me.Banco.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Banco.Location = New System.Drawing.Point(128, 166)
        Me.Banco.Name = "Banco"
        Me.Banco.Size = New System.Drawing.Size(235, 22)
        Me.Banco.TabIndex = 4
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(34, 169)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(90, 14)
        Me.Label2.TabIndex = 26
        Me.Label2.Text = "Banco / Porta :"
        '
        'Usuario
        '
        Me.Usuario.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Usuario.Location = New System.Drawing.Point(128, 210)
        Me.Usuario.Name = "Usuario"
        Me.Usuario.Size = New System.Drawing.Size(326, 22)
        Me.Usuario.TabIndex = 6
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(70, 213)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(54, 14)
        Me.Label3.TabIndex = 28
        Me.Label3.Text = "Usuário :"
        '
        'Senha
        '
        Me.Senha.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Senha.Location = New System.Drawing.Point(128, 254)
        Me.Senha.Name = "Senha"
        Me.Senha.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.Senha.Size = New System.Drawing.Size(326, 22)
        Me.Senha.TabIndex = 7
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(75, 257)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(49, 14)
        Me.Label4.TabIndex = 30
        Me.Label4.Text = "Senha :"
        '
        'Token
        '
        Me.Token.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Token.Location = New System.Drawing.Point(128, 34)
        Me.Token.Name = "Token"
        Me.Token.Size = New System.Drawing.Size(326, 22)
        Me.Token.TabIndex = 0
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(31, 37)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(93, 14)
        Me.Label5.TabIndex = 32
        Me.Label5.Text = "Token API DV :"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(24, 81)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(101, 14)
        Me.Label6.TabIndex = 34
        Me.Label6.Text = "Aplicativo / Loja :"
        '
        'Aplicativo
        '
        Me.Aplicativo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.Aplicativo.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Aplicativo.FormattingEnabled = True
        Me.Aplicativo.Items.AddRange(New Object() {"Colibri", "Parse", "Torronex", "Superus", "Sysmo", "Telecon"})
        Me.Aplicativo.Location = New System.Drawing.Point(129, 78)
        Me.Aplicativo.Name = "Aplicativo"
        Me.Aplicativo.Size = New System.Drawing.Size(234, 22)
        Me.Aplicativo.Sorted = True
        Me.Aplicativo.TabIndex = 1
        '
        'CodLoja
        '
        Me.CodLoja.Location = New System.Drawing.Point(369, 79)
        Me.CodLoja.Maximum = New Decimal(New Integer() {9999999, 0, 0, 0})
        Me.CodLoja.Name = "CodLoja"
        Me.CodLoja.Size = New System.Drawing.Size(85, 22)
        Me.CodLoja.TabIndex = 2
        Me.CodLoja.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'EnviarStatus
        '
        Me.EnviarStatus.AutoSize = True
        Me.EnviarStatus.Location = New System.Drawing.Point(128, 296)
        Me.EnviarStatus.Name = "EnviarStatus"
        Me.EnviarStatus.Size = New System.Drawing.Size(173, 18)
        Me.EnviarStatus.TabIndex = 8
        Me.EnviarStatus.Text = "Enviar Status dos Produtos"
        Me.EnviarStatus.UseVisualStyleBackColor = True
        '
        'FormParametros
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 14.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(484, 461)
        Me.Controls.Add(Me.EnviarStatus)
        Me.Controls.Add(Me.CodLoja)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.Aplicativo)
        Me.Controls.Add(Me.Token)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Senha)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Usuario)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Banco)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Porta)
        Me.Controls.Add(Me.EnderecoIP)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.BtnCancelar)
        Me.Controls.Add(Me.BtnConfirmar)
        Me.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormParametros"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Parâmetros"
        CType(Me.Porta, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CodLoja, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents BtnCancelar As System.Windows.Forms.Button
    Friend WithEvents BtnConfirmar As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents EnderecoIP As System.Windows.Forms.TextBox
    Friend WithEvents Porta As System.Windows.Forms.NumericUpDown
    Friend WithEvents Banco As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Usuario As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Senha As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Token As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Aplicativo As System.Windows.Forms.ComboBox
    Friend WithEvents CodLoja As System.Windows.Forms.NumericUpDown
    Friend WithEvents EnviarStatus As System.Windows.Forms.CheckBox
End Class
