Imports System.Runtime.InteropServices

''' <summary>
''' Sends raw bytes (ESC/POS commands and text) to a Windows printer by its name, through the print
''' spooler (winspool), with no driver formatting.
''' </summary>
Public Class RawPrinterHelper

    ''' <summary>
    ''' Sequential ANSI layout with the fields in this order is what StartDocPrinter expects for a
    ''' level-1 document info: document name, output file, data type.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Ansi)>
    Private Class DOCINFOA
        <MarshalAs(UnmanagedType.LPStr)> Public pDocName As String
        ''' <summary>
        ''' Left unset by SendBytesToPrinter_2, so it goes to the spooler as a null pointer and the
        ''' job is not redirected to a file.
        ''' </summary>
        <MarshalAs(UnmanagedType.LPStr)> Public pOutputFile As String
        <MarshalAs(UnmanagedType.LPStr)> Public pDataType As String
    End Class

    ''' <summary>
    ''' The ANSI entry point is named exactly, so the printer name goes as an LPStr; hPrinter is
    ''' ByRef because the spooler writes the opened handle into the caller's variable.
    ''' </summary>
    <DllImport("winspool.Drv", EntryPoint:="OpenPrinterA", SetLastError:=True, CharSet:=CharSet.Ansi, ExactSpelling:=True)>
    Private Shared Function OpenPrinter(<MarshalAs(UnmanagedType.LPStr)> szPrinter As String, ByRef hPrinter As IntPtr, pd As IntPtr) As Boolean
    End Function

    <DllImport("winspool.Drv", EntryPoint:="ClosePrinter", SetLastError:=True, ExactSpelling:=True)>
    Private Shared Function ClosePrinter(hPrinter As IntPtr) As Boolean
    End Function

    ''' <summary>
    ''' Level 1 tells the spooler that di is a DOCINFOA; LPStruct passes a pointer to the class
    ''' instance.
    ''' </summary>
    <DllImport("winspool.Drv", EntryPoint:="StartDocPrinterA", SetLastError:=True, CharSet:=CharSet.Ansi, ExactSpelling:=True)>
    Private Shared Function StartDocPrinter(hPrinter As IntPtr, level As Integer, <[In], MarshalAs(UnmanagedType.LPStruct)> di As DOCINFOA) As Boolean
    End Function

    <DllImport("winspool.Drv", EntryPoint:="EndDocPrinter", SetLastError:=True, ExactSpelling:=True)>
    Private Shared Function EndDocPrinter(hPrinter As IntPtr) As Boolean
    End Function

    <DllImport("winspool.Drv", EntryPoint:="StartPagePrinter", SetLastError:=True, ExactSpelling:=True)>
    Private Shared Function StartPagePrinter(hPrinter As IntPtr) As Boolean
    End Function

    <DllImport("winspool.Drv", EntryPoint:="EndPagePrinter", SetLastError:=True, ExactSpelling:=True)>
    Private Shared Function EndPagePrinter(hPrinter As IntPtr) As Boolean
    End Function

    ''' <summary>
    ''' dwWritten receives how many bytes the spooler actually took, which can be fewer than
    ''' dwCount.
    ''' </summary>
    <DllImport("winspool.Drv", EntryPoint:="WritePrinter", SetLastError:=True, ExactSpelling:=True)>
    Private Shared Function WritePrinter(hPrinter As IntPtr, pBytes As Byte(), dwCount As Integer, ByRef dwWritten As Integer) As Boolean
    End Function

    ''' <summary>Sends byBytes as one RAW document to the printer byPrinterName; True when all went.</summary>
    Public Shared Function SendBytesToPrinter_2(byPrinterName As String, byBytes As Byte()) As Boolean
        ' Holds a usable handle only after OpenPrinter returns True.
        Dim lPrinter As IntPtr
        Dim lEscritos As Integer
        ' Stays False if opening, starting the document or starting the page fails.
        Dim lOK As Boolean = False

        ' Each End or Close call runs only when its matching Open or Start succeeded, so the page,
        ' document and handle are released in reverse order even when the write fails.
        If OpenPrinter(byPrinterName, lPrinter, IntPtr.Zero) Then
            ' Data type "RAW" keeps the driver from rendering, so the ESC/POS bytes reach the
            ' printer unchanged; "Comanda" is the job name in the queue.
            If StartDocPrinter(lPrinter, 1, New DOCINFOA With {.pDocName = "Comanda", .pDataType = "RAW"}) Then
                If StartPagePrinter(lPrinter) Then
                    ' Success needs both a True result and a full count: writing 120 of 200 bytes
                    ' returns False.
                    lOK = WritePrinter(lPrinter, byBytes, byBytes.Length, lEscritos) AndAlso lEscritos = byBytes.Length
                    ' The results of the End and Close calls are ignored and do not change lOK.
                    EndPagePrinter(lPrinter)
                End If
                EndDocPrinter(lPrinter)
            End If
            ClosePrinter(lPrinter)
        End If

        Return lOK
    End Function

    ''' <summary>
    ''' Prints byMensagem, a ticket text, on the local printer glPrinter: in IBM860 as
    ''' Imprimir_TCPIP sends it, followed by the paper cut.
    ''' </summary>
    Public Shared Function EnviarMsgParaImpressora(byMensagem As String) As Boolean
        ' The cut command is appended before encoding, so text and cut go out as one job; the
        ' result is whatever SendBytesToPrinter_2 returns.
        Return SendBytesToPrinter_2(glPrinter, Text.Encoding.GetEncoding("IBM860").GetBytes(byMensagem & CortaPapel()))
    End Function

End Class
