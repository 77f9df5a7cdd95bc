Imports System.IO
Imports System.Runtime.InteropServices
Imports Xunit

' One class, since WINSPOOL_DIR is one for the whole test process and xunit runs classes in parallel.
Public Class PrinterTests
    Implements IDisposable
    ''' <summary>
    ''' Each test gets its own random spool root under the temp folder.
    ''' </summary>
    Private ReadOnly spool As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    ''' <summary>
    ''' Jobs sent to printer "P1" are expected to land in this folder, while "P2" has no folder.
    ''' </summary>
    Private ReadOnly printerDir As String = Path.Combine(spool, "P1")

    Public Sub New()
        Directory.CreateDirectory(printerDir)
        ' The variable is process-wide, so every test in this class points the spool at its own
        ' root.
        Environment.SetEnvironmentVariable("WINSPOOL_DIR", spool)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' A recursive delete also removes source files that the tests write into the spool.
        Directory.Delete(spool, True)
    End Sub

    <Fact>
    Public Sub SendBytesToPrinter_SendsTheBytesAsOneRawDocument()
        ' Includes a NUL and an ESC byte to show that the data is sent raw, with no text
        ' conversion or truncation.
        Dim data As Byte() = {72, 105, 0, 27, 64, 10}
        Dim pBytes As IntPtr = Marshal.AllocHGlobal(data.Length)
        Marshal.Copy(data, 0, pBytes, data.Length)
        Try
            Assert.True(New Printer().SendBytesToPrinter("P1", pBytes, data.Length))
        Finally
            Marshal.FreeHGlobal(pBytes)
        End Try
        ' There must be exactly one file, and its name carries the job's document title.
        Dim document As String = Assert.Single(Directory.GetFiles(printerDir))
        Assert.Contains("Emissao ASO", Path.GetFileName(document))
        Assert.Equal(data, File.ReadAllBytes(document))
    End Sub

    <Fact>
    Public Sub SendFileToPrinter_LateBoundFromCreateObject_SendsTheFile()
        Dim source As String = Path.Combine(spool, "job.prn")
        Dim data As Byte() = {27, 69, 0, 255, 13, 10}
        File.WriteAllBytes(source, data)
        Dim printer As Object = CreateObject("PrinterHelper.Printer")
        Assert.True(printer.SendFileToPrinter("P1", source))
        Assert.Equal(data, File.ReadAllBytes(Assert.Single(Directory.GetFiles(printerDir))))
    End Sub

    <Fact>
    Public Sub Sending_ToAPrinterWithNoFolder_GivesFalse_AndAMissingFileThrows()
        File.WriteAllBytes(Path.Combine(spool, "job.prn"), {1, 2, 3})
        ' A printer with no folder gives False and writes nothing to P1.
        Assert.False(New Printer().SendFileToPrinter("P2", Path.Combine(spool, "job.prn")))
        Assert.Empty(Directory.GetFiles(printerDir))
        ' A missing source file throws, unlike Imprimir, which returns False.
        Assert.Throws(Of FileNotFoundException)(Function() New Printer().SendFileToPrinter("P1", Path.Combine(spool, "none.prn")))
    End Sub

    <Fact>
    Public Sub Imprimir_MissingFile_GivesFalse()
        Assert.False(New Printer().Imprimir(Path.Combine(spool, "none.pdf")))
    End Sub
End Class
