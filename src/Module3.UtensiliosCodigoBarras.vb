' Builds plain strings meant for a receipt printer. The utensil function gathers the items of one
' sector and formats each through MontaAdicionaisObservacaoImpressaoTCPIP, optionally separating
' them with dashed lines. The barcode function returns printer control characters that reset the
' printer, center, add a QR code and/or a one-dimensional code for the same data, then restore
' left alignment and end the line. Neither function sends anything to a printer itself.
Partial Module Module3

    Public Function MontaImpressaoUtensiliosSTR(bySetor As Integer) As String
        Dim imprimeConta As String = ""
        Dim itemCont As Integer = 0

        ' Filtering and grouping on the same sector yields at most one group, so the reset below
        ' never discards earlier output; with no matching items an empty string is returned.
        For Each grupoSetor As Object In (From utensilioSetor In glListUtensilioSetor Where utensilioSetor.Setor = bySetor Order By utensilioSetor.Setor Group utensilioSetor By utensilioSetor.Setor Into Setores = Group Order By Setor Select Setores)

            imprimeConta = ""

            For Each utensilio As Object In grupoSetor

                ' Each item but the first is preceded by 48 dashes, the width passed below, so
                ' the dashes fall only between items.
                If glImprimirPontilhadoEntreItens And itemCont > 0 Then imprimeConta = imprimeConta & StrDup(48, "-") & vbCrLf
                ' The indent passed is the digit count of the quantity plus 3; a quantity of 12
                ' gives 5.
                imprimeConta = imprimeConta & vbCrLf & MontaAdicionaisObservacaoImpressaoTCPIP(utensilio.Qtde, utensilio.Utensilio, Len(utensilio.Qtde.ToString) + 3, "", "", 1, 48, 0, 0, 0, "", False, 0)

                itemCont += 1

            Next

        Next

        Return imprimeConta
    End Function

    Public Function Print_BARCODE_1D_2D(byDataStr As String, Optional byPrint_1D As Boolean = True,
                                        Optional byPrint_2D As Boolean = False, Optional byPrinterName As String = "") As String

        Dim ESC As String = Convert.ToString(Chr(27)) ''Seta tecla ESC
        Dim GS As String = Convert.ToString(Chr(29)) ''Seta tecla GS

        Dim ARG_ALINHA_ESQ As String = ESC & "a" & Chr(0)
        Dim ARG_ALINHA_CENTRO As String = ESC & "a" & Chr(1)
        Dim ARG_ALINHA_DIR As String = ESC & "a" & Chr(2)
        Dim ARG_NEGRITO_ON As String = ESC & "E" & Chr(1)
        Dim ARG_NEGRITO_OFF As String = ESC & "E" & Chr(0)
        Dim nLinha1 As Integer = 0
        Dim ARG_AVANCA_LINHA As String = ESC & "d" & ChrW(nLinha1)
        Dim ARG_CORTE_PAPEL As String = ESC & "d" & Chr(1) & GS & "VB"
        Dim ARG_RESET_IMP As String = ESC & "@"
        Dim impCmdByte As String = ""
        ' Latin-1 maps each byte 0 to 255 to the character with the same code, so the byte arrays
        ' pass through as single characters.
        Dim encLatin1 As System.Text.Encoding = System.Text.Encoding.GetEncoding("iso-8859-1")
        Dim encCP860 As System.Text.Encoding = System.Text.Encoding.GetEncoding("IBM860")
        ' The QR data length goes out as two bytes, low then high, counting 3 extra bytes; 300
        ' characters give 303, so low is 47 and high is 1.
        Dim argDataLen As Integer = byDataStr.Length + 3
        Dim argDataLenLow As Byte = argDataLen Mod 256
        Dim argDataLenHigh As Byte = argDataLen \ 256

        impCmdByte = impCmdByte & ARG_RESET_IMP
        impCmdByte = impCmdByte & ARG_ALINHA_CENTRO

        If byPrint_2D = True Then

            impCmdByte = impCmdByte & encLatin1.GetString(
            {29, 40, 107, 4, 0, 49, 65, 50, 0}) ''QR Modelo: 49 [2º Parâmetro]

            impCmdByte = impCmdByte & encLatin1.GetString(
            {29, 40, 107, 3, 0, 49, 67, 8}) ''QR Tamanho: [8]

            impCmdByte = impCmdByte & encLatin1.GetString(
            {29, 40, 107, 3, 0, 49, 69, 48}) ''QR Nível Tolerância ao conteúdo

            impCmdByte = impCmdByte & encLatin1.GetString(
            {29, 40, 107, argDataLenLow, argDataLenHigh, 49, 80, 48}) ''QR Código

            impCmdByte = impCmdByte & byDataStr

            impCmdByte = impCmdByte & encLatin1.GetString(
            {29, 40, 107, 3, 0, 49, 81, 48}) ''QR Imprimir

        End If

        If byPrint_1D Then
            Dim larguraBarras As Integer = 1

            ' Names containing either listed word keep bar width 1; any other name gets width 2,
            ' plus a line break after the QR code when both codes are printed.
            If byPrinterName.ToUpper.Contains("BEMATECH") Or byPrinterName.ToUpper.Contains("GRAFICA") Then
            Else
                If byPrint_2D Then impCmdByte = impCmdByte & vbCrLf

                larguraBarras = 2
            End If

            impCmdByte = impCmdByte & encCP860.GetString(
            {29, 104, 50}) ''Altura: [50]

            impCmdByte = impCmdByte & encCP860.GetString(
            {29, 119, larguraBarras}) ''Aumento/Zoom

            impCmdByte = impCmdByte & encCP860.GetString(
            {29, 102, 1})

            impCmdByte = impCmdByte & encCP860.GetString(
            {29, 72, 0}) ''Tipo/Mostra imprimir 1/2D 0=Não|1 = Sim

            ' The count is the data length plus 2 because the "{A" prefix appended next is part of
            ' the code data.
            impCmdByte = impCmdByte & encCP860.GetString(
            {29, 107, 73, byDataStr.Length + 2}) ''1D

            impCmdByte = impCmdByte & "{A" & byDataStr

        End If

        ' Alignment returns to left so text printed after this string isn't centered.
        impCmdByte = impCmdByte & ARG_ALINHA_ESQ

        impCmdByte = impCmdByte & vbCrLf

        Return impCmdByte

    End Function

End Module
