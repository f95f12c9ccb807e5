' Shows one order item's notes and extras in a window. When it loads, it sets the backgrounds,
' builds the product caption, then runs two queries keyed by pbComandaControle and fills the note
' box and the extras list. The caller must set the three public fields before showing it, because
' Loaded reads them.
Imports System.Windows
Imports System.Windows.Input
Imports CentralCompumate.Net

Public Class ItensAdicionaisPedido

    ''' <summary>
    ''' Concatenated as-is into both SQL statements to pick the order row.
    ''' </summary>
    Public pbComandaControle As Double
    Public pbProduto As String
    Public pbMesa As String

    Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        cmdFechar.Background = pbVetImagensTelaPrincipal(44)
        WindowItensAdicionaisPedido.Background = pbVetImagensTelaPrincipal(46)

        ' If SoNumeros returns "0" for the table, only the product is shown; otherwise the caption
        ' is the table then the product, e.g. "( 12 )", newline, product.
        If glCommander.SoNumeros(pbMesa, "") = "0" Then
            txtProduto.Text = pbProduto
        Else
            txtProduto.Text = "( " & pbMesa & " )" & vbNewLine & pbProduto
        End If

        CarregaObservacao()
        CarregaAdicionais()

    End Sub

    Private Sub CmdFechar_Click(sender As Object, e As RoutedEventArgs) Handles cmdFechar.Click
        Me.Close()
    End Sub

    Public Sub CarregaAdicionais()

        Dim TabAuxiliar As New Recordset

        ' rank() numbers extras by this product's Ordem, so tied Ordem values share a number; the
        ' group by merges repeated observation codes.
        glSQL2 = "select rank() OVER (ORDER BY TouchObservacaoProduto.Ordem) as Item, ComandaItemOBservacao.ObservacaoCodigo, TouchObservacao.Nome "
        glSQL2 = glSQL2 & "from ComandaItemOBservacao "
        glSQL2 = glSQL2 & "Inner Join Comanda on Comanda.Controle = ComandaItemObservacao.ControleComanda "
        glSQL2 = glSQL2 & "Left Join TouchObservacao on TouchObservacao.Codigo = ComandaItemObservacao.ObservacaoCodigo "
        ' Left joins keep extras with no name or no Ordem for this product.
        glSQL2 = glSQL2 & "Left Join TouchObservacaoProduto on TouchObservacaoProduto.ObservacaoCodigo = TouchObservacao.Codigo and TouchObservacaoProduto.Produto = Comanda.Produto "
        glSQL2 = glSQL2 & "where ControleComanda = " & pbComandaControle & " "
        glSQL2 = glSQL2 & "group by ComandaItemOBservacao.ObservacaoCodigo, TouchObservacao.Nome, TouchObservacaoProduto.Ordem "
        glSQL2 = glSQL2 & "order by TouchObservacaoProduto.Ordem "
        TabAuxiliar.OpenService(glSQL2, "ComandaItemObservacao", "GERAL", False, True, 0)

        ListBoxAdicionais.ItemsSource = TabAuxiliar.DataTable.DefaultView

    End Sub

    Public Sub CarregaObservacao()

        Dim TabAuxiliar As New Recordset

        glSQL1 = "Select Observacao from comanda where controle = " & pbComandaControle
        TabAuxiliar.OpenService(glSQL1, "Comanda", "GERAL", False, True, 0)
        ' With no matching row, the note box keeps its current text.
        If TabAuxiliar.EOF = False Then
            txtObservacao.Text = TabAuxiliar.Fields("Observacao")
        End If

    End Sub

    Private Sub ItensAdicionaisPedido_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.Key = Key.Escape Then
            Me.Close()
        End If
    End Sub

End Class
