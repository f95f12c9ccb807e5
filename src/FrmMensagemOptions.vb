''' <summary>
''' Dialog that returns a choice from its buttons: a button handled by button_click stores its Tag
''' as the code and its Text as the name in FRetorno, then closes, while exit and Escape close
''' without changing FRetorno.
''' </summary>
Public Class FrmMensagemOptions

    Private _FRetorno As Classes.CCodigoNome
    Friend Property FRetorno As Classes.CCodigoNome
        Get
            Return _FRetorno
        End Get
        Set(value As Classes.CCodigoNome)
            _FRetorno = value
        End Set
    End Property

    Sub button_click(sender As Object, e As EventArgs)
        Dim btn As Button = CType(sender, Button)
        ' CInt throws if a button's Tag holds a non-numeric value, so each option button needs an
        ' integer Tag.
        FRetorno = New Classes.CCodigoNome(CInt(btn.Tag), btn.Text, "")
        Close()
    End Sub

    Sub btnSair_click(sender As Object, e As EventArgs)
        Close()
    End Sub

    Private Sub FrmMensagemOptions_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Escape Then
            Me.Close()
        End If
    End Sub
End Class
