' Stand-in for the checkout scale on the serial port (no scale is attached here). It opens a
' pseudo-terminal: the program opens its other end, Porta, as the scale's serial port. Asked with
' ENQ, it answers STX, the weight in grams in five digits, ETX; "IIIII" while the weight is not
' stable. Runs on Linux (Mono) through the C library.
' Mono's SerialPort sets the modem lines (DTR, RTS) when it opens a port; a pseudo-terminal has
' none, and Mono 6.8 then fails the open. So the stand-in maps that one call of Mono's serial
' helper to a harmless one of the same library (is_baud_rate_legal, which answers 0 or 1).
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Threading

Public Class BalancaSimulada
    Implements IDisposable

    Private Const O_RDWR As Integer = 2
    Private Const O_NOCTTY As Integer = &H100
    Private Const POLLIN As Short = 1
    Private Const ENQ As Byte = 5
    Private Const STX As Byte = 2
    Private Const ETX As Byte = 3

    <StructLayout(LayoutKind.Sequential)>
    Private Structure PollFd
        Public fd As Integer
        Public events As Short
        Public revents As Short
    End Structure

    <DllImport("__Internal")> Private Shared Sub mono_dllmap_insert(assembly As IntPtr, dll As String, func As String, tdll As String, tfunc As String)
    End Sub
    <DllImport("libc", SetLastError:=True)> Private Shared Function posix_openpt(flags As Integer) As Integer
    End Function
    <DllImport("libc")> Private Shared Function grantpt(fd As Integer) As Integer
    End Function
    <DllImport("libc")> Private Shared Function unlockpt(fd As Integer) As Integer
    End Function
    <DllImport("libc")> Private Shared Function ptsname(fd As Integer) As IntPtr
    End Function
    <DllImport("libc", SetLastError:=True)> Private Shared Function open(caminho As String, flags As Integer) As Integer
    End Function
    <DllImport("libc")> Private Shared Function tcgetattr(fd As Integer, termios As Byte()) As Integer
    End Function
    <DllImport("libc")> Private Shared Sub cfmakeraw(termios As Byte())
    End Sub
    <DllImport("libc")> Private Shared Function tcsetattr(fd As Integer, acao As Integer, termios As Byte()) As Integer
    End Function
    <DllImport("libc")> Private Shared Function poll(fds As PollFd(), nfds As UInteger, timeout As Integer) As Integer
    End Function
    <DllImport("libc")> Private Shared Function read(fd As Integer, buffer As Byte(), tamanho As IntPtr) As IntPtr
    End Function
    <DllImport("libc")> Private Shared Function write(fd As Integer, buffer As Byte(), tamanho As IntPtr) As IntPtr
    End Function
    <DllImport("libc")> Private Shared Function close(fd As Integer) As Integer
    End Function

    Private ReadOnly fMestre As Integer
    Private ReadOnly fEscravo As Integer
    Private ReadOnly fLeitura As Thread
    Private fAtiva As Boolean = True

    ''' <summary>The device the program opens as the scale's serial port.</summary>
    Public ReadOnly Property Porta As String

    ''' <summary>The weight on the scale, in kg.</summary>
    Public Property Peso As Decimal

    ''' <summary>True while the weight is settling: the scale then answers "IIIII".</summary>
    Public Property Instavel As Boolean

    ''' <summary>Questions (ENQ) answered so far.</summary>
    Public ReadOnly Property Perguntas As Integer
        Get
            Return fPerguntas
        End Get
    End Property
    Private fPerguntas As Integer

    Public Sub New()
        If Type.GetType("Mono.Runtime") IsNot Nothing Then
            mono_dllmap_insert(IntPtr.Zero, "MonoPosixHelper", "set_signal", "libMonoPosixHelper.so", "is_baud_rate_legal")
        End If
        fMestre = posix_openpt(O_RDWR Or O_NOCTTY)
        If fMestre < 0 OrElse grantpt(fMestre) <> 0 OrElse unlockpt(fMestre) <> 0 Then
            Throw New InvalidOperationException("Pseudo-terminal não disponível (" & Marshal.GetLastWin32Error() & ")")
        End If
        Porta = Marshal.PtrToStringAnsi(ptsname(fMestre))
        ' This end stays open, raw, so the line keeps its settings and never hangs up between uses.
        fEscravo = open(Porta, O_RDWR Or O_NOCTTY)
        Dim lTermios(255) As Byte
        tcgetattr(fEscravo, lTermios)
        cfmakeraw(lTermios)
        tcsetattr(fEscravo, 0, lTermios)
        fLeitura = New Thread(AddressOf Atender) With {.IsBackground = True}
        fLeitura.Start()
    End Sub

    Private Sub Atender()
        Dim lBuffer(63) As Byte
        Dim lFds() As PollFd = {New PollFd With {.fd = fMestre, .events = POLLIN}}
        While fAtiva
            If poll(lFds, 1, 100) <= 0 OrElse (lFds(0).revents And POLLIN) = 0 Then Continue While
            Dim lLidos As Integer = read(fMestre, lBuffer, New IntPtr(lBuffer.Length)).ToInt32()
            For i As Integer = 0 To lLidos - 1
                If lBuffer(i) = ENQ Then Responder()
            Next
        End While
    End Sub

    Private Sub Responder()
        Dim lPeso As String = If(Instavel, "IIIII", Math.Round(Peso * 1000).ToString("00000"))
        Dim lResposta As New List(Of Byte) From {STX}
        lResposta.AddRange(Encoding.ASCII.GetBytes(lPeso))
        lResposta.Add(ETX)
        write(fMestre, lResposta.ToArray(), New IntPtr(lResposta.Count))
        Interlocked.Increment(fPerguntas)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If Not fAtiva Then Return
        fAtiva = False
        fLeitura.Join()
        close(fEscravo)
        close(fMestre)
    End Sub
End Class
