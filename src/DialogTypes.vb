''' <summary>
''' The program's message box: pbMensagemMSGBOX shown with OK, or with Yes and No, and the icon of
''' pbTipoMensagemIconeMSGBOX. ShowDialog is True when the user confirms (OK or Yes).
''' </summary>
Public Class DialogTypes
    Public Enum TipoMensagemMSGBOX
        OK
        SimNao
        YesNo
    End Enum

    Public Enum TipoMensagemIconeMSGBOX
        Alerta
        Critical
        Informacao
        Warning
    End Enum

    Public pbMensagemMSGBOX As String = ""
    Public pbTipoMensagemMSGBOX As TipoMensagemMSGBOX = TipoMensagemMSGBOX.OK
    Public pbTipoMensagemIconeMSGBOX As TipoMensagemIconeMSGBOX = TipoMensagemIconeMSGBOX.Informacao

    Public Function ShowDialog() As Boolean
        Dim lBotoes As MessageBoxButtons = MessageBoxButtons.YesNo
        Dim lIcone As MessageBoxIcon

        If pbTipoMensagemMSGBOX = TipoMensagemMSGBOX.OK Then lBotoes = MessageBoxButtons.OK

        Select Case pbTipoMensagemIconeMSGBOX
            Case TipoMensagemIconeMSGBOX.Alerta
                lIcone = MessageBoxIcon.Exclamation
            Case TipoMensagemIconeMSGBOX.Critical
                lIcone = MessageBoxIcon.Error
            Case TipoMensagemIconeMSGBOX.Warning
                lIcone = MessageBoxIcon.Warning
            Case Else
                lIcone = MessageBoxIcon.Information
        End Select

        Select Case MessageBox.Show(pbMensagemMSGBOX, "Atenção", lBotoes, lIcone)
            Case DialogResult.OK, DialogResult.Yes
                Return True
            Case Else
                Return False
        End Select
    End Function
End Class
