' Stand-in for MessagingToolkit.Barcode (BarcodeEncoder, BarcodeFormat and
' QRCode.Decoder.ErrorCorrectionLevel), a third-party barcode library that cannot be had here.
' The encoding itself is handed on to ZXing.Net; this class keeps the settings the program makes
' and draws the symbol with its ForeColor and BackColor.
Imports System.Drawing

Namespace MessagingToolkit.Barcode

    ''' <summary>Symbologies the program asks for; it passes the number 33 for QR Code.</summary>
    Public Enum BarcodeFormat
        QRCode = 33
    End Enum

    Public Class BarcodeEncoder

        Public Property BackColor As Color = Color.White
        Public Property ForeColor As Color = Color.Black
        ''' <summary>Encoding of the text inside the symbol, e.g. "UTF-8".</summary>
        Public Property CharacterSet As String = ""
        Public Property ErrorCorrectionLevel As QRCode.Decoder.ErrorCorrectionLevel = QRCode.Decoder.ErrorCorrectionLevel.M
        ''' <summary>Blank modules around the symbol.</summary>
        Public Property QuietZone As Integer = 4
        ''' <summary>Size asked for, in pixels; the symbol is scaled by whole modules to fit inside it.</summary>
        Public Property Width As Integer
        Public Property Height As Integer

        ''' <summary>Draws content as a barcode of the given format.</summary>
        Public Function Encode(format As BarcodeFormat, content As String) As Bitmap
            Dim lEscritor As New ZXing.BarcodeWriter() With {
                .Renderer = New ZXing.Rendering.BitmapRenderer() With {.Foreground = ForeColor, .Background = BackColor}
            }

            Select Case format
                Case BarcodeFormat.QRCode
                    Dim lOpcoes As New ZXing.QrCode.QrCodeEncodingOptions() With {
                        .Width = Width,
                        .Height = Height,
                        .Margin = QuietZone,
                        .ErrorCorrection = NivelZXing(ErrorCorrectionLevel)
                    }
                    If Not String.IsNullOrEmpty(CharacterSet) Then lOpcoes.CharacterSet = CharacterSet
                    lEscritor.Format = ZXing.BarcodeFormat.QR_CODE
                    lEscritor.Options = lOpcoes
                Case Else
                    Throw New NotSupportedException("Formato de código de barras não suportado: " & CInt(format).ToString())
            End Select

            Return lEscritor.Write(If(content, ""))
        End Function

        Private Shared Function NivelZXing(byNivel As QRCode.Decoder.ErrorCorrectionLevel) As ZXing.QrCode.Internal.ErrorCorrectionLevel
            Select Case byNivel
                Case QRCode.Decoder.ErrorCorrectionLevel.M
                    Return ZXing.QrCode.Internal.ErrorCorrectionLevel.M
                Case Else
                    Throw New NotSupportedException("Nível de correção de erro não suportado: " & CInt(byNivel).ToString())
            End Select
        End Function

    End Class

End Namespace

Namespace MessagingToolkit.Barcode.QRCode.Decoder

    ''' <summary>QR Code error correction level (M: about 15% of the symbol can be restored).</summary>
    Public Enum ErrorCorrectionLevel
        M
    End Enum

End Namespace
