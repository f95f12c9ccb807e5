Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Media.Imaging

''' <summary>
''' Clock-face dialog that shows both hands from glHora and glMinuto and stores the tapped value in
''' one of them, as chosen by pbTipo.
''' </summary>
Public Class Relogio

    ''' <summary>
    ''' Variavel Responsável por Identificar Qual Tipo de Ponteiro Iráo Trabalhar
    ''' 0-Horas
    ''' 1-Minutos
    ''' </summary>
    '''<remarks>Formato Integer</remarks>
    Public pbTipo As Integer

    ''' <summary>
    ''' Each call to RetornaGrausRotacionarPonteiroRelogio replaces these with the border and text
    ''' block of the button matching the value it was given.
    ''' </summary>
    Dim fBorder As New System.Windows.Controls.Border
    Dim fTextBlock As New System.Windows.Controls.TextBlock


    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

        If pbFormPrincipal Is Nothing Then
            ' The window is only constructed here so that AplicaEstiloFonteOutlined can be called
            ' on it; this code does not show it.
            pbFormPrincipal = New PrincipalWindow()
        End If

        ' The plain labels are hidden in the layout; only these outlined copies are seen, so text
        ' changes go to the OutLine controls.
        pbFormPrincipal.AplicaEstiloFonteOutlined(Me.lblSelecioneOutLine)
        pbFormPrincipal.AplicaEstiloFonteOutlined(Me.lblHoraMinutoOutLine)


    End Sub

    Private Sub Relogio_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        cmdFechar.Background = New ImageBrush(New BitmapImage(New System.Uri(glCommander.Path & "\Skin\Botoes\close.png", UriKind.Relative)))

        ' pbTipo is read on Loaded, so it has to be set after New and before the window is shown.
        ' Any value other than 0 is treated as minutes.
        If Me.pbTipo = 0 Then
            Me.lblHoraMinutoOutLine.Text = "HORA"
            Me.Background = New ImageBrush(New BitmapImage(New System.Uri(glCommander.Path & "\Skin\BackgroundJanela\clock_horas_fundo_branco768.png", UriKind.Relative)))
        Else
            Me.lblHoraMinutoOutLine.Text = "MINUTO"
            Me.Background = New ImageBrush(New BitmapImage(New System.Uri(glCommander.Path & "\Skin\BackgroundJanela\clock_minutos_fundo_branco768.png", UriKind.Relative)))
        End If

        Dim imSourceConverter = New ImageSourceConverter()
        imgHora.ImageSource = DirectCast(imSourceConverter.ConvertFromString(glCommander.Path & "\Skin\Botoes\ponteiro_hora768.png"), ImageSource)


        ' Center the rotation at the middle of the image.
        Dim lRotacao As RotateTransform
        lRotacao = New RotateTransform
        ' RelativeTransform works in 0 to 1 coordinates of the brush, so 0.5, 0.5 turns the hand
        ' about the middle of the 768 image.
        lRotacao.CenterX = 0.5
        lRotacao.CenterY = 0.5
        ' Besides the angle, this call points fTextBlock and fBorder at the hour's button, so the
        ' highlight just below must stay between this call and the minute call, which repoints
        ' them.
        lRotacao.Angle = RetornaGrausRotacionarPonteiroRelogio(0, glHora)
        imgHora.RelativeTransform = lRotacao

        ' Only the button for the value being chosen is highlighted, even though both hands are
        ' drawn.
        If Me.pbTipo = 0 Then

            Me.fTextBlock.Background = System.Windows.Media.Brushes.Red
            fTextBlock.Opacity = 0.4

            ' Zero padding lets the text block's red background fill the 5-pixel padding of its
            ' border.
            Me.fBorder.Padding = New Thickness(0.0)

        End If

        imSourceConverter = New ImageSourceConverter()
        imgMinuto.ImageSource = DirectCast(imSourceConverter.ConvertFromString(glCommander.Path & "\Skin\Botoes\ponteiro_minuto768.png"), ImageSource)


        ' Center the rotation at the middle of the image.
        lRotacao = New RotateTransform
        lRotacao.CenterX = 0.5
        lRotacao.CenterY = 0.5
        ' This call repoints fTextBlock and fBorder at the minute's button; the highlight below
        ' depends on that.
        lRotacao.Angle = RetornaGrausRotacionarPonteiroRelogio(1, glMinuto)
        imgMinuto.RelativeTransform = lRotacao

        If Me.pbTipo = 1 Then

            Me.fTextBlock.Background = System.Windows.Media.Brushes.Red
            fTextBlock.Opacity = 0.4

            Me.fBorder.Padding = New Thickness(0.0)

        End If

    End Sub

    ''' <summary>
    ''' Função Responsável por Retornar Quantidade de Graus Para Girar Relógio Analógico
    ''' </summary>
    ''' <param name="bytipo">Qual Ponteiro Iremos Girar 0-horas 1-minutos</param>
    ''' <param name="byHoraMinuto">Qual Valor Para Girar Ponteiro Seja 90 Graus Para 15 Minutos </param>
    ''' <returns>Graus Para Rotação Ponteiro</returns>
    ''' <remarks>Formato Integer</remarks>
    Public Function RetornaGrausRotacionarPonteiroRelogio(bytipo As Integer, byHoraMinuto As Integer) As Integer

        '1 Hora ou 5 Minutos = 30 Graus
        '2 Horas ou 10 Minutos = 60 Graus
        '3 Horas ou 15 Minutos = 90 Graus
        '4 Horas ou 20 Minutos = 120 Graus
        '5 Horas ou 25 Minutos = 150 Graus
        '6 Horas ou 30 Minutos = 180 Graus
        '7 Horas ou 35 Minutos = 210 Graus
        '8 Horas ou 40 Minutos = 240 Graus
        '9 Horas ou 45 Minutos = 270 Graus
        '10 Horas ou 50 Minutos = 300 Graus
        '11 Horas ou 55 Minutos = 330 Graus
        'Demais Valores = 0 Graus

        If byHoraMinuto = 1 And bytipo = 0 Or byHoraMinuto = 5 And bytipo = 1 Then
            ' And binds tighter than Or in Visual Basic, so each test reads (hour value And type
            ' 0) Or (minute value And type 1). Hours step 30 degrees each and minutes 6 each: 3
            ' hours or 15 minutes both give 90.
            RetornaGrausRotacionarPonteiroRelogio = 30
            '--------------------------------------
            fBorder = Me.brd5
            fTextBlock = Me.txt5
            '--------------------------------------
        ElseIf byHoraMinuto = 2 And bytipo = 0 Or byHoraMinuto = 10 And bytipo = 1 Then
            RetornaGrausRotacionarPonteiroRelogio = 60
            '--------------------------------------
            fBorder = Me.brd10
            fTextBlock = Me.txt10
            '--------------------------------------
        ElseIf byHoraMinuto = 3 And bytipo = 0 Or byHoraMinuto = 15 And bytipo = 1 Then
            RetornaGrausRotacionarPonteiroRelogio = 90
            '--------------------------------------
            fBorder = Me.brd15
            fTextBlock = Me.txt15
            '--------------------------------------
        ElseIf byHoraMinuto = 4 And bytipo = 0 Or byHoraMinuto = 20 And bytipo = 1 Then
            RetornaGrausRotacionarPonteiroRelogio = 120
            '--------------------------------------
            fBorder = Me.brd20
            fTextBlock = Me.txt20
            '--------------------------------------
        ElseIf byHoraMinuto = 5 And bytipo = 0 Or byHoraMinuto = 25 And bytipo = 1 Then
            RetornaGrausRotacionarPonteiroRelogio = 150
            '--------------------------------------
            fBorder = Me.brd25
            fTextBlock = Me.txt25
            '--------------------------------------
        ElseIf byHoraMinuto = 6 And bytipo = 0 Or byHoraMinuto = 30 And bytipo = 1 Then
            RetornaGrausRotacionarPonteiroRelogio = 180
            '--------------------------------------
            fBorder = Me.brd30
            fTextBlock = Me.txt30
            '--------------------------------------
        ElseIf byHoraMinuto = 7 And bytipo = 0 Or byHoraMinuto = 35 And bytipo = 1 Then
            RetornaGrausRotacionarPonteiroRelogio = 210
            '--------------------------------------
            fBorder = Me.brd35
            fTextBlock = Me.txt35
            '--------------------------------------
        ElseIf byHoraMinuto = 8 And bytipo = 0 Or byHoraMinuto = 40 And bytipo = 1 Then
            RetornaGrausRotacionarPonteiroRelogio = 240
            '--------------------------------------
            fBorder = Me.brd40
            fTextBlock = Me.txt40
            '--------------------------------------
        ElseIf byHoraMinuto = 9 And bytipo = 0 Or byHoraMinuto = 45 And bytipo = 1 Then
            RetornaGrausRotacionarPonteiroRelogio = 270
            '--------------------------------------
            fBorder = Me.brd45
            fTextBlock = Me.txt45
            '--------------------------------------
        ElseIf byHoraMinuto = 10 And bytipo = 0 Or byHoraMinuto = 50 And bytipo = 1 Then
            RetornaGrausRotacionarPonteiroRelogio = 300
            '--------------------------------------
            fBorder = Me.brd50
            fTextBlock = Me.txt50
            '--------------------------------------
        ElseIf byHoraMinuto = 11 And bytipo = 0 Or byHoraMinuto = 55 And bytipo = 1 Then
            RetornaGrausRotacionarPonteiroRelogio = 330
            '--------------------------------------
            fBorder = Me.brd55
            fTextBlock = Me.txt55
            '--------------------------------------
        Else
            ' Hours 0, 12 or 13 to 23, minutes 0 or any minute not a multiple of 5 (such as 7),
            ' and any other bytipo all land here: no rotation, and the button at the top is the
            ' one picked.
            RetornaGrausRotacionarPonteiroRelogio = 0
            '--------------------------------------
            fBorder = Me.brd60
            fTextBlock = Me.txt60
            '--------------------------------------
        End If

    End Function


    ''' <summary>
    ''' Escape closes without touching glHora or glMinuto, so the previous value stays.
    ''' </summary>
    Private Sub Relogio_KeyDown(sender As Object, e As Input.KeyEventArgs) Handles Me.KeyDown
        If e.Key = Key.Escape Then
            ' Close the window.
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' Closing by the button also leaves glHora and glMinuto unchanged.
    ''' </summary>
    Private Sub CmdFechar_Click(sender As Object, e As RoutedEventArgs)
        Me.Close()
    End Sub

    ''' <summary>
    ''' Seta Horario se For Minutos Ou Horas Passando 12 Para Horas e 0 Para Minutos
    ''' </summary>
    ''' <param name="sender">Evento Clique</param>
    ''' <param name="e">Argumento Rotedas</param>
    Private Sub Cmd60_Click(sender As Object, e As RoutedEventArgs)

        ' The top position stores 12 for hours but 0 for minutes, matching the values
        ' RetornaGrausRotacionarPonteiroRelogio sends to this button.
        If Me.pbTipo = 0 Then
            glHora = 12
        Else
            glMinuto = 00
        End If

        Me.Close()

    End Sub

    ''' <summary>
    ''' Seta Horario se For Minutos Ou Horas Passando 1 Para Horas e 5 Para Minutos
    ''' </summary>
    ''' <param name="sender">Evento Clique</param>
    ''' <param name="e">Argumento Rotedas</param>
    Private Sub Cmd5_Click(sender As Object, e As RoutedEventArgs)

        ' Each number button writes only the global for the current pbTipo and then closes, so one
        ' dialog sets a single value.
        If Me.pbTipo = 0 Then
            glHora = 01
        Else
            glMinuto = 05
        End If

        Me.Close()


    End Sub

    ''' <summary>
    ''' Seta Horario se For Minutos Ou Horas Passando 2 Para Horas e 10 Para Minutos
    ''' </summary>
    ''' <param name="sender">Evento Clique</param>
    ''' <param name="e">Argumento Rotedas</param>
    Private Sub Cmd10_Click(sender As Object, e As RoutedEventArgs)


        If Me.pbTipo = 0 Then
            glHora = 02
        Else
            glMinuto = 10
        End If

        Me.Close()


    End Sub

    ''' <summary>
    ''' Seta Horario se For Minutos Ou Horas Passando 3 Para Horas e 15 Para Minutos
    ''' </summary>
    ''' <param name="sender">Evento Clique</param>
    ''' <param name="e">Argumento Rotedas</param>
    Private Sub Cmd15_Click(sender As Object, e As RoutedEventArgs)


        If Me.pbTipo = 0 Then
            glHora = 03
        Else
            glMinuto = 15
        End If

        Me.Close()


    End Sub

    ''' <summary>
    ''' Seta Horario se For Minutos Ou Horas Passando 4 Para Horas e 20 Para Minutos
    ''' </summary>
    ''' <param name="sender">Evento Clique</param>
    ''' <param name="e">Argumento Rotedas</param>
    Private Sub Cmd20_Click(sender As Object, e As RoutedEventArgs)


        If Me.pbTipo = 0 Then
            glHora = 04
        Else
            glMinuto = 20
        End If

        Me.Close()

    End Sub

    ''' <summary>
    ''' Seta Horario se For Minutos Ou Horas Passando 5 Para Horas e 25 Para Minutos
    ''' </summary>
    ''' <param name="sender">Evento Clique</param>
    ''' <param name="e">Argumento Rotedas</param>
    Private Sub Cmd25_Click(sender As Object, e As RoutedEventArgs)


        If Me.pbTipo = 0 Then
            glHora = 05
        Else
            glMinuto = 25
        End If

        Me.Close()

    End Sub

    ''' <summary>
    ''' Seta Horario se For Minutos Ou Horas Passando 6 Para Horas e 30 Para Minutos
    ''' </summary>
    ''' <param name="sender">Evento Clique</param>
    ''' <param name="e">Argumento Rotedas</param>
    Private Sub Cmd30_Click(sender As Object, e As RoutedEventArgs)


        If Me.pbTipo = 0 Then
            glHora = 06
        Else
            glMinuto = 30
        End If

        Me.Close()

    End Sub

    ''' <summary>
    ''' Seta Horario se For Minutos Ou Horas Passando 7 Para Horas e 35 Para Minutos
    ''' </summary>
    ''' <param name="sender">Evento Clique</param>
    ''' <param name="e">Argumento Rotedas</param>
    Private Sub Cmd35_Click(sender As Object, e As RoutedEventArgs)


        If Me.pbTipo = 0 Then
            glHora = 07
        Else
            glMinuto = 35
        End If

        Me.Close()

    End Sub

    ''' <summary>
    ''' Seta Horario se For Minutos Ou Horas Passando 8 Para Horas e 40 Para Minutos
    ''' </summary>
    ''' <param name="sender">Evento Clique</param>
    ''' <param name="e">Argumento Rotedas</param>
    Private Sub Cmd40_Click(sender As Object, e As RoutedEventArgs)


        If Me.pbTipo = 0 Then
            glHora = 08
        Else
            glMinuto = 40
        End If

        Me.Close()

    End Sub

    ''' <summary>
    ''' Seta Horario se For Minutos Ou Horas Passando 9 Para Horas e 45 Para Minutos
    ''' </summary>
    ''' <param name="sender">Evento Clique</param>
    ''' <param name="e">Argumento Rotedas</param>
    Private Sub Cmd45_Click(sender As Object, e As RoutedEventArgs)


        If Me.pbTipo = 0 Then
            glHora = 09
        Else
            glMinuto = 45
        End If

        Me.Close()

    End Sub

    ''' <summary>
    ''' Seta Horario se For Minutos Ou Horas Passando 10 Para Horas e 50 Para Minutos
    ''' </summary>
    ''' <param name="sender">Evento Clique</param>
    ''' <param name="e">Argumento Rotedas</param>
    Private Sub Cmd50_Click(sender As Object, e As RoutedEventArgs)


        If Me.pbTipo = 0 Then
            glHora = 10
        Else
            glMinuto = 50
        End If

        Me.Close()

    End Sub

    ''' <summary>
    ''' Seta Horario se For Minutos Ou Horas Passando 11 Para Horas e 55 Para Minutos
    ''' </summary>
    ''' <param name="sender">Evento Clique</param>
    ''' <param name="e">Argumento Rotedas</param>
    Private Sub Cmd55_Click(sender As Object, e As RoutedEventArgs)

        If Me.pbTipo = 0 Then
            glHora = 11
        Else
            glMinuto = 55
        End If

        Me.Close()


    End Sub


End Class
