Imports CentralCompumate.Net
Public Class Pesquisa
    Public dbGeralString As String
    Public dbString As String
    Public db0String As String

    Public glPesquisa As String
    Public glLike As String
    Public dbListaString As String
    Public glCodigo As String

    Public wsCaption As String
    Public wsColHeadDecimal(20) As String
    Public wsColHead(20) As String
    Public wsColField(20) As String
    Public wsNameField(20) As String
    Public wsColLargura(20) As String
    Public wsSelecao(400, 2) As String

    Public glPesquisarPor As String
    Public mSelect As String
    Public glSql2 As String
    Public glSql3 As String

    Public glCodigoOperador As Short
    Public glSistema As String
    Public glBD As Byte
    Public glListaGrande As Byte
    Public nDigitosPesquisa As Byte
    Public glCodigoLista As Short

    ''' <summary>
    ''' Loads the named search list's definition and item rows, builds the SELECT, WHERE and
    ''' GROUP/ORDER parts into mSelect, glSql2 and glSql3, then shows FrmPesquisa; returns True only
    ''' when glCodigo is non-empty after the dialog closes, False when the list is missing or
    ''' nothing is chosen.
    ''' </summary>
    Public Function MontaListaSQL(ByRef byNomeLista As String, Optional ByRef byWhere As String = "", Optional ByRef byP1 As String = "", Optional ByRef byP2 As String = "", Optional ByRef byP3 As String = "", Optional ByRef byP4 As String = "", Optional ByRef byP5 As String = "", Optional ByRef byP6 As String = "", Optional ByRef byP7 As String = "", Optional ByRef byP8 As String = "", Optional ByRef byP9 As String = "", Optional ByRef byPESQUISA As String = "") As Boolean

        Dim RecListaSQL As New Recordset

        Dim bCont As Byte
        Dim mFrom As String
        Dim mWhere As String
        Dim mWhereParam As String
        Dim mGroup As String
        Dim mOrder As String

        ' Query parts are reset first so text from an earlier call never leaks into this search.
        glPesquisa = byPESQUISA
        mSelect = ""
        glSql2 = ""
        glSql3 = ""

        MontaListaSQL = False

        frmPesquisaClasse = New FrmPesquisa
        ' The form gets this instance, giving it access to the column arrays and the SQL fragments
        ' assembled below.
        frmPesquisaClasse.pbPesquisa = Me
        frmPesquisaClasse.Text1.Text = ""
        glPesquisarPor = ""

        Dim mNomeLista As String
        ' A per-operator override is looked up, keyed by the list name plus the four-digit
        ' operator code; for example, operator 7 and list PRODUTO read LISTAPESQUISAPRODUTO0007.
        ' Because byNomeLista is ByRef, the caller's variable also receives the replacement name.
        mNomeLista = PegaEntradaPadraoService("LISTAPESQUISA" & byNomeLista & Format(glCodigoOperador, "0000"))
        If mNomeLista <> "" Then
            byNomeLista = mNomeLista
        End If

        glLike = glListaPesquisaLikeAtivo

        ' Single quotes in the list name are doubled so the name stays inside its SQL string
        ' literal; item rows come back in ordem, then controle order.
        mSelect = "select * from ListaPesquisa inner join ListaPesquisaItem on ListaPesquisa.codigo = ListaPesquisaitem.codigolista where nomelista = '" & Replace(byNomeLista, "'", "''") & "' order by ListaPesquisaItem.ordem,ListaPesquisaItem.controle "
        OpenService(RecListaSQL, mSelect, "ListaPesquisa", "GERAL", False, True, 0)


        ' With no rows, an error message is shown, mSelect is cleared and the function returns
        ' False.
        If RecListaSQL.EOF Then
            MsgBox(byNomeLista & " inexistente no Cadastro de Listas", MsgBoxStyle.Critical)
            mSelect = ""
            Exit Function
        Else
            glCodigoLista = RecListaSQL.Fields("codigo")

            ' If the column is absent, the error is ignored and nDigitosPesquisa keeps its prior
            ' value.
            On Error Resume Next
            nDigitosPesquisa = RecListaSQL.Fields("nDigitosPesquisa").Value
            On Error GoTo 0
            dbListaString = ""
            ' A null, empty or GERAL base selects dbGeralString, a base ending in 0000 keeps the
            ' empty value set just above, and any other base selects dbString.
            If IsDBNull(RecListaSQL.Fields("Base")) Then
                dbListaString = dbGeralString
            Else
                If RecListaSQL.Fields("Base") = "GERAL" Or RecListaSQL.Fields("Base") = "" Then
                    dbListaString = dbGeralString
                Else
                    If Right(RecListaSQL.Fields("Base"), 4) = "0000" Then
                    Else
                        dbListaString = dbString
                    End If
                End If
            End If

            Array.Clear(wsColHead, 0, wsColHead.Length)
            Array.Clear(wsColField, 0, wsColField.Length)
            Array.Clear(wsNameField, 0, wsNameField.Length)
            Array.Clear(wsColLargura, 0, wsColLargura.Length)

            ' glBD 0 always uses From; otherwise FromSQL is preferred when it is non-empty.
            If glBD = 0 Then
                mFrom = RecListaSQL.Fields("From")
            Else
                If RecListaSQL.Fields("FromSQL") <> "" Then
                    mFrom = RecListaSQL.Fields("FromSQL")
                Else
                    mFrom = RecListaSQL.Fields("From")
                End If
            End If

            mWhere = RecListaSQL.Fields("Where")
            mWhereParam = RecListaSQL.Fields("whereParam")
            On Error Resume Next
            mGroup = RecListaSQL.Fields("Group")
            On Error GoTo 0
            mOrder = RecListaSQL.Fields("Order")

            ' The list-level fields (from, where, order, title) are read from the first row,
            ' before the item loop advances the recordset.
            glPesquisarPor = Trim(RecListaSQL.Fields("pesquisarpor"))

            wsCaption = RecListaSQL.Fields("TITULO")
            bCont = 0
            ' Each item row fills one slot of the column arrays; the SELECT builder below reads
            ' only indexes 0 to 19.
            Do While RecListaSQL.EOF = False
                ' Only the row with numero 1 has its Decimais text prefixed to the header.
                If RecListaSQL.Fields("numero") = 1 Then
                    wsColHead(bCont) = RecListaSQL.Fields("Decimais") & Trim(RecListaSQL.Fields("Descricao"))
                Else
                    wsColHead(bCont) = Trim(RecListaSQL.Fields("Descricao"))
                End If
                ' Aliases are numbered from 1, so slot 0 becomes wsCampo1.
                wsColField(bCont) = "wsCampo" & bCont + 1
                wsColLargura(bCont) = RecListaSQL.Fields("Tamanho")
                ' A field name that starts with a digit has that first character dropped, so
                ' 2Produto.Nome becomes Produto.Nome.
                If IsNumeric(Left(RecListaSQL.Fields("Campo"), 1)) Then
                    wsNameField(bCont) = Mid(Trim(RecListaSQL.Fields("Campo")), 2, 250)
                    bCont = bCont + 1
                Else
                    wsNameField(bCont) = Trim(RecListaSQL.Fields("Campo"))
                    bCont = bCont + 1
                End If
                RecListaSQL.MoveNext()
            Loop
            ' Parameters are applied in order 1 to 9, and only the non-empty ones; each replaces
            ' its *n placeholder.
            If Len(mWhereParam) > 0 Then
                If Len(byP1) > 0 Then
                    mWhereParam = SetarWhereParam(mWhereParam, byP1, 1)
                End If
                If Len(byP2) > 0 Then
                    mWhereParam = SetarWhereParam(mWhereParam, byP2, 2)
                End If
                If Len(byP3) > 0 Then
                    mWhereParam = SetarWhereParam(mWhereParam, byP3, 3)
                End If
                If Len(byP4) > 0 Then
                    mWhereParam = SetarWhereParam(mWhereParam, byP4, 4)
                End If
                If Len(byP5) > 0 Then
                    mWhereParam = SetarWhereParam(mWhereParam, byP5, 5)
                End If
                If Len(byP6) > 0 Then
                    mWhereParam = SetarWhereParam(mWhereParam, byP6, 6)
                End If
                If Len(byP7) > 0 Then
                    mWhereParam = SetarWhereParam(mWhereParam, byP7, 7)
                End If
                If Len(byP8) > 0 Then
                    mWhereParam = SetarWhereParam(mWhereParam, byP8, 8)
                End If
                If Len(byP9) > 0 Then
                    mWhereParam = SetarWhereParam(mWhereParam, byP9, 9)
                End If
                ' If any placeholder is still unfilled, the whole parameter clause is dropped
                ' rather than sent with a literal asterisk.
                If InStr(1, mWhereParam, "*", CompareMethod.Text) > 0 Then
                    mWhereParam = ""
                End If
            End If

            mSelect = "Select "
            bCont = 0
            Do
                If Trim(wsNameField(bCont)) <> "" Then
                    ' Select followed by a space is 7 characters, so a comma is added only after
                    ' at least one column has been appended.
                    If (bCont > 0) And (Len(mSelect) > 7) Then
                        mSelect = mSelect & ","
                    End If
                    mSelect = mSelect & Trim(wsNameField(bCont)) & " as " & Trim(wsColField(bCont))
                End If
                bCont = bCont + 1
            Loop Until bCont > 19
            '--------------------------------------------------------------------------------------
            mSelect = mSelect
            '--------------------------------------------------------------------------------------
            If glUtilizarTabelaListaPrecoProcessada Then
                ' The stored-procedure text is placed ahead of the SELECT, so both run as one
                ' batch.
                mSelect = Monta_SP_Atualiza_Precos_E_Verifica_AtualizacaoPendente() + mSelect + " "
            End If

            ' The price-table placeholder needs a list number in byP2 and a date in byP3; these
            ' default to 1 and today, and being ByRef they also change the caller's values.
            If InStr(1, UCase(mFrom), "FUNCTIONTABELALISTAPRECO") > 0 Then
                If (IsNumeric(byP2) = False) Or (byP2 = "0") Then
                    byP2 = 1
                End If
                If IsDate(byP3) = False Then
                    byP3 = Today()
                End If
                If glUtilizarTabelaListaPrecoProcessada Then
                    ' The whole FROM text is uppercased, and only the first occurrence of the
                    ' placeholder is replaced.
                    mFrom = Replace(UCase(mFrom), "FUNCTIONTABELALISTAPRECO", "dbo.ComandaListaPreco on ComandaListaPreco.Operador = " & glUsuario & " and ComandaListaPreco.Lista = " & glListaPreco & " and ComandaListaPreco.Produto = Produto.Codigo and ComandaListaPreco.Un = Produto.Unidade ", 1)
                Else
                    ' The date is written as MM/dd/yyyy whatever the regional setting is.
                    mFrom = Replace(UCase(mFrom), "FUNCTIONTABELALISTAPRECO", "dbo.TabelaListaPreco(" & byP2 & ", '" & Format(CDate(byP3), "MM/dd/yyyy") & "',0,0)", 1)
                End If
            End If

            If Trim(mFrom) <> "" Then
                mSelect = mSelect & " FROM " & mFrom & " "
            End If

            If Trim(mWhere) <> "" Then
                ' Every condition is appended with a trailing AND so the last one can be trimmed
                ' once below.
                glSql2 = mWhere & " AND "
            End If

            If Trim(byWhere) <> "" Then
                glSql2 = glSql2 & " " & byWhere & " AND "
            End If

            If Trim(mWhereParam) <> "" Then
                glSql2 = glSql2 & " " & mWhereParam & " AND "
            End If

            If glSql2 <> "" Then
                ' Removing the last 4 characters drops AND but keeps its leading space; for
                ' example, ativo=1 AND becomes WHERE ativo=1.
                glSql2 = " WHERE " & Left(glSql2, Len(glSql2) - 4)
            End If

            ' GROUP BY is placed before ORDER BY inside glSql3 so the clauses follow SQL order.
            If Trim(mGroup) <> "" Then
                glSql3 = " GROUP BY " & mGroup
            End If

            If Trim(mOrder) <> "" Then
                glSql3 = glSql3 & " ORDER BY " & mOrder
            End If

            frmPesquisaClasse.CarregaGrid()
            frmPesquisaClasse.ShowDialog()
            frmPesquisaClasse.Dispose()
            ' glCodigo is read after the dialog closes; an empty value leaves the result False.
            If glCodigo = "" Then Exit Function

            MontaListaSQL = True

        End If
    End Function
    ''' <summary>
    ''' Replaces every *n marker (n is byP) with byParametro and returns the new text, leaving
    ''' byWhere itself unchanged; for example, cliente = *1 with 15 gives cliente = 15.
    ''' </summary>
    Function SetarWhereParam(ByRef byWhere As String, ByRef byParametro As String, ByRef byP As Integer) As String
        SetarWhereParam = byWhere
        Dim mPos As Integer
        mPos = 1
        Do Until mPos = 0
            ' The search restarts from the replaced position, so repeated markers later in the
            ' text are also found.
            mPos = InStr(mPos, SetarWhereParam, "*" & byP, CompareMethod.Text)
            If mPos > 0 Then
                ' Skipping mPos + 2 removes exactly the asterisk and one digit, which assumes byP
                ' is a single digit, as with 1 to 9.
                SetarWhereParam = Mid(SetarWhereParam, 1, mPos - 1) & byParametro & Mid(SetarWhereParam, mPos + 2, Len(SetarWhereParam))
            End If
        Loop
    End Function
End Class
