Imports System.Runtime.InteropServices
Imports System.Text

' Usage: Example PRINTER FILE TEXT
Module Example
    Sub Main(args As String())
        ' The printer object is resolved by its registered ProgID and called late-bound, so
        ' argument types are only checked at run time.
        Dim printer As Object = CreateObject("PrinterHelper.Printer")
        Dim text As Byte() = Encoding.Default.GetBytes(args(2))
        ' SendBytesToPrinter takes a pointer and a length, so the default-encoded text is copied
        ' into unmanaged memory first.
        Dim pBytes As IntPtr = Marshal.AllocCoTaskMem(text.Length)
        Marshal.Copy(text, 0, pBytes, text.Length)
        Console.WriteLine("SendBytesToPrinter: " & printer.SendBytesToPrinter(args(0), pBytes, text.Length))
        ' The buffer is freed only after the call returns.
        Marshal.FreeCoTaskMem(pBytes)
        Console.WriteLine("SendFileToPrinter: " & printer.SendFileToPrinter(args(0), args(1)))
        Console.WriteLine("Imprimir: " & printer.Imprimir(args(1)))
    End Sub
End Module
