Imports System.Runtime.InteropServices
Imports System.Drawing.Printing
Imports System.IO

<ComClass(Printer.ClassId, Printer.InterfaceId, Printer.EventsId)> _
Public Class Printer
#Region "COMGuids"
    ' These  GUIDs provide the COM identity for this class 
    ' and its COM interfaces. If you change them, existing 
    ' clients will no longer be able to access the class.
    Public Const ClassId As String = "c064a3ad-2536-41d0-b0ce-543e7412c13d"
    Public Const InterfaceId As String = "b20bf83e-8e86-4d58-8d2c-c18c5fa95b5d"
    Public Const EventsId As String = "a21ebe48-5c1b-4d36-93c0-9b45329470fb"
#End Region

    ' A creatable COM class must have a Public Sub New() 
    ' with no parameters. Otherwise, the class will not be 
    ' registered in the COM registry and cannot be created 
    ' via CreateObject.
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' The ANSI entry point with LPStr converts the printer name to the system ANSI code page, so
    ''' the name must be representable there.
    ''' </summary>
    <DllImport("winspool.Drv", EntryPoint:="OpenPrinterA", SetLastError:=True, _
               CharSet:=CharSet.Ansi, ExactSpelling:=True, _
        CallingConvention:=CallingConvention.StdCall)> _
    Public Shared Function OpenPrinter(<MarshalAs(UnmanagedType.LPStr)> ByVal szPrinter As String, _
          ByRef hPrinter As IntPtr, _
          ByVal pd As IntPtr) As Boolean
    End Function

    <DllImport("winspool.Drv", EntryPoint:="ClosePrinter", SetLastError:=True, _
               ExactSpelling:=True, CallingConvention:=CallingConvention.StdCall)> _
    Public Shared Function ClosePrinter(ByVal hPrinter As IntPtr) As Boolean
    End Function

    ''' <summary>
    ''' Level 1 makes the spooler read DocInfo as a DOC_INFO_1 layout, so the field order of DocInfo
    ''' must not change.
    ''' </summary>
    <DllImport("winspool.Drv", EntryPoint:="StartDocPrinterA", SetLastError:=True, _
               CharSet:=CharSet.Ansi, ExactSpelling:=True, _
        CallingConvention:=CallingConvention.StdCall)> _
    Public Shared Function StartDocPrinter(ByVal hPrinter As IntPtr, _
       ByVal level As Int32, _
       <[In](), MarshalAs(UnmanagedType.LPStruct)> _
        ByVal di As DocInfo) As Boolean
    End Function

    <DllImport("winspool.Drv", EntryPoint:="EndDocPrinter", SetLastError:=True, _
               ExactSpelling:=True, CallingConvention:=CallingConvention.StdCall)> _
    Public Shared Function EndDocPrinter(ByVal hPrinter As IntPtr) As Boolean
    End Function

    <DllImport("winspool.Drv", EntryPoint:="StartPagePrinter", SetLastError:=True, _
              ExactSpelling:=True, CallingConvention:=CallingConvention.StdCall)> _
    Public Shared Function StartPagePrinter(ByVal hPrinter As IntPtr) As Boolean
    End Function

    <DllImport("winspool.Drv", EntryPoint:="EndPagePrinter", SetLastError:=True, _
              ExactSpelling:=True, CallingConvention:=CallingConvention.StdCall)> _
    Public Shared Function EndPagePrinter(ByVal hPrinter As IntPtr) As Boolean
    End Function

    <DllImport("winspool.Drv", EntryPoint:="WritePrinter", SetLastError:=True, _
             ExactSpelling:=True, CallingConvention:=CallingConvention.StdCall)> _
    Public Shared Function WritePrinter(ByVal hPrinter As IntPtr, _
   ByVal pBytes As IntPtr, ByVal dwCount As Int32, _
    ByRef dwWritten As Int32) As Boolean
    End Function

    ' SendBytesToPrinter()
    ' When the function is given a printer name and an unmanaged array of 
    ' bytes, the function sends those bytes to the print queue.
    ' Returns True on success or False on failure.
    Public Function SendBytesToPrinter(ByVal szPrinterName As String, ByVal pBytes As IntPtr, ByVal dwCount As Int32) As Boolean
        Dim hPrinter As New IntPtr(0)    ' The printer handle.
        Dim dwWritten As Int32 = 0 ' Number of bytes written to the printer.
        Dim di As New DocInfo()   ' Describes your document (name, port, data type).
        Dim bSuccess As Boolean = False  ' Your success code.
        ' Set up the DocInfo structure.

        di.pDocName = "Emissao ASO"
        ' RAW makes the spooler pass the bytes to the device without driver rendering, so the data
        ' must already be in the printer's own language.
        di.pDataType = "RAW"
        ' Assume failure unless you specifically succeed.
        ' Open the printer.

        If OpenPrinter(szPrinterName.Normalize(), hPrinter, IntPtr.Zero) Then
            ' Start a document.
            If StartDocPrinter(hPrinter, 1, di) Then
                ' Start a page.
                If StartPagePrinter(hPrinter) Then
                    ' Write your printer-specific bytes to the printer.
                    bSuccess = WritePrinter(hPrinter, pBytes, dwCount, dwWritten)
                    ' Each End or Close call runs only when its matching Start or Open succeeded,
                    ' and it runs even when WritePrinter fails, so the job and handle are not left
                    ' open.
                    EndPagePrinter(hPrinter)
                End If
                EndDocPrinter(hPrinter)
            End If
            ClosePrinter(hPrinter)
        End If
        Return bSuccess
    End Function ' SendBytesToPrinter()

    ' SendFileToPrinter()
    ' When the function is given a file name and a printer name, 
    ' the function reads the contents of the file and sends the
    ' contents to the printer.
    ' Presumes that the file contains printer-ready data.
    ' Shows how to use the SendBytesToPrinter function.
    ' Returns True on success or False on failure.
    Public Function SendFileToPrinter(ByVal szPrinterName As String, ByVal szFileName As String) As Boolean
        ' A missing file throws here instead of returning False; this method catches nothing.
        Dim fs As New FileStream(szFileName, FileMode.Open)
        ' Create a BinaryReader on the file.
        Dim br As New BinaryReader(fs)
        Try
            Dim bytes As Byte()
            Dim bSuccess As Boolean = False
            ' Your unmanaged pointer.
            Dim pUnmanagedBytes As New IntPtr(0)
            Dim nLength As Integer
            ' WritePrinter takes an Int32 count, so a file larger than Int32.MaxValue bytes throws
            ' before any data is sent.
            nLength = Convert.ToInt32(fs.Length)
            ' Read the contents of the file into the array.
            bytes = br.ReadBytes(nLength)
            ' Release the file once its contents have been read.
            br.Close()
            ' Allocate some unmanaged memory for those bytes.
            pUnmanagedBytes = Marshal.AllocCoTaskMem(nLength)
            ' Copy the managed byte array into the unmanaged array.
            Marshal.Copy(bytes, 0, pUnmanagedBytes, nLength)
            ' Send the unmanaged bytes to the printer.
            bSuccess = SendBytesToPrinter(szPrinterName, pUnmanagedBytes, nLength)
            ' Free the unmanaged memory that you allocated earlier.
            Marshal.FreeCoTaskMem(pUnmanagedBytes)
            Return bSuccess
        Finally
            ' Sizing or reading can throw before the Close above, so the file is released here too.
            br.Close()
        End Try
    End Function ' SendFileToPrinter()


    Public Function Imprimir(ByVal urlFile As String) As Boolean
        Try
            Dim settings As New PrinterSettings()
            ' This A4 setting reaches the printing program only as the text placed in Arguments;
            ' whether that program reads it depends on the program.
            settings.DefaultPageSettings.PaperSize.RawKind = PaperKind.A4
            Dim imprimi As New System.Diagnostics.Process()
            ' With the "print" verb, Windows prints the file through the program associated with
            ' its type, so a type that has no print verb fails at Start.
            imprimi.StartInfo.FileName = urlFile
            imprimi.StartInfo.WindowStyle = System.Diagnostics.ProcessWindowStyle.Hidden
            imprimi.StartInfo.Verb = "print"
            imprimi.StartInfo.Arguments = settings.DefaultPageSettings.ToString()
            imprimi.StartInfo.CreateNoWindow = True
            imprimi.Start()
            ' Releases the Process object's handle; the started program runs on.
            imprimi.Dispose()
            ' True means only that the process started; the printing itself is not awaited or
            ' checked.
            Return True
        Catch ex As Exception
            ' Any exception, such as a missing file or no association, becomes False and its
            ' detail is dropped.
            Return False
        End Try
    End Function

    ' When structures are passed into unmanaged code, they must be marked
    ' as [StructLayout(LayoutKind.Sequential)] so the memory is laid out
    ' for the called function.
    <StructLayout(LayoutKind.Sequential)> _
    Public Class DocInfo
        ' Define these elements as strings.
        <MarshalAs(UnmanagedType.LPStr)> Public pDocName As String
        ''' <summary>
        ''' Left as Nothing, this marshals as a null pointer, so the job goes to the printer's port
        ''' rather than to a file.
        ''' </summary>
        <MarshalAs(UnmanagedType.LPStr)> Public pOutputFile As String
        <MarshalAs(UnmanagedType.LPStr)> Public pDataType As String
    End Class ' DocInfo
End Class
