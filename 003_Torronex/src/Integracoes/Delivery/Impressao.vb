' Builds delivery-order receipts as a flat list of print rows and sends that list to the
' configured printer. Each GerarImpressao_ method reads one platform's order model, clears the
' shared objImpressao list and appends rows from top to bottom through AdicionarItem.
' AdicionarItem removes accents, fits the text to objConfig.Colunas and stores a row type (TXT,
' LIN or ESP), a left text, a right text and a comma-separated parameter string. Imprimir then
' walks that same list: it hands the list to a form or to the spooler, or it turns each row into
' calls on one of the fiscal-printer drivers. The expected order is SetarConfiguracoes (or the
' constructor defaults), then one GerarImpressao_ call, then Imprimir. Calling Imprimir again
' reprints the last list built.
Imports Torronex.FrameworkVB
Imports Torronex.Integracoes.Impressoras
Imports Torronex.Models.Delivery
Imports Torronex.Models.Delivery.VIPv2
Imports Torronex.Models.Delivery.VIPv3.Order
Imports Torronex.Models.Delivery.Rappi
Imports Torronex.Models.Delivery.Impressao
Imports Order_Root = Torronex.Models.Delivery.iFoodv3.Order.order_root

Namespace Integracoes.Delivery

    ''' <summary>
    ''' An instance holds one receipt at a time. Every generator clears objImpressao first, so
    ''' building a second order replaces the first one's rows before they are printed.
    ''' </summary>
    Public Class Impressao
        ''' <summary>
        ''' Printer and layout settings. AdicionarItem reads the column width from here, and
        ''' Imprimir reads the model, port, feed, font and printer name. SetarConfiguracoes replaces
        ''' the whole object.
        ''' </summary>
        Public objConfig As Configuracoes
        ''' <summary>
        ''' Rows of the receipt being built, in print order. The list instance itself is assigned to
        ''' FormImpressao's objImpressao and passed to Spooler.Imprimir.
        ''' </summary>
        Public objImpressao As New List(Of Models.Delivery.Impressao)


        ''' <summary>
        ''' The defaults give a 48-column layout with two feed lines. Modelo stays Nothing, so
        ''' Imprimir matches no case and prints nothing until SetarConfiguracoes supplies a model.
        ''' </summary>
        Public Sub New()
            objConfig = New Configuracoes With {.FontName = "Bitstream Vera Sans Mono", .Colunas = 48, .LinhasFeed = 2}
        End Sub

        ''' <summary>
        ''' Settings bag. Colunas also sets the width of the dash line for LIN rows and the line
        ''' width given to MontaLinha2 in the fiscal-printer paths.
        ''' </summary>
        Public Class Configuracoes
            Public Property Modelo As String
            Public Property Porta As String
            Public Property Impressora As String
            Public Property Colunas As Integer
            Public Property LinhasFeed As Integer
            Public Property FontSize As Integer
            Public Property FontName As String
            Public Property Aplicativo As String
        End Class

        ''' <summary>
        ''' Builds the receipt for a VIPv2 order: header, customer, delivery address or counter
        ''' pickup, items with variants, totals, payment, change, notes and the optional footer. An
        ''' AgruparComp above zero collapses variant items with the same name into one counted line.
        ''' Returns False only when pedido is Nothing; the list has already been cleared by then, so
        ''' that call leaves an empty receipt.
        ''' </summary>
        Public Function GerarImpressao_VPv2(ByVal pedido As Models.Delivery.VIPv2.Order, ByVal AgruparComp As Integer) As Boolean

            Dim NumItem As Integer = 0

            ' Clearing first makes each call start a fresh receipt instead of appending to the
            ' rows of the previous order.
            objImpressao.Clear()

            If Not IsNothing(pedido) Then
                'Imprimindo o topo
                '-----------------
                AdicionarItem("TXT", "Pedido " & pedido.code, "", "TC,FB,FS15")

                If Not IsNothing(pedido.Company) Then
                    AdicionarItem("TXT", pedido.Company.name, "", "TC,FS12")
                End If

                ' The creation time is printed as received from the model, with no date
                ' formatting.
                AdicionarItem("TXT", pedido.created_at, "", "TC")

                If Not IsNothing(pedido.discount) Then
                    ' The coupon code shows only when the discount object exists and its code is
                    ' not empty.
                    If pedido.discount.code <> "" Then
                        AdicionarItem("TXT", "#" & pedido.discount.code, "", "TC,FB,FS15")
                    End If
                End If

                If Not IsNothing(pedido.delivery_at) Then
                    ' Formats the time as day/month/two-digit year followed by 24-hour time.
                    Dim DataAgendada As String = Format$(pedido.delivery_at, "dd/MM/yy HH:mm")
                    AdicionarItem("TXT", "AGENDADO " & DataAgendada, "", "TC,FB")
                End If

                ' On the fiscal printers, ESP becomes a one-line paper advance and LIN becomes a
                ' row of dashes Colunas wide. Both rows carry empty texts.
                AdicionarItem("ESP")
                AdicionarItem("LIN")

                If Not IsNothing(pedido.Customer) Then
                    AdicionarItem("TXT", "DADOS DO CLIENTE", "", "FB")
                    AdicionarItem("LIN")

                    AdicionarItem("TXT", "NOME: " & pedido.Customer.name, "", "FB")
                    AdicionarItem("TXT", "FONE: " & pedido.Customer.phone, "", "")
                    AdicionarItem("ESP")
                    AdicionarItem("LIN")
                End If

                AdicionarItem("TXT", "DADOS DE ENTREGA", "", "FB")
                AdicionarItem("LIN")

                If Not IsNothing(pedido.shipping_address) Then

                    ' Trim drops the trailing space when number is empty, so a street alone prints
                    ' without it.
                    AdicionarItem("TXT", Trim(pedido.shipping_address.street & " " & pedido.shipping_address.number))

                    ' Complement and reference share one line. The line is skipped only when both
                    ' are empty.
                    If pedido.shipping_address.complement <> "" Or pedido.shipping_address.reference <> "" Then
                        AdicionarItem("TXT", Trim(pedido.shipping_address.complement & " " & pedido.shipping_address.reference))
                    End If

                    AdicionarItem("TXT", Trim(pedido.shipping_address.neighborhood & " - " & pedido.shipping_address.city & " - " & pedido.shipping_address.state))

                    If pedido.shipping_address.zip_code <> "" Then
                        AdicionarItem("TXT", Trim(pedido.shipping_address.zip_code))
                    End If

                Else

                    ' An order with no shipping address is printed as pickup at the counter.
                    AdicionarItem("TXT", "Retirada no Balcão")

                End If

                AdicionarItem("ESP")
                AdicionarItem("LIN")

                AdicionarItem("TXT", "ITENS DO PEDIDO", "", "FB")
                AdicionarItem("LIN")

                'Imprimindo os itens do pedido
                '-----------------------------
                For Each item In pedido.Items

                    ' The item total goes in the right-hand column. AdicionarItem keeps at most 10
                    ' characters of it and gives the name Colunas minus 10 characters; at 48
                    ' columns that is 38.
                    AdicionarItem("TXT", item.quantity & "x " & item.name, Format$(item.total, "#,##0.00"), "")

                    If item.ean <> "" Then
                        AdicionarItem("TXT", item.ean)
                    End If

                    If Not IsNothing(item.Variants) Then

                        For Each Variacao In item.Variants
                            ' Variant names are indented four spaces and tagged FCGray. Their
                            ' items are indented six spaces beneath them.
                            AdicionarItem("TXT", Microsoft.VisualBasic.Space(4) & Variacao.name, "", "FCGray")

                            If AgruparComp > 0 Then

                                ' Grouped mode prints how many entries share a name, not a sum of
                                ' quantities. Three entries named Bacon print as "3 Bacon".
                                For Each ComplementeAgrupado In Variacao.Variant_Items.GroupBy(Function(x) x.name)
                                    AdicionarItem("TXT", Space(6) & ComplementeAgrupado.Count.ToString & " " & ComplementeAgrupado.Key)
                                Next

                            Else

                                For Each ComplementeDetalhado In Variacao.Variant_Items
                                    AdicionarItem("TXT", Microsoft.VisualBasic.Space(6) & ComplementeDetalhado.name)
                                Next

                            End If

                        Next

                    End If

                    If item.description <> "" Then
                        AdicionarItem("TXT", Microsoft.VisualBasic.Space(3) & item.description, "", "FB")
                    End If

                    ' NumItem counts the items printed so far. The dash line is added only while
                    ' more items follow, so three items get separators after the first and second
                    ' only.
                    NumItem += 1
                    If NumItem < pedido.Items.Count Then
                        AdicionarItem("LIN")
                    End If

                Next

                AdicionarItem("ESP")
                AdicionarItem("LIN")

                AdicionarItem("TXT", "TOTAIS DO PEDIDO", "", "FB")

                AdicionarItem("LIN")
                ' Amounts use "#,##0.00": two decimals with thousands grouping. The separator
                ' characters come from the current culture.
                AdicionarItem("TXT", "SUBTOTAL", Format$(pedido.subtotal, "#,##0.00"), "")

                AdicionarItem("TXT", "TAXA ENTREGA", Format$(pedido.delivery_cost, "#,##0.00"), "")

                If Not IsNothing(pedido.discount) Then
                    ' The discount row appears only for a positive value.
                    If pedido.discount.value > 0 Then
                        AdicionarItem("TXT", "DESCONTO", Format$(pedido.discount.value, "#,##0.00"), "")
                    End If
                End If

                AdicionarItem("LIN")
                AdicionarItem("TXT", "TOTAL", Format$(pedido.total, "#,##0.00"), "FB")

                AdicionarItem("LIN")

                If Not IsNothing(pedido.Payment_Method) Then
                    ' LCase makes the "online" check case-insensitive. Any other value, including
                    ' an empty one, prints as in-person payment. Both branches show the full order
                    ' total beside the method name.
                    If LCase(pedido.Payment_Method.paid) = "online" Then
                        AdicionarItem("TXT", "PAGAMENTO ONLINE", "", "")
                        AdicionarItem("TXT", pedido.Payment_Method.name, Format$(pedido.total, "#,##0.00"), "")
                    Else
                        AdicionarItem("TXT", "PAGAMENTO PRESENCIAL", "", "")
                        AdicionarItem("TXT", pedido.Payment_Method.name, Format$(pedido.total, "#,##0.00"), "")
                    End If
                End If


                ' The change row comes from the order model's CalculaTroco and appears only when
                ' that value is above zero.
                If pedido.CalculaTroco > 0 Then
                    AdicionarItem("TXT", "TROCO", Format$(pedido.CalculaTroco, "#,##0.00"), "FB")

                End If

                AdicionarItem("ESP")

                'Inserindo Observação
                '--------------------
                If pedido.description <> "" Then
                    ' The notes block is framed by dash lines and followed by two blank advances.
                    AdicionarItem("LIN")
                    AdicionarItem("TXT", "OBSERVAÇÃO", "", "FB")
                    AdicionarItem("LIN")
                    AdicionarItem("TXT", pedido.description)
                    AdicionarItem("ESP")
                    AdicionarItem("ESP")
                End If

                ' Optional footer text, taken from the Aplicativo argument of SetarConfiguracoes
                ' and printed last.
                If objConfig.Aplicativo <> "" Then
                    AdicionarItem("TXT", objConfig.Aplicativo)
                End If

                Return True
            Else
                Return False
            End If

        End Function

        ''' <summary>
        ''' Builds the receipt for a VIPv3 order. The section order matches the VIPv2 builder, but
        ''' merchant, timing, option groups, per-method payments and change come from the VIPv3
        ''' model. Any non-zero AgruparComp turns on grouping of options by name. Returns False only
        ''' for a Nothing order, after the list has been cleared.
        ''' </summary>
        Public Function GerarImpressao_VPv3(ByVal pedido As Models.Delivery.VIPv3.Order.Order_Root, ByVal AgruparComp As Integer) As Boolean

            Dim NumItem As Integer = 0

            objImpressao.Clear()

            If Not IsNothing(pedido) Then
                'Imprimindo o topo
                '-----------------
                AdicionarItem("TXT", "Pedido " & pedido.displayId, "", "TC,FB,FS15")

                If Not IsNothing(pedido.merchant) Then
                    AdicionarItem("TXT", pedido.merchant.name, "", "TC,FS12")
                End If

                AdicionarItem("TXT", pedido.createdAt, "", "TC")

                ' Scheduled orders show a window: the start with date and time, the end with time
                ' only. Otherwise DELIVERY shows the estimated delivery time and TAKEOUT shows the
                ' pickup time. Any other type adds no timing line.
                If pedido.orderTiming = "SCHEDULED" Then
                    If Not IsNothing(pedido.schedule) Then
                        Dim DataAgendadaInicio As String = Format$(pedido.schedule.scheduledDateTimeStart, "dd/MM/yy HH:mm")
                        Dim DataAgendadaFim As String = Format$(pedido.schedule.scheduledDateTimeEnd, "HH:mm")
                        AdicionarItem("TXT", "AGENDADO " & DataAgendadaInicio & " - " & DataAgendadaFim, "", "TC,FB")
                    End If
                Else
                    If pedido.type = "DELIVERY" Then
                        AdicionarItem("TXT", "ENTREGA " & Format$(pedido.delivery.estimatedDeliveryDateTime, "dd/MM/yy HH:mm"), "", "TC")
                    ElseIf pedido.type = "TAKEOUT" Then
                        AdicionarItem("TXT", "RETIRADA " & Format$(pedido.takeout.takeoutDateTime, "dd/MM/yy HH:mm"), "", "TC")
                    End If
                End If

                AdicionarItem("ESP")
                AdicionarItem("LIN")

                If Not IsNothing(pedido.customer) Then
                    AdicionarItem("TXT", "DADOS DO CLIENTE", "", "FB")
                    AdicionarItem("LIN")

                    AdicionarItem("TXT", "NOME: " & pedido.customer.name, "", "FB")
                    AdicionarItem("TXT", "FONE: " & pedido.customer.phone.number, "", "")
                    AdicionarItem("ESP")
                    AdicionarItem("LIN")
                End If

                AdicionarItem("TXT", "DADOS DE ENTREGA", "", "FB")
                AdicionarItem("LIN")

                ' Unlike the VIPv2 builder, this one prints no zip code line.
                If Not IsNothing(pedido.delivery) Then

                    AdicionarItem("TXT", Trim(pedido.delivery.deliveryAddress.street & " " & pedido.delivery.deliveryAddress.number))

                    If pedido.delivery.deliveryAddress.complement <> "" Or pedido.delivery.deliveryAddress.reference <> "" Then
                        AdicionarItem("TXT", Trim(pedido.delivery.deliveryAddress.complement & " " & pedido.delivery.deliveryAddress.reference))
                    End If

                    AdicionarItem("TXT", Trim(pedido.delivery.deliveryAddress.district & " - " & pedido.delivery.deliveryAddress.city & " - " & pedido.delivery.deliveryAddress.state))

                Else

                    AdicionarItem("TXT", "Retirada no Balcão")

                End If

                AdicionarItem("ESP")
                AdicionarItem("LIN")

                AdicionarItem("TXT", "ITENS DO PEDIDO", "", "FB")
                AdicionarItem("LIN")

                'Imprimindo os itens do pedido
                '-----------------------------
                For Each item In pedido.items

                    AdicionarItem("TXT", item.quantity & "x " & item.name, Format$(item.totalPrice.value, "#,##0.00"), "")

                    ' optionGroups takes precedence. The flat options list is printed only when
                    ' optionGroups is Nothing.
                    If Not IsNothing(item.optionGroups) Then

                        For Each OpcionaisAgrupados In item.optionGroups

                            If AgruparComp Then

                                ' Grouping adds up the quantities of the entries with the same
                                ' name. Two "Bacon" entries of quantity 2 print "4x Bacon".
                                For Each OpcionalAgrupado In OpcionaisAgrupados.options.GroupBy(Function(x) x.name)
                                    AdicionarItem("TXT", Microsoft.VisualBasic.Space(6) & OpcionalAgrupado.Sum(Function(x) x.quantity).ToString & "x " & OpcionalAgrupado.Key)
                                Next

                            Else
                                For Each OpcionalDetalhado In OpcionaisAgrupados.options
                                    ' Detailed mode prints each option with its own quantity,
                                    ' indented four spaces instead of the six used for grouped
                                    ' lines.
                                    AdicionarItem("TXT", Microsoft.VisualBasic.Space(4) & OpcionalDetalhado.quantity & "x " & OpcionalDetalhado.name)
                                Next
                            End If

                        Next

                    ElseIf Not IsNothing(item.options) Then

                        For Each Opcional In item.options
                            AdicionarItem("TXT", Microsoft.VisualBasic.Space(4) & Opcional.quantity & "x " & Opcional.name)
                        Next

                    End If


                    If item.specialInstructions <> "" Then
                        AdicionarItem("TXT", Microsoft.VisualBasic.Space(3) & item.specialInstructions, "", "FB")
                    End If

                    NumItem += 1
                    If NumItem < pedido.items.Count Then
                        AdicionarItem("LIN")
                    End If

                Next

                AdicionarItem("ESP")
                AdicionarItem("LIN")

                AdicionarItem("TXT", "TOTAIS DO PEDIDO", "", "FB")

                AdicionarItem("LIN")
                ' The subtotal is the items price. The delivery fee comes from the order model's
                ' SomaEntrega, not from total.
                AdicionarItem("TXT", "SUBTOTAL", Format$(pedido.total.itemsPrice.value, "#,##0.00"), "")


                AdicionarItem("TXT", "TAXA ENTREGA", Format$(pedido.SomaEntrega, "#,##0.00"), "")

                ' The discount row appears only for a positive value.
                If pedido.total.discount.value > 0 Then
                    AdicionarItem("TXT", "DESCONTO", Format$(pedido.total.discount.value, "#,##0.00"), "")
                End If

                AdicionarItem("LIN")
                AdicionarItem("TXT", "TOTAL", Format$(pedido.total.orderAmount.value, "#,##0.00"), "FB")

                AdicionarItem("LIN")

                'Totais de pagamento
                '---------------------------------------
                If Not IsNothing(pedido.payments) Then
                    ' Each payment method gets its own row with its own value, so a split payment
                    ' prints as several lines.
                    For Each Pagamento In pedido.payments.methods

                        'Bandeira depois do tipo
                        '---------------------------
                        Dim Bandeira As String = ""
                        ' The brand takes precedence. Without it, the first six characters of
                        ' methodInfo, trimmed, are used; for example, "Credit card" gives " Credit
                        ' ". Either one is padded with a space on both sides so it sits between
                        ' the translated type and the status tag.
                        If Not String.IsNullOrEmpty(Pagamento.brand) Then
                            Bandeira = Microsoft.VisualBasic.Space(1) & Pagamento.brand & Microsoft.VisualBasic.Space(1)
                        ElseIf Not String.IsNullOrEmpty(Pagamento.methodInfo) Then
                            Bandeira = Microsoft.VisualBasic.Space(1) & Microsoft.VisualBasic.Trim(Microsoft.VisualBasic.Left(Pagamento.methodInfo, 6)) & Microsoft.VisualBasic.Space(1)
                        End If

                        ' PREPAID is tagged as paid online. Every other type is tagged as still to
                        ' be paid.
                        If Pagamento.type = "PREPAID" Then
                            AdicionarItem("TXT", Pagamento.Translate & Bandeira & "(PAGO ONLINE)", Format$(Pagamento.value, "#,##0.00"), "")
                        Else
                            AdicionarItem("TXT", Pagamento.Translate & Bandeira & "(FALTA PAGAR)", Format$(Pagamento.value, "#,##0.00"), "")

                        End If
                    Next

                End If

                'Troco
                '---------------------------------------
                If pedido.SomaTroco > 0 Then
                    ' TROCO PARA shows SomaTroco and TROCO LEVAR shows CalculaTroco. Both rows
                    ' appear only when SomaTroco is above zero.
                    AdicionarItem("TXT", "TROCO PARA", Format$(pedido.SomaTroco, "#,##0.00"), "")
                    AdicionarItem("TXT", "TROCO LEVAR", Format$(pedido.CalculaTroco, "#,##0.00"), "")
                End If

                AdicionarItem("ESP")

                'Inserindo Observação
                '--------------------
                If pedido.extraInfo <> "" Then
                    AdicionarItem("LIN")
                    ' Extra info is printed bold, with a *** prefix, after a dash line.
                    AdicionarItem("TXT", "***" & pedido.extraInfo, "", "FB")
                    AdicionarItem("ESP")
                End If

                If objConfig.Aplicativo <> "" Then
                    AdicionarItem("TXT", objConfig.Aplicativo)
                End If

                Return True
            Else
                Return False
            End If

        End Function


        ''' <summary>
        ''' Builds the receipt for a Much order. There is no grouping switch and no discount row.
        ''' Returns False only for a Nothing order, after the list has been cleared.
        ''' </summary>
        Public Function GerarImpressao_DM(ByVal pedido As Models.Delivery.Much.orderdm) As Boolean

            Dim NumItem As Integer = 0

            objImpressao.Clear()

            If Not IsNothing(pedido) Then
                'Imprimindo o topo
                '-----------------
                AdicionarItem("TXT", "Pedido " & pedido.code, "", "TC,FB,FS15")
                ' created_at is passed through ConverterUTCToLocal before printing. The other
                ' builders print the creation time as received.
                AdicionarItem("TXT", AppGlobals.objFuncoes.ConverterUTCToLocal(pedido.created_at), "", "TC")

                If Not IsNothing(pedido.payment) Then
                    ' The coupon code shows only when payment exists and the code is not empty.
                    If pedido.payment.coupon.code <> "" Then
                        AdicionarItem("TXT", "#" & pedido.payment.coupon.code, "", "TC,FB,FS15")
                    End If
                End If

                AdicionarItem("ESP")
                AdicionarItem("LIN")


                If Not IsNothing(pedido.consumer) Then
                    AdicionarItem("TXT", "DADOS DO CLIENTE", "", "FB")
                    AdicionarItem("LIN")

                    AdicionarItem("TXT", "NOME: " & pedido.consumer.name, "", "FB")
                    AdicionarItem("TXT", "FONE: " & pedido.consumer.phone, "", "")
                    AdicionarItem("ESP")
                    AdicionarItem("LIN")
                End If

                AdicionarItem("TXT", "DADOS DE ENTREGA", "", "FB")
                AdicionarItem("LIN")

                If Not IsNothing(pedido.delivery_form) Then

                    AdicionarItem("TXT", Trim(pedido.delivery_form.address.street & " " & pedido.delivery_form.address.number))

                    If pedido.delivery_form.address.complement <> "" Or pedido.delivery_form.address.reference <> "" Then
                        AdicionarItem("TXT", Trim(pedido.delivery_form.address.complement & " " & pedido.delivery_form.address.reference))
                    End If

                    AdicionarItem("TXT", Trim(pedido.delivery_form.address.district & " - " & pedido.delivery_form.address.city & " - " & pedido.delivery_form.address.state))

                Else

                    AdicionarItem("TXT", "Retirada no Balcão")

                End If

                AdicionarItem("ESP")
                AdicionarItem("LIN")

                AdicionarItem("TXT", "ITENS DO PEDIDO", "", "FB")
                AdicionarItem("LIN")

                'Imprimindo os itens do pedido
                '-----------------------------
                For Each item In pedido.products

                    AdicionarItem("TXT", item.quantity & "x " & item.name, Format$(item.total_price, "#,##0.00"), "")

                    If Not IsNothing(item.groups) Then

                        ' Items have three levels. Each group name prints with the FCGray tag,
                        ' followed by the items of all its subgroups at six spaces. The subgroup
                        ' names themselves are not printed.
                        For Each Grupo In item.groups
                            AdicionarItem("TXT", Microsoft.VisualBasic.Space(4) & Grupo.name, "", "FCGray")

                            For Each SubGrupo In Grupo.subgroups
                                For Each Complemento In SubGrupo.items
                                    AdicionarItem("TXT", Microsoft.VisualBasic.Space(6) & Complemento.name)
                                Next
                            Next
                        Next

                    End If

                    If item.comment <> "" Then
                        AdicionarItem("TXT", Microsoft.VisualBasic.Space(3) & item.comment, "", "FB")
                    End If

                    NumItem += 1
                    If NumItem < pedido.products.Count Then
                        AdicionarItem("LIN")
                    End If

                Next

                AdicionarItem("ESP")
                AdicionarItem("LIN")

                AdicionarItem("TXT", "TOTAIS DO PEDIDO", "", "FB")

                AdicionarItem("LIN")
                ' Subtotal, fee, total and payment method all depend on payment. Without it, the
                ' totals section holds only its heading and dash line.
                If Not IsNothing(pedido.payment) Then
                    AdicionarItem("TXT", "SUBTOTAL", Format$(pedido.payment.subtotal, "#,##0.00"), "")
                    AdicionarItem("TXT", "TAXA ENTREGA", Format$(pedido.payment.delivery, "#,##0.00"), "")
                    AdicionarItem("LIN")
                    AdicionarItem("TXT", "TOTAL", Format$(pedido.payment.total, "#,##0.00"), "FB")
                    AdicionarItem("LIN")

                    'Totais de pagamento
                    '---------------------------------------
                    If Not IsNothing(pedido.payment.payment_form) Then
                        ' The method name goes on the left and payment.total on the right.
                        ' AdicionarItem keeps the first 10 characters of the total's string form.
                        AdicionarItem("TXT", pedido.payment.payment_form.method, pedido.payment.total)
                    End If
                End If


                'Troco
                '---------------------------------------
                If pedido.CalculaTroco > 0 Then
                    ' The change comes from the order model's CalculaTroco and prints bold.
                    AdicionarItem("TXT", "TROCO", Format$(pedido.CalculaTroco, "#,##0.00"), "FB")
                End If

                AdicionarItem("ESP")

                If objConfig.Aplicativo <> "" Then
                    AdicionarItem("TXT", objConfig.Aplicativo)
                End If

                Return True
            Else
                Return False
            End If

        End Function

        ''' <summary>
        ''' Builds the receipt for an iFood v3 order, adding the customer localizer, the document
        ''' number and sponsored discount benefits. Options print only as a flat list with
        ''' quantities; there is no grouping switch. Returns False only for a Nothing order, after
        ''' the list has been cleared.
        ''' </summary>
        Public Function GerarImpressao_IF(ByVal pedido As Models.Delivery.iFoodv3.Order.order_root) As Boolean

            Dim NumItem As Integer = 0

            objImpressao.Clear()

            If Not IsNothing(pedido) Then
                'Imprimindo o topo
                '-----------------
                AdicionarItem("TXT", $"Pedido {pedido.displayId}", "", "TC,FB,FS15")
                ' The localizer line needs customer to be present. It uses the same large bold
                ' style as the order number above it.
                If Not IsNothing(pedido.customer) Then AdicionarItem("TXT", $"Localizador {pedido.customer.phone.localizer}", "", "TC,FB,FS15")
                AdicionarItem("TXT", pedido.createdAt, "", "TC")

                If pedido.orderTiming = "SCHEDULED" Then
                    ' Only the end of the delivery window is shown, with date and time.
                    Dim DataAgendadaFim As String = Format$(pedido.schedule.deliveryDateTimeEnd, "dd/MM/yy HH:mm")
                    AdicionarItem("TXT", $"AGENDADO {DataAgendadaFim}", "", "TC,FB")
                End If

                AdicionarItem("ESP")
                AdicionarItem("LIN")

                If Not IsNothing(pedido.customer) Then
                    AdicionarItem("TXT", "DADOS DO CLIENTE", "", "FB")
                    AdicionarItem("LIN")

                    AdicionarItem("TXT", $"NOME: {pedido.customer.name}", "", "FB")
                    AdicionarItem("TXT", $"FONE: {pedido.customer.phone.number}", "", "")

                    If pedido.customer.documentNumber <> "" Then
                        ' The document number follows the CPF/CNPJ label directly, with no
                        ' separator.
                        AdicionarItem("TXT", $"CPF/CNPJ{pedido.customer.documentNumber}", "", "")
                    End If


                    AdicionarItem("ESP")
                    AdicionarItem("LIN")
                End If

                AdicionarItem("TXT", "DADOS DE ENTREGA", "", "FB")
                AdicionarItem("LIN")

                If Not IsNothing(pedido.delivery) Then
                    AdicionarItem("TXT", Trim($"{pedido.delivery.deliveryAddress.streetName} {pedido.delivery.deliveryAddress.streetNumber}"))

                    If pedido.delivery.deliveryAddress.complement <> "" Or pedido.delivery.deliveryAddress.reference <> "" Then
                        AdicionarItem("TXT", Trim($"{pedido.delivery.deliveryAddress.complement} {pedido.delivery.deliveryAddress.reference}"))
                    End If

                    AdicionarItem("TXT", Trim($"{pedido.delivery.deliveryAddress.neighborhood} - {pedido.delivery.deliveryAddress.city} - {pedido.delivery.deliveryAddress.state}"))
                Else
                    AdicionarItem("TXT", "Retirada no Balcão")
                End If

                AdicionarItem("ESP")
                AdicionarItem("LIN")

                AdicionarItem("TXT", "ITENS DO PEDIDO", "", "FB")
                AdicionarItem("LIN")

                'Imprimindo os itens do pedido
                '-----------------------------
                For Each item In pedido.items

                    ' totalPrice is formatted directly here, whereas the VIPv3 model wraps its
                    ' prices in a value field.
                    AdicionarItem("TXT", $"{item.quantity}x {item.name}", Format$(item.totalPrice, "#,##0.00"), "")

                    If Not IsNothing(item.options) Then
                        For Each Opcional In item.options
                            AdicionarItem("TXT", $"{Microsoft.VisualBasic.Space(4)}{Opcional.quantity}x {Opcional.name}")
                        Next
                    End If

                    If item.observations <> "" Then
                        AdicionarItem("TXT", $"{Microsoft.VisualBasic.Space(3)}{item.observations}", "", "FB")
                    End If

                    NumItem += 1
                    If NumItem < pedido.items.Count Then
                        AdicionarItem("LIN")
                    End If

                Next

                AdicionarItem("ESP")
                AdicionarItem("LIN")

                AdicionarItem("TXT", "TOTAIS DO PEDIDO", "", "FB")

                AdicionarItem("LIN")
                AdicionarItem("TXT", "SUBTOTAL", Format$(pedido.total.subTotal, "#,##0.00"), "")

                AdicionarItem("TXT", "TAXA ENTREGA", Format$(pedido.total.deliveryFee, "#,##0.00"), "")

                AdicionarItem("LIN")
                AdicionarItem("TXT", "TOTAL", Format$(pedido.total.orderAmount, "#,##0.00"), "FB")
                AdicionarItem("LIN")

                'Totais de pagamento
                '---------------------------------------
                If Not IsNothing(pedido.payments) Then
                    For Each Pagamento In pedido.payments.methods

                        ' Null-conditional access turns a missing payment, card or brand into an
                        ' empty interpolation, so Bandeira then holds just the leading space.
                        Dim Bandeira As String = $"{Microsoft.VisualBasic.Space(1)}{Pagamento?.card?.brand}"
                        If Bandeira = "" Then
                            Bandeira += Microsoft.VisualBasic.Space(1)
                        End If

                        ' PREPAID is tagged as paid online. Every other type is tagged as still to
                        ' be paid.
                        If Pagamento.type = "PREPAID" Then
                            AdicionarItem("TXT", $"{Pagamento.method}{Bandeira}(PAGO ONLINE)", Format$(Pagamento.value, "#,##0.00"), "")
                        Else
                            AdicionarItem("TXT", $"{Pagamento.method}{Bandeira}(FALTA PAGAR)", Format$(Pagamento.value, "#,##0.00"), "")

                        End If
                    Next

                End If

                'Troco
                '---------------------------------------
                If pedido.SomaTroco > 0 Then
                    AdicionarItem("TXT", "TROCO PARA", Format$(pedido.SomaTroco, "#,##0.00"), "")
                    AdicionarItem("TXT", "TROCO LEVAR", Format$(pedido.CalculaTroco, "#,##0.00"), "")
                End If


                ' The CUPONS DE DESCONTO heading is printed once per benefit. Each heading is
                ' followed by that benefit's sponsorship entries as name and value rows.
                If Not IsNothing(pedido.benefits) Then
                    For Each benefit In pedido.benefits
                        AdicionarItem("TXT", $"CUPONS DE DESCONTO", "", "FB")

                        For Each items In benefit.sponsorshipValues
                            AdicionarItem("TXT", items.name, Format$(items.value, "#,##0.00"), "")

                        Next
                    Next
                End If
                'Inserindo Observação

                If pedido.extraInfo <> "" Then
                    ' Extra info is printed bold right after the coupon section, before the
                    ' closing blank line.
                    AdicionarItem("TXT", pedido.extraInfo, "", "FB")

                End If


                AdicionarItem("ESP")
                ' When extraInfo is set, it is printed again with a *** prefix and dash lines
                ' above and below.
                If pedido.extraInfo <> "" Then
                    AdicionarItem("LIN")

                    AdicionarItem("TXT", $"***{pedido.extraInfo}", "", "FB")
                    AdicionarItem("LIN")

                End If

                If objConfig.Aplicativo <> "" Then
                    AdicionarItem("TXT", objConfig.Aplicativo)
                End If

                Return True
            Else
                Return False
            End If

        End Function


        ''' <summary>
        ''' Builds the receipt for a Rappi order. Everything is read under order_detail, and the
        ''' customer name, phone and document come from the Get_ members of the order root. Returns
        ''' False only for a Nothing order, after the list has been cleared.
        ''' </summary>
        Public Function GerarImpressao_RP(ByVal pedido As Models.Delivery.Rappi.Order_Root) As Boolean

            Dim NumItem As Integer = 0

            objImpressao.Clear()

            If Not IsNothing(pedido) Then
                'Imprimindo o topo
                '-----------------
                AdicionarItem("TXT", "Pedido " & pedido.order_detail.order_id, "", "TC,FB,FS15")

                AdicionarItem("TXT", pedido.order_detail.created_at, "", "TC")

                AdicionarItem("ESP")
                AdicionarItem("LIN")

                If Not IsNothing(pedido.customer) Then
                    AdicionarItem("TXT", "DADOS DO CLIENTE", "", "FB")
                    AdicionarItem("LIN")

                    ' Get_Nome, Get_Telefone and Get_Documento supply these fields. The whole
                    ' block still depends on customer being present.
                    AdicionarItem("TXT", "NOME: " & pedido.Get_Nome, "", "FB")

                    AdicionarItem("TXT", "FONE: " & pedido.Get_Telefone, "", "")

                    If pedido.Get_Documento <> "" Then
                        AdicionarItem("TXT", "CPF/CNPJ" & pedido.Get_Documento)
                    End If

                    AdicionarItem("ESP")
                    AdicionarItem("LIN")
                End If

                AdicionarItem("TXT", "DADOS DE ENTREGA", "", "FB")
                AdicionarItem("LIN")

                ' The address has only street, number, complement, neighborhood and city. No
                ' reference, state or zip code is printed.
                If Not IsNothing(pedido.order_detail.delivery_information) Then

                    AdicionarItem("TXT", Trim(pedido.order_detail.delivery_information.street_name & " " & pedido.order_detail.delivery_information.street_number))

                    If pedido.order_detail.delivery_information.complement <> "" Then
                        AdicionarItem("TXT", Trim(pedido.order_detail.delivery_information.complement))
                    End If

                    AdicionarItem("TXT", Trim(pedido.order_detail.delivery_information.neighborhood & " - " & pedido.order_detail.delivery_information.city))

                Else

                    AdicionarItem("TXT", "Retirada no Balcão")

                End If

                AdicionarItem("ESP")
                AdicionarItem("LIN")

                AdicionarItem("TXT", "ITENS DO PEDIDO", "", "FB")
                AdicionarItem("LIN")

                'Imprimindo os itens do pedido
                '-----------------------------
                For Each item In pedido.order_detail.items

                    ' The line value is unit_price_with_discount times quantity; 2 at 12.50 prints
                    ' 25.00.
                    AdicionarItem("TXT", item.quantity & "x " & item.name, Format$(item.unit_price_with_discount * item.quantity, "#,##0.00"), "")

                    If Not IsNothing(item.subitems) Then

                        ' Subitems print with their own quantity, four spaces in.
                        For Each SubItem In item.subitems
                            AdicionarItem("TXT", Microsoft.VisualBasic.Space(4) & SubItem.quantity & "x " & SubItem.name)
                        Next

                    End If

                    If item.comments <> "" Then
                        AdicionarItem("TXT", Microsoft.VisualBasic.Space(3) & item.comments, "", "FB")
                    End If

                    NumItem += 1
                    If NumItem < pedido.order_detail.items.Count Then
                        AdicionarItem("LIN")
                    End If

                Next

                AdicionarItem("ESP")
                AdicionarItem("LIN")

                AdicionarItem("TXT", "TOTAIS DO PEDIDO", "", "FB")
                AdicionarItem("LIN")

                ' SUBTOTAL is total_products_without_discount minus charges.shipping. With 60.00
                ' and 8.00 it prints 52.00.
                AdicionarItem("TXT", "SUBTOTAL", Format$(pedido.order_detail.totals.total_products_without_discount - pedido.order_detail.totals.charges.shipping, "#,##0.00"), "")
                AdicionarItem("TXT", "TAXA ENTREGA", Format$(pedido.order_detail.totals.charges.shipping, "#,##0.00"), "")

                AdicionarItem("LIN")
                AdicionarItem("TXT", "TOTAL", Format$(pedido.order_detail.totals.total_order, "#,##0.00"), "FB")
                ' The payment method prints uppercased as its own bold line below the total.
                AdicionarItem("TXT", UCase(pedido.order_detail.payment_method), "", "FB")
                AdicionarItem("LIN")

                ' The change comes from Calc_Change on totals and prints only when it is above
                ' zero.
                If pedido.order_detail.totals.Calc_Change > 0 Then
                    AdicionarItem("TXT", "TROCO", Format$(pedido.order_detail.totals.Calc_Change, "#,##0.00"), "")

                End If

                AdicionarItem("ESP")

                If objConfig.Aplicativo <> "" Then
                    AdicionarItem("TXT", objConfig.Aplicativo)
                End If

                Return True
            Else
                Return False
            End If

        End Function

        ''' <summary>
        ''' Appends one or more rows for a single logical line, wrapping long text so that no row's
        ''' left text exceeds the width it is given. Tipo and ArrayParam are copied unchanged onto
        ''' every row produced. Texto2, when present, is a right-hand value of at most 10
        ''' characters.
        ''' </summary>
        Public Sub AdicionarItem(ByVal Tipo As String, Optional ByVal Texto1 As String = "", Optional ByVal Texto2 As String = "", Optional ByVal ArrayParam As String = "")

            ' Accents are removed before any length is measured, so the widths apply to the
            ' converted text.
            Texto1 = AppGlobals.objFuncoes.RetiraAcentos(Texto1)
            Texto2 = AppGlobals.objFuncoes.RetiraAcentos(Texto2)

            ' A zero or negative width is replaced by 50 in the shared config. It stays 50 for
            ' later rows and for Imprimir's dash lines and MontaLinha2 calls.
            If objConfig.Colunas <= 0 Then
                objConfig.Colunas = 50
            End If

            Dim t1, t2, NovoTexto As String

            ' The right column is used only when Texto2 has non-blank content; whitespace alone
            ' counts as no value.
            If Trim(Texto2) <> "" Then

                ' The right column is fixed at 10 characters, so longer values lose their tail.
                t2 = Left(Texto2, 10)

                ' On the first row, the left text gets Colunas minus 10 characters. At 48 columns,
                ' a 50-character name prints 38 characters beside the value, and the other 12 go
                ' to the following rows.
                If Len(Texto1) > objConfig.Colunas - 10 Then

                    t1 = Left(Texto1, objConfig.Colunas - 10)

                    ' Mid starts at position Colunas minus 9 (1-based), right after the characters
                    ' Left took. That remainder is wrapped at the full width and the result is
                    ' split on vbCrLf below.
                    NovoTexto = AppGlobals.objFuncoes.QuebrarTexto(Mid(Texto1, objConfig.Colunas - 10 + 1), objConfig.Colunas, 0)

                    ' Line feeds are removed from the first row's text. The continuation rows are
                    ' added exactly as the split produces them.
                    objImpressao.Add(New Models.Delivery.Impressao With {.Tipo = Tipo, .Texto1 = Replace(t1, Chr(10), ""), .Texto2 = t2, .Parametros = ArrayParam})

                    'Adicionando o resto do texto caso haja
                    '--------------------------------------
                    For Each arrLinha In Split(NovoTexto, vbCrLf)
                        ' Continuation rows have an empty Texto2, so the value appears only once,
                        ' on the first row.
                        objImpressao.Add(New Models.Delivery.Impressao With {.Tipo = Tipo, .Texto1 = arrLinha, .Texto2 = "", .Parametros = ArrayParam})
                    Next

                Else
                    objImpressao.Add(New Models.Delivery.Impressao With {.Tipo = Tipo, .Texto1 = Texto1, .Texto2 = Left(Texto2, 10), .Parametros = ArrayParam})
                End If

            Else
                ' Without a value, the full width is available. Text no longer than Colunas stays
                ' a single row; this is also how LIN and ESP rows with empty text are stored.
                If Len(Texto1) > objConfig.Colunas Then
                    NovoTexto = AppGlobals.objFuncoes.QuebrarTexto(Texto1, objConfig.Colunas, 0)
                    'Adicionando o texto quebrado
                    '----------------------------
                    For Each arrLinha In Split(NovoTexto, vbCrLf)
                        ' Stray line feeds are removed from each wrapped piece.
                        objImpressao.Add(New Models.Delivery.Impressao With {.Tipo = Tipo, .Texto1 = Replace(arrLinha, Chr(10), ""), .Texto2 = "", .Parametros = ArrayParam})
                    Next
                Else
                    objImpressao.Add(New Models.Delivery.Impressao With {.Tipo = Tipo, .Texto1 = Texto1, .Texto2 = "", .Parametros = ArrayParam})
                End If
            End If

        End Sub

        ''' <summary>
        ''' Replaces the whole settings object, so anything not passed falls back to this method's
        ''' own defaults: 2 feed lines, font size 8, and empty printer and footer text. FontName is
        ''' set only when it is not empty; because the object is new, an empty argument leaves
        ''' FontName as Nothing rather than the constructor's font. Colunas is stored as given, and
        ''' AdicionarItem later turns a non-positive value into 50.
        ''' </summary>
        Public Sub SetarConfiguracoes(ByVal Modelo As String, ByVal Porta As String, ByVal Colunas As Integer, Optional ByVal Impressora As String = "", Optional ByVal LinhasFeed As Integer = 2, Optional ByVal FontSize As Integer = 8, Optional ByVal FontName As String = "", Optional ByVal Aplicativo As String = "")
            objConfig = New Configuracoes With {.Modelo = Modelo, .Porta = Porta, .Colunas = Colunas, .Impressora = Impressora, .LinhasFeed = LinhasFeed, .FontSize = FontSize, .Aplicativo = Aplicativo}
            If FontName <> "" Then
                objConfig.FontName = FontName
            End If
        End Sub

        ''' <summary>
        ''' Prints the current objImpressao according to objConfig.Modelo. An unknown or unset model
        ''' matches no case and prints nothing. NumVias is passed only to the form path. Any
        ''' exception from the chosen path is logged through GravarLogEx instead of reaching the
        ''' caller.
        ''' </summary>
        Public Sub Imprimir(Optional ByVal NumVias As Integer = 1)

            Dim NF_Epson As EpsonNF
            Dim NF_Bema As BematechNF
            Dim NF_Daruma As DarumaNF
            Dim NF_Elgin As ElginNF

            Try

                Select Case objConfig.Modelo

                    ' Generica shows FormImpressao modally with the list and the layout settings,
                    ' so this call returns only when the form closes.
                    Case "Generica"

                        Dim frmImpressao As FormImpressao
                        frmImpressao = New FormImpressao

                        With frmImpressao
                            .Colunas = objConfig.Colunas
                            .LinhasFeed = objConfig.LinhasFeed
                            .NomeImpressora = objConfig.Impressora
                            .objImpressao = objImpressao
                            .FontName = objConfig.FontName
                            .FontSize = objConfig.FontSize
                            .NumVias = NumVias
                            .ShowDialog()
                        End With

                    Case "Spooler"

                        ' Spooler receives the list, printer name, column count and feed lines;
                        ' font settings and copy count are not passed.
                        Dim Imp = New Spooler()

                        Imp.Imprimir(objImpressao, objConfig.Impressora, objConfig.Colunas, objConfig.LinhasFeed)

                    Case "NF-Epson"


                        NF_Epson = New EpsonNF

                        ' Rows are sent only when the port opens with result 1. Otherwise nothing
                        ' is printed and the caller gets no error.
                        If NF_Epson.Epson_IniciaPorta(objConfig.Porta) = 1 Then

                            For Each itemCupom In objImpressao

                                ' Only TXT, LIN and ESP rows are handled; rows of any other type
                                ' are skipped. Bold is the only parameter read, found by searching
                                ' Parametros for FB anywhere in the string.
                                If itemCupom.Tipo = "TXT" Then
                                    If itemCupom.Texto2 <> "" Then
                                        ' When there is a right-hand value, MontaLinha2 combines
                                        ' both texts into one line built for Colunas columns.
                                        NF_Epson.Epson_ImprimirTexto(AppGlobals.objFuncoes.MontaLinha2(objConfig.Colunas, itemCupom.Texto1, itemCupom.Texto2), IIf(InStr(itemCupom.Parametros, "FB") <> 0, True, False))
                                    Else
                                        NF_Epson.Epson_ImprimirTexto(itemCupom.Texto1, IIf(InStr(itemCupom.Parametros, "FB") <> 0, True, False))
                                    End If
                                ElseIf itemCupom.Tipo = "LIN" Then
                                    ' The separator is a run of dashes exactly Colunas long.
                                    NF_Epson.Epson_ImprimirTexto(AppGlobals.objFuncoes.RepeatStr("-", objConfig.Colunas), False)
                                ElseIf itemCupom.Tipo = "ESP" Then
                                    NF_Epson.Epson_AvancarLinhas(1)
                                End If

                            Next

                            ' After the rows, LinhasFeed extra lines are advanced, then the paper
                            ' is cut and the port closed. This branch calls the cut with 0, while
                            ' the other drivers use 1.
                            NF_Epson.Epson_AvancarLinhas(objConfig.LinhasFeed)
                            NF_Epson.Epson_CortarPapel(0)
                            NF_Epson.Epson_FechaPorta()

                        End If

                    Case "NF-Bematech"

                        NF_Bema = New BematechNF

                        ' The Bematech open call also receives Modelo, which in this branch is
                        ' always NF-Bematech.
                        If NF_Bema.Bematech_IniciaPorta(objConfig.Modelo, objConfig.Porta) = 1 Then


                            For Each itemCupom In objImpressao

                                If itemCupom.Tipo = "TXT" Then
                                    If itemCupom.Texto2 <> "" Then
                                        NF_Bema.Bematech_ImprimirTexto(AppGlobals.objFuncoes.MontaLinha2(objConfig.Colunas, itemCupom.Texto1, itemCupom.Texto2), IIf(InStr(itemCupom.Parametros, "FB") <> 0, True, False))
                                    Else
                                        NF_Bema.Bematech_ImprimirTexto(itemCupom.Texto1, IIf(InStr(itemCupom.Parametros, "FB") <> 0, True, False))
                                    End If
                                ElseIf itemCupom.Tipo = "LIN" Then
                                    NF_Bema.Bematech_ImprimirTexto(AppGlobals.objFuncoes.RepeatStr("-", objConfig.Colunas), False)
                                ElseIf itemCupom.Tipo = "ESP" Then
                                    NF_Bema.Bematech_AvancarLinhas(1)
                                End If

                            Next

                            NF_Bema.Bematech_AvancarLinhas(objConfig.LinhasFeed)
                            NF_Bema.Bematech_CortarPapel(1)
                            NF_Bema.Bematech_FechaPorta()

                        End If

                    Case "NF-Daruma"

                        NF_Daruma = New DarumaNF

                        ' Same row mapping, feed, cut and close sequence as the Epson branch,
                        ' through the Daruma driver, and likewise only after the port opens with
                        ' result 1.
                        If NF_Daruma.Daruma_IniciaPorta(objConfig.Porta) = 1 Then


                            For Each itemCupom In objImpressao

                                If itemCupom.Tipo = "TXT" Then
                                    If itemCupom.Texto2 <> "" Then
                                        NF_Daruma.Daruma_ImprimirTexto(AppGlobals.objFuncoes.MontaLinha2(objConfig.Colunas, itemCupom.Texto1, itemCupom.Texto2), IIf(InStr(itemCupom.Parametros, "FB") <> 0, True, False))
                                    Else
                                        NF_Daruma.Daruma_ImprimirTexto(itemCupom.Texto1, IIf(InStr(itemCupom.Parametros, "FB") <> 0, True, False))
                                    End If
                                ElseIf itemCupom.Tipo = "LIN" Then
                                    NF_Daruma.Daruma_ImprimirTexto(AppGlobals.objFuncoes.RepeatStr("-", objConfig.Colunas), False)
                                ElseIf itemCupom.Tipo = "ESP" Then
                                    NF_Daruma.Daruma_AvancarLinhas(1)
                                End If

                            Next

                            NF_Daruma.Daruma_AvancarLinhas(objConfig.LinhasFeed)
                            NF_Daruma.Daruma_CortarPapel(1)
                            NF_Daruma.Daruma_FechaPorta()

                        End If
                    Case "NF-Elgin"
                        NF_Elgin = New ElginNF
                        ' The Elgin port is opened without checking a result, so the rows below
                        ' are always sent.
                        NF_Elgin.AbrirPorta(objConfig.Modelo, objConfig.Porta)

                        For Each itemCupom In objImpressao

                            If itemCupom.Tipo = "TXT" Then
                                If itemCupom.Texto2 <> "" Then
                                    NF_Elgin.Elgin_ImprimirTexto(AppGlobals.objFuncoes.MontaLinha2(objConfig.Colunas, itemCupom.Texto1, itemCupom.Texto2), IIf(InStr(itemCupom.Parametros, "FB") <> 0, True, False))
                                Else
                                    NF_Elgin.Elgin_ImprimirTexto(itemCupom.Texto1, IIf(InStr(itemCupom.Parametros, "FB") <> 0, True, False))
                                End If
                            ElseIf itemCupom.Tipo = "LIN" Then
                                NF_Elgin.Elgin_ImprimirTexto(AppGlobals.objFuncoes.RepeatStr("-", objConfig.Colunas), False)
                            ElseIf itemCupom.Tipo = "ESP" Then
                                NF_Elgin.Elgin_AvancarLinhas(1)
                            End If

                        Next

                        ' Same closing sequence as the other drivers: LinhasFeed lines, a cut with
                        ' 1, then the port is closed.
                        NF_Elgin.Elgin_AvancarLinhas(objConfig.LinhasFeed)
                        NF_Elgin.Elgin_CortarPapel(1)
                        NF_Elgin.Elgin_FecharPorta()
                End Select

            Catch ex As Exception
                ' The exception is logged under the module name Impressao and the method name
                ' Imprimir, with True as the last argument.
                AppGlobals.objFuncoes.GravarLogEx("Impressao", "Imprimir", ex, True)
            End Try

        End Sub

    End Class

End Namespace
