' Runs a self-service weighing screen that charges each stable weight to a ticket. On load it
' reads settings and globals, finds the by-weight and flat-price products for the current weekday
' and time window, and resolves the ticket product names; any failure there ends the program. It
' then starts the scale, which BalancaTimer polls. When a stable positive reading differs from the
' previous one, Gravar picks a product and price, inserts a Comanda row and optionally prints.
' pbComanda, glPesoBalanca and glPesoAnt are globals shared with the scale and ticket routines.
Imports CentralCompumate.Net

Public Class FrmAutoPeso

    ''' <summary>
    ''' Holds which background is shown (2 for the empty-scale image, 1 for the weighing image), so
    ''' the timer swaps images only when the state changes.
    ''' </summary>
    Private mImg As Byte = 2

    Private fFilial As Integer
    Private fProdutoPeso As Long
    Private fProdutoPesoNome As String

    Private fProdutoLivre As Long
    Private fProdutoLivreNome As String

    Private fProdutosComanda() As String
    Private fProdutosComandaNome() As String
    Private fProdutoMaiorCodigo As String

    Private fSolicitarNumeroComanda As Byte
    Private fImprimirComanda As Byte
    Private fImprimirComandaCodigo As Byte

    ''' <summary>
    ''' Label positions in pixels; the first pair is used at a screen width of 1920, the 1024 pair
    ''' at any other width.
    ''' </summary>
    Private ReadOnly fLeft As Integer = 620
    Private ReadOnly fTop As Integer = 275
    Private ReadOnly fLeft1024 As Integer = 255
    Private ReadOnly fTop1024 As Integer = 165

    ''' <summary>
    ''' Runs one query twice: TipoRefeicao 0 selects the by-weight product and 1 the flat-price
    ''' product. Only the first matching row is used. With no row, the code becomes 0 and the name
    ''' empty.
    ''' </summary>
    Public Sub CarregaVariaveisBalanca()
        Dim vRS As New Recordset
        Dim vSQL As String = "select Produto, Produto.Nome from TouchAutoPeso "
        vSQL += "Inner Join Produto on Produto.Codigo = TouchAutoPeso.Produto "
        ' Style 111 gives today's date with slashes, which are turned into dashes and joined with
        ' HoraInicial or HoraFinal, so the row matches only while the current time falls between
        ' those two times today.
        vSQL += "where GETDATE() between convert(datetime, (REPLACE(CONVERT(VARCHAR, getdate(),111),'/','-') + ' ' + HoraInicial)) and convert(datetime, (REPLACE(CONVERT(VARCHAR, getdate(),111),'/','-') + ' ' + HoraFinal)) "
        vSQL += "and DATEPART(dw, GETDATE()) = CodigoDiaSemana "
        Dim vWhere As String = "And Refeicao = 0 and TipoRefeicao = 0"
        OpenService(vRS, vSQL & vWhere, "TouchAutoPeso")
        If Not vRS.EOF Then
            fProdutoPeso = vRS("Produto")
            fProdutoPesoNome = vRS("Nome")
        Else
            fProdutoPeso = Nothing
            fProdutoPesoNome = ""
        End If

        vWhere = "And Refeicao = 0 and TipoRefeicao = 1"
        OpenService(vRS, vSQL & vWhere, "TouchAutoPeso")
        If Not vRS.EOF Then
            fProdutoLivre = vRS("Produto")
            fProdutoLivreNome = vRS("Nome")
        Else
            fProdutoLivre = Nothing
            fProdutoLivreNome = ""
        End If

    End Sub

    Private Sub FrmAutoPeso_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim vRSComanda As New Recordset
        If glScreenWidth = 1920 Then
            Me.BackgroundImage = My.Resources.BackgroundAutoPeso
            lblPeso.Location = New Point(fLeft, fTop)
        Else
            Me.BackgroundImage = My.Resources.BackgroundAutoPeso1024
            lblPeso.Location = New Point(fLeft1024, fTop1024)
        End If

        lblPeso.Text = ""

        ' Cleared so the first stable reading is compared against zero.
        glPesoAnt = Nothing
        glPesoBalanca = Nothing

        glTimeOut = glCommander.ValNull(GetSetting(Process.GetCurrentProcess.ProcessName, "Configurações", "TouchTerminalTimeOutBalanca", ""), "**")

        CarregaVariaveisBalanca()

        fFilial = glAutoPesoConfigFilial

        fProdutosComanda = Split(glAutoPesoConfigProdutosComanda, ",")

        glImpressora_Local_USB = glCommander.ValNull(GetSetting(Process.GetCurrentProcess.ProcessName, "Configurações", "AutoPesoConfigImpressora", ""))

        glPortaSerialBalanca = glAutoPesoConfigPortaSerialBalanca

        fSolicitarNumeroComanda = glAutoPesoConfigSolicitarNumeroComanda
        fImprimirComanda = glAutoPesoConfigImprimirComanda
        fImprimirComandaCodigo = glAutoPesoConfigImprimirComandaCodigo

        glFonteSizeImpressaoComandaBalanca = Convert.ToInt16(glCommander.ValNull(GetSetting(Process.GetCurrentProcess.ProcessName, "Configurações", "TouchTerminalVendaFontSize", ""), "8"))

        ' A code of 0 means no by-weight product matched this weekday and time; End then
        ' terminates the whole application, not just this form.
        If fProdutoPeso = Nothing Then
            MsgBox($"Produto peso não encontrado(s)!{vbCrLf}[{fProdutoPeso}]", MsgBoxStyle.Critical, "Atenção")
            End
        End If

        ' The pad width is the length of the longest entry in the list. For example, with "5,123"
        ' the width is 3, so product 5 prints as "005 Name" when fImprimirComandaCodigo is set.
        Dim vMaiorCodigo As Byte = CType((From lst In fProdutosComanda Order By lst.Length Descending Select lst.Length).FirstOrDefault(), Byte)
        ' Names stay index-aligned with fProdutosComanda; blank entries are skipped and keep no
        ' name.
        ReDim fProdutosComandaNome(UBound(fProdutosComanda))
        Dim i As Int32
        For i = 0 To UBound(fProdutosComanda)
            If Trim(fProdutosComanda(i)) <> "" Then
                If IsNumeric(fProdutosComanda(i)) Then
                    OpenService(vRSComanda, $"SELECT Nome FROM Produto WHERE Codigo = {fProdutosComanda(i)}", "Produto")
                    If Not vRSComanda.EOF Then
                        If fImprimirComandaCodigo > 0 Then
                            fProdutosComandaNome(i) = Format(CType(fProdutosComanda(i), Int32), StrDup(vMaiorCodigo, "0")) & " " & Trim(vRSComanda("Nome"))
                        Else
                            fProdutosComandaNome(i) = Trim(vRSComanda("Nome"))
                        End If
                    Else
                        MsgBox($"Produto comanda não encontrado!{vbCrLf}[{fProdutosComanda(i)}]", MsgBoxStyle.Critical, "Atenção")
                        End
                    End If
                Else
                    MsgBox($"Produto comanda inválido!{vbCrLf}[{fProdutosComanda(i)}]", MsgBoxStyle.Critical, "Atenção")
                    End
                End If
            End If

        Next

        ' Any error from model lookup or scale start sets glErroFecharTela and leaves Load early.
        On Error Resume Next
        BuscaModeloBalanca()
        IniciaBalanca(Me.BalancaTimer, Me)
        If Err.Number Then
            MsgBox("Erro Iniciando Balança" & vbCrLf & Err.Number & vbCrLf & Err.Description, MsgBoxStyle.Critical, "Erro")

            glErroFecharTela = True
            Exit Sub
        End If
        On Error GoTo 0

    End Sub

    ''' <summary>
    ''' Passes every ticket product name, not only the one sold, with the sale values to the report.
    ''' </summary>
    Public Sub Imprimir(byComanda As Long, byPeso As Decimal, byValor As Decimal, byProdutoNome As String, byDeuLivre As Boolean, byPrecoKg As Decimal)
        rptImpressao.ImprimirTexto(False, fFilial, byComanda, byPeso, byValor, fProdutosComandaNome, byProdutoNome, byDeuLivre, byPrecoKg)
    End Sub

    Private Sub Gravar(byPesoBalanca As Decimal)

        Dim vRSInsert As New Recordset
        Dim vRSTemp As New Recordset
        Dim vValorTotalPeso As Decimal
        Dim vValorTotalLivre As Decimal
        Dim vValorUnitario As Decimal
        Dim vDeuLivre As Boolean = False
        Dim vNovaComanda As Boolean = False

        ' With no open ticket, the number either comes from the dialog or is taken as the next
        ' number. vNovaComanda marks it as valid for this weighing only.
        If pbComanda = Nothing Then
            If fSolicitarNumeroComanda <> 0 Then
                Dim frm As New FrmComandaAutoPeso
                frm.ShowDialog()
            Else
                pbComanda = BuscaProximaComandaTeleEntrega()
            End If
            vNovaComanda = True
        Else
            ' An already-open ticket is used only after the user confirms; declining records
            ' nothing.
            If Not ExibeMensagem($"Comanda {pbComanda} está aberta.{CrLf(2)}Deseja lançar/gravar o peso ({lblPeso.Text}) na comanda?", DialogTypes.TipoMensagemMSGBOX.SimNao, DialogTypes.TipoMensagemIconeMSGBOX.Alerta) Then
                Exit Sub
            End If
        End If

        ' Leaves without recording if no ticket number was obtained, for example when the dialog
        ' is cancelled.
        If pbComanda = Nothing Then Exit Sub

        OpenService(vRSTemp, "SELECT EXPrecoVenda FROM Produto WHERE Codigo = " & fProdutoLivre, "Produto")
        If Not vRSTemp.EOF Then
            vValorTotalLivre = vRSTemp("EXPrecoVenda")
        End If

        OpenService(vRSTemp, "SELECT EXPrecoVenda FROM Produto WHERE Codigo = " & fProdutoPeso, "Produto")
        If Not vRSTemp.EOF Then
            vValorTotalPeso = vRSTemp("EXPrecoVenda") * byPesoBalanca
        End If

        ' The flat product is charged when the weight is over 1 or the per-weight total exceeds
        ' the flat price, and only if a flat price exists. Example: 50 per unit at 0.8 gives 40;
        ' with a flat price of 35 the customer pays 35, quantity 1. At 0.5 the total is 25, so the
        ' weight is charged.
        If (byPesoBalanca > 1 Or vValorTotalPeso > vValorTotalLivre) And vValorTotalLivre > 0 Then
            vValorUnitario = vValorTotalLivre
            vDeuLivre = True
        Else
            vValorUnitario = vValorTotalPeso
        End If

        vRSInsert.Add()
        vRSInsert.Add("Controle", "@Controle", Recordset.TP.Numerico)
        vRSInsert.Add("Comanda", pbComanda)
        vRSInsert.Add("Encerrada", 1)
        If vDeuLivre Then
            vRSInsert.Add("Produto", fProdutoLivre)
            vRSInsert.Add("Quantidade", 1)
            vRSInsert.Add("ValorUnitario", vValorUnitario)
        Else
            vRSInsert.Add("Produto", fProdutoPeso)
            vRSInsert.Add("Quantidade", byPesoBalanca)
            ' vRSTemp still holds the by-weight product's row from the second query, so the unit
            ' value is the price per unit of weight and the quantity is the weight. That same
            ' price is also what gets printed in both cases below.
            vRSInsert.Add("ValorUnitario", vRSTemp("EXPrecoVenda"))
        End If
        vRSInsert.Add("Data", "getdate()", Recordset.TP.Numerico)
        glCommander.AtribuirDataOperador(vRSInsert)
        ExecuteServiceID($"INSERT INTO Comanda {vRSInsert.Insert()}", "GERAL", Guid.NewGuid)

        If fImprimirComanda <> 0 Then
            If vDeuLivre Then
                Imprimir(pbComanda, byPesoBalanca, vValorUnitario, fProdutoLivreNome, vDeuLivre, vRSTemp("EXPrecoVenda"))
            Else
                Imprimir(pbComanda, byPesoBalanca, vValorUnitario, fProdutoPesoNome, vDeuLivre, vRSTemp("EXPrecoVenda"))
            End If

        End If

        ' A ticket created for this weighing is released so the next plate gets its own. A ticket
        ' that was open before stays set.
        If vNovaComanda Then
            pbComanda = Nothing
        End If
    End Sub

    ''' <summary>
    ''' The timer is stopped for the whole tick, so dialogs and database calls inside Gravar cannot
    ''' start a second tick. It restarts at the end.
    ''' </summary>
    Private Sub BalancaTimer_Tick(sender As Object, e As EventArgs) Handles BalancaTimer.Tick
        BalancaTimer.Enabled = False
        BuscaDadosBalanca(lblBalanca)
        If glBalancaEstavelComPesoPositivo Then
            ' Shows whole grams, truncated: 0.4567 becomes "456g".
            lblPeso.Text = Fix(glPesoBalanca * 1000) & "g"
            Threading.Thread.Sleep(100)
            If mImg = 2 Then
                If glScreenWidth = 1920 Then
                    Me.BackgroundImage = My.Resources.BackgroundAutoPeso2
                    lblPeso.Location = New Point(fLeft, fTop)
                Else
                    Me.BackgroundImage = My.Resources.BackgroundAutoPeso21024
                    lblPeso.Location = New Point(fLeft1024, fTop1024)
                End If
            End If
            mImg = 1

            ' Records only when the reading exceeds 0.005 and moves more than 0.005 from the last
            ' stable value. Example: 0.350 then 0.352 is not recorded. glPesoAnt is not cleared
            ' when the scale empties, so a second plate within 0.005 of the previous one is not
            ' recorded either.
            If glPesoAnt <> glPesoBalanca And glPesoBalanca > 0.005 And Math.Abs(glPesoAnt - glPesoBalanca) > 0.005 Then
                Gravar(glPesoBalanca)
            End If

            glPesoAnt = glPesoBalanca
        Else
            lblPeso.Text = ""
            Threading.Thread.Sleep(100)
            If mImg = 1 Then
                If glScreenWidth = 1920 Then
                    Me.BackgroundImage = My.Resources.BackgroundAutoPeso
                    lblPeso.Location = New Point(fLeft, fTop)
                Else
                    Me.BackgroundImage = My.Resources.BackgroundAutoPeso1024
                    lblPeso.Location = New Point(fLeft1024, fTop1024)
                End If
            End If
            mImg = 2
        End If

        lblPeso.Refresh()
        BalancaTimer.Enabled = True
    End Sub

    Private Sub FrmAutoPeso_KeyDown(sender As Object, e As KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.Escape Then
            Encerrar()
        End If
    End Sub

    ''' <summary>
    ''' Closes the form first, then stops the scale polling and Timer1.
    ''' </summary>
    Sub Encerrar()
        Me.Close()
        FinalizaBalanca(BalancaTimer, Me)

        Timer1.Stop()
    End Sub

End Class
