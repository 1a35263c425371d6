/*
 * Drives a Windows COM port through kernel32 calls, with handles held as ints. The properties only
 * store settings, and Open turns them into a DCB mode string and time-outs on a freshly opened
 * handle. Read and Write branch on WorkingMode. The overlapped branch goes through
 * pHandleOverlappedRead and pHandleOverlappedWrite, which copy an OVERLAPPED into unmanaged
 * memory, pin the buffer and release both afterwards, either through pEndOverlappedRead or inline.
 * AsyncRead and AsyncWrite park their argument in a field and start a thread running _R or _W, and
 * results come back through the DataReceived and TxCompleted events. WorkingMode and the line
 * settings must be set before Open, and Open must succeed before any I/O.
 */
using System;
using System.Data;
using System.Diagnostics;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Text;
using System.Threading;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;

namespace MelsaZo
{
	public partial class Driver
	{
		/// <summary>
		/// Serial port over raw Win32 calls. The handle is an int and -1 means closed. Reads and
		/// writes are synchronous unless WorkingMode is Overlapped.
		/// </summary>
		public class Rs232
		{
		    /// <summary>
		    /// Open calls this after GetCommState, so the DCB starts from the port's current state
		    /// before the mode string is applied.
		    /// </summary>
		    [DllImport("kernel32.dll", EntryPoint = "BuildCommDCB")]
		    private static extern int BuildCommDCB(string lpDef, ref Driver.Rs232.DCB lpDCB);
		    
		    [DllImport("kernel32.dll", EntryPoint = "ClearCommError")]
		    private static extern int ClearCommError(int hFile, int lpErrors, int l);
		    
		    [DllImport("kernel32.dll", EntryPoint = "CloseHandle")]
		    private static extern int CloseHandle(int hObject);
		    
		    [DllImport("kernel32.dll", EntryPoint = "CreateEvent")]
		    private static extern int CreateEvent(int lpEventAttributes, int bManualReset, int bInitialState, [MarshalAs(UnmanagedType.LPStr)] string lpName);
		    
		    [DllImport("kernel32.dll", EntryPoint = "CreateFile")]
		    private static extern int CreateFile([MarshalAs(UnmanagedType.LPStr)] string lpFileName, int dwDesiredAccess, int dwShareMode, int lpSecurityAttributes, int dwCreationDisposition, int dwFlagsAndAttributes, int hTemplateFile);
		    
		    [DllImport("kernel32.dll", EntryPoint = "EscapeCommFunction")]
		    private static extern bool EscapeCommFunction(int hFile, int ifunc);
		    
		    [DllImport("kernel32.dll", EntryPoint = "FormatMessage")]
		    private static extern int FormatMessage(int dwFlags, int lpSource, int dwMessageId, int dwLanguageId, [MarshalAs(UnmanagedType.LPStr)] string lpBuffer, int nSize, int Arguments);
		    
		    /// <summary>
		    /// The StringBuilder overload lets the call write the message text into managed memory;
		    /// pErr2Text uses this one.
		    /// </summary>
		    [DllImport("kernel32", EntryPoint = "FormatMessageA", CharSet = CharSet.Ansi, SetLastError = true, ExactSpelling = true)]
		    private static extern int FormatMessage(int dwFlags, int lpSource, int dwMessageId, int dwLanguageId, StringBuilder lpBuffer, int nSize, int Arguments);
		    
		    [DllImport("kernel32.dll", EntryPoint = "GetCommModemStatus")]
		    public static extern bool GetCommModemStatus(int hFile, ref int lpModemStatus);
		    
		    [DllImport("kernel32.dll", EntryPoint = "GetCommState")]
		    private static extern int GetCommState(int hCommDev, ref Driver.Rs232.DCB lpDCB);
		    
		    [DllImport("kernel32.dll", EntryPoint = "GetCommTimeouts")]
		    private static extern int GetCommTimeouts(int hFile, ref Driver.Rs232.COMMTIMEOUTS lpCommTimeouts);
		    
		    [DllImport("kernel32.dll", EntryPoint = "GetLastError")]
		    private static extern int GetLastError();
		    
		    [DllImport("kernel32.dll", EntryPoint = "GetOverlappedResult")]
		    private static extern int GetOverlappedResult(int hFile, ref Driver.Rs232.OVERLAPPED lpOverlapped, ref int lpNumberOfBytesTransferred, int bWait);
		    
		    /// <summary>
		    /// This overload takes the unmanaged OVERLAPPED blocks that the overlapped read and
		    /// write paths allocate.
		    /// </summary>
		    [DllImport("kernel32.dll", EntryPoint = "GetOverlappedResult")]
		    private static extern int GetOverlappedResult(int hFile, IntPtr lpOverlapped, ref int lpNumberOfBytesTransferred, int bWait);
		    
		    [DllImport("kernel32.dll", EntryPoint = "PurgeComm")]
		    private static extern int PurgeComm(int hFile, int dwFlags);
		    
		    /// <summary>
		    /// The by-ref OVERLAPPED overload is what non-overlapped Read calls, with a zeroed
		    /// struct.
		    /// </summary>
		    [DllImport("kernel32.dll", EntryPoint = "ReadFile")]
		    private static extern int ReadFile(int hFile, byte[] Buffer, int nNumberOfBytesToRead, ref int lpNumberOfBytesRead, ref Driver.Rs232.OVERLAPPED lpOverlapped);
		    
		    /// <summary>
		    /// The IntPtr overload is used for overlapped reads, so the OVERLAPPED stays at a fixed
		    /// address after the call returns.
		    /// </summary>
		    [DllImport("kernel32.dll", EntryPoint = "ReadFile")]
		    private static extern int ReadFile(int hFile, byte[] Buffer, int nNumberOfBytesToRead, ref int lpNumberOfBytesRead, IntPtr lpOverlapped);
		    
		    [DllImport("kernel32.dll", EntryPoint = "SetCommTimeouts")]
		    private static extern int SetCommTimeouts(int hFile, ref Driver.Rs232.COMMTIMEOUTS lpCommTimeouts);
		    
		    [DllImport("kernel32.dll", EntryPoint = "SetCommState")]
		    private static extern int SetCommState(int hCommDev, ref Driver.Rs232.DCB lpDCB);
		    
		    [DllImport("kernel32.dll", EntryPoint = "SetupComm")]
		    private static extern int SetupComm(int hFile, int dwInQueue, int dwOutQueue);
		    
		    [DllImport("kernel32.dll", EntryPoint = "SetCommMask")]
		    private static extern int SetCommMask(int hFile, int lpEvtMask);
		    
		    [DllImport("kernel32.dll", EntryPoint = "WaitCommEvent")]
		    private static extern int WaitCommEvent(int hFile, ref Driver.Rs232.EventMasks Mask, ref Driver.Rs232.OVERLAPPED lpOverlap);
		    
		    /// <summary>
		    /// Returns WAIT_OBJECT_0 when the event is signalled and WAIT_TIMEOUT when the given
		    /// milliseconds pass; INFINITE waits without a limit.
		    /// </summary>
		    [DllImport("kernel32.dll", EntryPoint = "WaitForSingleObject")]
		    private static extern int WaitForSingleObject(int hHandle, int dwMilliseconds);
		    
		    [DllImport("kernel32.dll", EntryPoint = "WriteFile")]
		    private static extern int WriteFile(int hFile, byte[] Buffer, int nNumberOfBytesToWrite, ref int lpNumberOfBytesWritten, ref Driver.Rs232.OVERLAPPED lpOverlapped);
		    
		    [DllImport("kernel32.dll", EntryPoint = "WriteFile")]
		    private static extern int WriteFile(int hFile, byte[] Buffer, int nNumberOfBytesToWrite, ref int lpNumberOfBytesWritten, IntPtr lpOverlapped);
		    
		    /// <summary>
		    /// Pack = 1 places the fields back to back with no padding between them.
		    /// </summary>
		    [StructLayout(LayoutKind.Sequential, Pack = 1)]
		    private struct COMMCONFIG
		    {
		        public int dwSize;
		        public short wVersion;
		        public short wReserved;
		        public Driver.Rs232.DCB dcbx;
		        public int dwProviderSubType;
		        public int dwProviderOffset;
		        public int dwProviderSize;
		        public byte wcProviderData;
		    }
		    
		    /// <summary>
		    /// Five ints in Win32 order; pSetTimeout fills every field before passing the struct
		    /// on.
		    /// </summary>
		    [StructLayout(LayoutKind.Sequential, Pack = 1)]
		    private struct COMMTIMEOUTS
		    {
		        public int ReadIntervalTimeout;
		        public int ReadTotalTimeoutMultiplier;
		        public int ReadTotalTimeoutConstant;
		        public int WriteTotalTimeoutMultiplier;
		        public int WriteTotalTimeoutConstant;
		    }
		    
		    /// <summary>
		    /// Bits1 holds the DCB flag bits packed into one int. Open fills this struct only
		    /// through GetCommState and BuildCommDCB.
		    /// </summary>
		    [StructLayout(LayoutKind.Sequential, Pack = 1)]
		    private struct DCB
		    {
		        public int DCBlength;
		        public int BaudRate;
		        public int Bits1;
		        public short wReserved;
		        public short XonLim;
		        public short XoffLim;
		        public byte ByteSize;
		        public byte Parity;
		        public byte StopBits;
		        public byte XonChar;
		        public byte XoffChar;
		        public byte ErrorChar;
		        public byte EofChar;
		        public byte EvtChar;
		        public short wReserved2;
		    }
		    
		    /// <summary>
		    /// Five packed ints, so Marshal.SizeOf gives 20 bytes for the unmanaged copies. Only
		    /// hEvent is set by this code; the system fills the rest.
		    /// </summary>
		    [StructLayout(LayoutKind.Sequential, Pack = 1)]
		    public struct OVERLAPPED
		    {
		        public int Internal;
		        public int InternalHigh;
		        public int Offset;
		        public int OffsetHigh;
		        public int hEvent;
		    }
		    
		    /// <summary>
		    /// Open uses these values 0 to 3 as an index into "NOEM", so reordering the members
		    /// changes the parity that is sent.
		    /// </summary>
		    public enum DataParity : int
		    {
		        Parity_None,
		        Pariti_Odd,
		        Parity_Even,
		        Parity_Mark
		    }
		    
		    /// <summary>
		    /// Open writes the int value straight into "stop=", so 1 and 2 are the stop-bit counts
		    /// themselves.
		    /// </summary>
		    public enum DataStopBit : int
		    {
		        StopBit_1 = 1,
		        StopBit_2
		    }
		    
		    /// <summary>
		    /// Each value is a distinct power of two, so the flags can be OR-ed into one mask.
		    /// </summary>
		    [Flags]
		    public enum EventMasks : int
		    {
		        Break = 64,
		        ClearToSend = 8,
		        DataSetReady = 16,
		        RXFlag = 2,
		        ReceiveLine = 32,
		        Ring = 256,
		        RxChar = 1,
		        StatusError = 128,
		        TxBufferEmpty = 4
		    }
		    
		    /// <summary>
		    /// Function codes that the Dtr and Rts setters pass to EscapeCommFunction.
		    /// </summary>
		    private enum Lines : int
		    {
		        ClearBreak = 9,
		        ClearDtr = 6,
		        ClearRts = 4,
		        ResetDev = 7,
		        SetBreak = 8,
		        SetDtr = 5,
		        SetRts = 3
		    }
		    
		    public enum Mode : int
		    {
		        NonOverlapped,
		        Overlapped
		    }
		    
		    /// <summary>
		    /// Bits of the word returned by GetCommModemStatus; CheckLineStatus tests one of them
		    /// with AND.
		    /// </summary>
		    [Flags]
		    public enum ModemStatusBits : int
		    {
		        CarrierDetect = 128,
		        ClearToSendOn = 16,
		        DataSetReadyOn = 32,
		        RingIndicatorOn = 64
		    }
		    
		    /// <summary>
		    /// The same values as the PURGE_ constants further down, which are what the calls
		    /// actually pass.
		    /// </summary>
		    private enum PurgeBuffers : int
		    {
		        RXAbort = 2,
		        RXClear = 8,
		        TxAbort = 1,
		        TxClear = 4
		    }
		    
		    public delegate void CommEventEventHandler(Driver.Rs232 Source, Driver.Rs232.EventMasks Mask);
		    /// <summary>
		    /// Handlers receive mabtRxBuf itself, the same array that InputStream returns.
		    /// </summary>
		    public delegate void DataReceivedEventHandler(Driver.Rs232 Source, byte[] DataBuffer);
		    public delegate void TxCompletedEventHandler(Driver.Rs232 Source);
		    
		    /// <summary>
		    /// Derives from CIOChannelException, so a catch for the base type also receives
		    /// time-outs. Read rethrows this type without wrapping it.
		    /// </summary>
		    public class IOTimeoutException : Driver.Rs232.CIOChannelException
		    {
		        public IOTimeoutException(string Message) : base(Message)
		        {
		        }
		        public IOTimeoutException(string Message, Exception InnerException) : base(Message, InnerException)
		        {
		        }
		    }
		    
		    /// <summary>
		    /// Open wraps every failure inside its try block in this type.
		    /// </summary>
		    public class CIOChannelException : ApplicationException
		    {
		        public CIOChannelException(string Message) : base(Message)
		        {
		        }
		        public CIOChannelException(string Message, Exception InnerException) : base(Message, InnerException)
		        {
		        }
		    }
		    
		    /// <summary>
		    /// Backing delegates for the three events; the overlapped read and write paths invoke
		    /// them directly.
		    /// </summary>
		    private Driver.Rs232.DataReceivedEventHandler DataReceivedEvent;
		    private Driver.Rs232.CommEventEventHandler CommEventEvent;
		    private Driver.Rs232.TxCompletedEventHandler TxCompletedEvent;
		    /// <summary>
		    /// Handle of the open port, or INVALID_HANDLE_VALUE while closed. Read, Write and the
		    /// line members check it before any call.
		    /// </summary>
		    private int mhRS;
		    private int miPort;
		    /// <summary>
		    /// Milliseconds used both as the read total time-out and as the wait limit for
		    /// overlapped reads.
		    /// </summary>
		    private int miTimeout;
		    private int miBaudRate;
		    private Driver.Rs232.DataParity meParity;
		    private Driver.Rs232.DataStopBit meStopBit;
		    private int miDataBit;
		    private int miBufferSize;
		    /// <summary>
		    /// Replaced on each Read. In overlapped mode it is trimmed to the bytes received.
		    /// </summary>
		    private byte[] mabtRxBuf;
		    private Driver.Rs232.Mode meMode;
		    /// <summary>
		    /// True while an overlapped read is pending. The next pHandleOverlappedRead then starts
		    /// no new read and waits on the old one instead.
		    /// </summary>
		    private bool mbWaitOnRead;
		    /// <summary>
		    /// Set for the duration of pHandleOverlappedWrite; AsyncWrite refuses to start while it
		    /// is true.
		    /// </summary>
		    private bool mbWaitOnWrite;
		    private bool mbWriteErr;
		    /// <summary>
		    /// Template copied into mpOverlapped before each read; later code reads back only its
		    /// hEvent.
		    /// </summary>
		    private Driver.Rs232.OVERLAPPED muOverlapped;
		    /// <summary>
		    /// Template for overlapped writes, used the same way with a local unmanaged copy.
		    /// </summary>
		    private Driver.Rs232.OVERLAPPED muOverlappedW;
		    private Driver.Rs232.OVERLAPPED muOverlappedE;
		    /// <summary>
		    /// The pending overlapped read's OVERLAPPED, in unmanaged memory, and the pin of the
		    /// buffer it fills: the system writes into both after ReadFile returns.
		    /// </summary>
		    private IntPtr mpOverlapped;
		    /// <summary>
		    /// Pin on mabtRxBuf for the pending read; pEndOverlappedRead frees it.
		    /// </summary>
		    private GCHandle mhRxBuf;
		    /// <summary>
		    /// Hands the AsyncWrite buffer to _W, because ThreadStart takes no argument. Each call
		    /// overwrites it.
		    /// </summary>
		    private byte[] mabtTmpTxBuf;
		    /// <summary>
		    /// Holds the thread most recently started by AsyncRead or AsyncWrite.
		    /// </summary>
		    private Thread moThreadTx;
		    private Thread moThreadRx;
		    /// <summary>
		    /// Byte count handed from AsyncRead to _R, overwritten by each call.
		    /// </summary>
		    private int miTmpBytes2Read;
		    private Driver.Rs232.EventMasks meMask;
		    /// <summary>
		    /// The PURGE_ values are OR-ed together, for example RXCLEAR | TXCLEAR = 8 | 4 = 12.
		    /// </summary>
		    private const int PURGE_RXABORT = 2;
		    private const int PURGE_RXCLEAR = 8;
		    private const int PURGE_TXABORT = 1;
		    private const int PURGE_TXCLEAR = 4;
		    /// <summary>
		    /// GENERIC_READ and GENERIC_WRITE together give -1073741824, the access value passed to
		    /// CreateFile in Open.
		    /// </summary>
		    private const int GENERIC_READ = -2147483648;
		    private const int GENERIC_WRITE = 1073741824;
		    private const int OPEN_EXISTING = 3;
		    private const int INVALID_HANDLE_VALUE = -1;
		    private const int IO_BUFFER_SIZE = 1024;
		    /// <summary>
		    /// Has the same bit as GENERIC_WRITE, but it goes into the flags argument of
		    /// CreateFile, not the access argument.
		    /// </summary>
		    private const int FILE_FLAG_OVERLAPPED = 1073741824;
		    /// <summary>
		    /// When ReadFile or WriteFile returns 0 with this error, the overlapped operation has
		    /// started rather than failed.
		    /// </summary>
		    private const int ERROR_IO_PENDING = 997;
		    private const int WAIT_OBJECT_0 = 0;
		    /// <summary>
		    /// Reported by GetOverlappedResult while the operation has not finished yet.
		    /// </summary>
		    private const int ERROR_IO_INCOMPLETE = 996;
		    private const int WAIT_TIMEOUT = 258;
		    private const int INFINITE = -1;
		    
		    /// <summary>
		    /// Synchronized accessors lock on the instance. The events themselves are raised on
		    /// whichever thread runs Read or Write, including the threads that AsyncRead and
		    /// AsyncWrite start.
		    /// </summary>
		    public event Driver.Rs232.TxCompletedEventHandler TxCompleted
		    {
		        [MethodImpl(MethodImplOptions.Synchronized)]
		        add
		        {
		            this.TxCompletedEvent += value;
		        }
		        [MethodImpl(MethodImplOptions.Synchronized)]
		        remove
		        {
		            this.TxCompletedEvent -= value;
		        }
		    }
		    
		    public event Driver.Rs232.CommEventEventHandler CommEvent
		    {
		        [MethodImpl(MethodImplOptions.Synchronized)]
		        add
		        {
		            this.CommEventEvent += value;
		        }
		        [MethodImpl(MethodImplOptions.Synchronized)]
		        remove
		        {
		            this.CommEventEvent -= value;
		        }
		    }
		    
		    public event Driver.Rs232.DataReceivedEventHandler DataReceived
		    {
		        [MethodImpl(MethodImplOptions.Synchronized)]
		        add
		        {
		            this.DataReceivedEvent += value;
		        }
		        [MethodImpl(MethodImplOptions.Synchronized)]
		        remove
		        {
		            this.DataReceivedEvent -= value;
		        }
		    }
		    
		    /// <summary>
		    /// Defaults to COM1 at 9600 baud, 8 data bits, no parity, 1 stop bit and a 1000 ms
		    /// time-out; the port stays closed until Open.
		    /// </summary>
		    public Rs232()
		    {
		        this.mhRS = INVALID_HANDLE_VALUE;
		        this.miPort = 1;
		        this.miTimeout = 1000;
		        this.miBaudRate = 9600;
		        this.meParity = DataParity.Parity_None;
		        this.meStopBit = DataStopBit.StopBit_1;
		        this.miDataBit = 8;
		        // Also the driver queue size given to SetupComm and the read length used when Read
		        // is given 0.
		        this.miBufferSize = 512;
		    }
		    
		    public int BaudRate
		    {
		        get
		        {
		            return this.miBaudRate;
		        }
		        set
		        {
		            this.miBaudRate = value;
		        }
		    }
		    
		    public int BufferSize
		    {
		        get
		        {
		            return this.miBufferSize;
		        }
		        set
		        {
		            this.miBufferSize = value;
		        }
		    }
		    
		    public int DataBit
		    {
		        get
		        {
		            return this.miDataBit;
		        }
		        set
		        {
		            this.miDataBit = value;
		        }
		    }
		    
		    /// <summary>
		    /// Write-only. While the port is closed, setting it does nothing.
		    /// </summary>
		    public bool Dtr
		    {
		        set
		        {
		            if (this.mhRS != INVALID_HANDLE_VALUE)
		            {
		                if (value)
		                {
		                    Driver.Rs232.EscapeCommFunction(this.mhRS, (int)Driver.Rs232.Lines.SetDtr);
		                }
		                else
		                {
		                    Driver.Rs232.EscapeCommFunction(this.mhRS, (int)Driver.Rs232.Lines.ClearDtr);
		                }
		            }
		        }
		    }
		    
		    /// <summary>
		    /// Returns the field itself, so the caller and DataReceived handlers share one array
		    /// until the next Read replaces it.
		    /// </summary>
		    public virtual byte[] InputStream
		    {
		        get
		        {
		            return this.mabtRxBuf;
		        }
		    }
		    
		    /// <summary>
		    /// Bytes above 127 decode as '?'. Before the first Read the array is null, and
		    /// GetString throws ArgumentNullException.
		    /// </summary>
		    public virtual string InputStreamString
		    {
		        get
		        {
		            ASCIIEncoding encoding = new ASCIIEncoding();
		            return encoding.GetString(this.InputStream);
		        }
		    }
		    
		    public bool IsOpen
		    {
		        get
		        {
		            return this.mhRS != INVALID_HANDLE_VALUE;
		        }
		    }
		    
		    /// <summary>
		    /// Throws if the port is closed or the call fails; otherwise casts the raw status bits
		    /// to the flags enum.
		    /// </summary>
		    public Driver.Rs232.ModemStatusBits ModemStatus
		    {
		        get
		        {
		            if (this.mhRS == INVALID_HANDLE_VALUE)
		            {
		                throw new ApplicationException("Please initialize and open port before using this method");
		            }
		            int status = 0;
		            if (!Driver.Rs232.GetCommModemStatus(this.mhRS, ref status))
		            {
		                throw new ApplicationException("Unable to get modem status");
		            }
		            return (Driver.Rs232.ModemStatusBits)status;
		        }
		    }
		    
		    public Driver.Rs232.DataParity Parity
		    {
		        get
		        {
		            return this.meParity;
		        }
		        set
		        {
		            this.meParity = value;
		        }
		    }
		    
		    public int Port
		    {
		        get
		        {
		            return this.miPort;
		        }
		        set
		        {
		            this.miPort = value;
		        }
		    }
		    
		    /// <summary>
		    /// Same pattern as Dtr, using the RTS codes.
		    /// </summary>
		    public bool Rts
		    {
		        set
		        {
		            if (this.mhRS != INVALID_HANDLE_VALUE)
		            {
		                if (value)
		                {
		                    Driver.Rs232.EscapeCommFunction(this.mhRS, (int)Driver.Rs232.Lines.SetRts);
		                }
		                else
		                {
		                    Driver.Rs232.EscapeCommFunction(this.mhRS, (int)Driver.Rs232.Lines.ClearRts);
		                }
		            }
		        }
		    }
		    
		    public Driver.Rs232.DataStopBit StopBit
		    {
		        get
		        {
		            return this.meStopBit;
		        }
		        set
		        {
		            this.meStopBit = value;
		        }
		    }
		    
		    /// <summary>
		    /// Also bounds how long each overlapped read waits before throwing IOTimeoutException.
		    /// </summary>
		    public virtual int Timeout
		    {
		        get
		        {
		            return this.miTimeout;
		        }
		        set
		        {
		            // 0 becomes 500 ms; the new value is applied at once if the port is open,
		            // otherwise at the next Open.
		            this.miTimeout = value == 0 ? 500 : value;
		            this.pSetTimeout();
		        }
		    }
		    
		    /// <summary>
		    /// Changing this after Open switches the path Read and Write take, but not the flag the
		    /// handle was opened with.
		    /// </summary>
		    public Driver.Rs232.Mode WorkingMode
		    {
		        get
		        {
		            return this.meMode;
		        }
		        set
		        {
		            this.meMode = value;
		        }
		    }
		    
		    /// <summary>
		    /// Thread entry for AsyncRead. It reads miTmpBytes2Read bytes, the count stored just
		    /// before the thread starts.
		    /// </summary>
		    public void _R()
		    {
		        this.Read(this.miTmpBytes2Read);
		    }
		    
		    /// <summary>
		    /// Thread entry for AsyncWrite. It sends mabtTmpTxBuf, stored just before the thread
		    /// starts.
		    /// </summary>
		    public void _W()
		    {
		        this.Write(this.mabtTmpTxBuf);
		    }
		    
		    /// <summary>
		    /// Runs Read on a new thread; the result arrives only through DataReceived.
		    /// </summary>
		    public void AsyncRead(int Bytes2Read)
		    {
		        if (this.meMode != Driver.Rs232.Mode.Overlapped)
		        {
		            throw new ApplicationException("Async Methods allowed only when WorkingMode=Overlapped");
		        }
		        this.miTmpBytes2Read = Bytes2Read;
		        this.moThreadTx = new Thread(new ThreadStart(this._R));
		        this.moThreadTx.Start();
		    }
		    
		    public void AsyncWrite(byte[] Buffer)
		    {
		        if (this.meMode != Driver.Rs232.Mode.Overlapped)
		        {
		            throw new ApplicationException("Async Methods allowed only when WorkingMode=Overlapped");
		        }
		        // Refuses while an earlier overlapped write is between its start and its cleanup.
		        if (this.mbWaitOnWrite)
		        {
		            throw new ApplicationException("Unable to send message because of pending transmission.");
		        }
		        this.mabtTmpTxBuf = Buffer;
		        this.moThreadTx = new Thread(new ThreadStart(this._W));
		        this.moThreadTx.Start();
		    }
		    
		    /// <summary>
		    /// Encodes the string as ASCII before sending.
		    /// </summary>
		    public void AsyncWrite(string Buffer)
		    {
		        ASCIIEncoding encoding = new ASCIIEncoding();
		        byte[] bytes = encoding.GetBytes(Buffer);
		        this.AsyncWrite(bytes);
		    }
		    
		    /// <summary>
		    /// For example, a status of 48 (CTS 16 + DSR 32) with Line DataSetReadyOn (32) gives 32
		    /// and returns true. With RingIndicatorOn (64) the AND gives 0 and it returns false.
		    /// </summary>
		    public bool CheckLineStatus(Driver.Rs232.ModemStatusBits Line)
		    {
		        return Convert.ToBoolean((int)this.ModemStatus & (int)Line);
		    }
		    
		    /// <summary>
		    /// Clears only the driver's receive queue; mabtRxBuf keeps its contents.
		    /// </summary>
		    public void ClearInputBuffer()
		    {
		        if (this.mhRS != INVALID_HANDLE_VALUE)
		        {
		            Driver.Rs232.PurgeComm(this.mhRS, PURGE_RXCLEAR);
		        }
		    }
		    
		    /// <summary>
		    /// A second call sees -1 and does nothing.
		    /// </summary>
		    public void Close()
		    {
		        if (this.mhRS != INVALID_HANDLE_VALUE)
		        {
		            Driver.Rs232.CloseHandle(this.mhRS);
		            this.mhRS = INVALID_HANDLE_VALUE;
		        }
		    }
		    
		    /// <summary>
		    /// Opens COMn without sharing, builds the DCB from the stored settings, sizes the
		    /// queues and sets time-outs. All failures close the port again and are rethrown as
		    /// CIOChannelException.
		    /// </summary>
		    public void Open()
		    {
		        Driver.Rs232.DCB dcb = default(Driver.Rs232.DCB);
		        int errors = 0;
		        // The overlapped flag is chosen at open time, so WorkingMode must be set before
		        // Open.
		        int flags = this.meMode == Driver.Rs232.Mode.Overlapped ? FILE_FLAG_OVERLAPPED : 0;
		        // Port 0 or below skips the try block, so that error is a plain
		        // ApplicationException rather than CIOChannelException.
		        if (this.miPort > 0)
		        {
		            try
		            {
		                // Port 3 gives "COM3". Share mode 0 means the open fails while another
		                // handle holds the port.
		                this.mhRS = Driver.Rs232.CreateFile("COM" + this.miPort.ToString(), GENERIC_READ | GENERIC_WRITE, 0, 0, OPEN_EXISTING, flags, 0);
		                if (this.mhRS != INVALID_HANDLE_VALUE)
		                {
		                    // Clears any error condition left on the device before it is
		                    // configured.
		                    int apiResult = Driver.Rs232.ClearCommError(this.mhRS, errors, 0);
		                    // Drops bytes left over from before the open.
		                    apiResult = Driver.Rs232.PurgeComm(this.mhRS, PURGE_RXCLEAR | PURGE_TXCLEAR);
		                    apiResult = Driver.Rs232.GetCommState(this.mhRS, ref dcb);
		                    string parityLetter = "NOEM";
		                    // Parity letter by enum value: 0 N, 1 O, 2 E, 3 M.
		                    parityLetter = parityLetter.Substring((int)this.meParity, 1);
		                    // E.g. "baud=9600 parity=N data=8 stop=1".
		                    string lpDef = string.Format("baud={0} parity={1} data={2} stop={3}", new object[]
		                    {
		                        this.miBaudRate,
		                        parityLetter,
		                        this.miDataBit,
		                        (int)this.meStopBit
		                    });
		                    apiResult = Driver.Rs232.BuildCommDCB(lpDef, ref dcb);
		                    apiResult = Driver.Rs232.SetCommState(this.mhRS, ref dcb);
		                    // A zero result means SetCommState failed; the system error text is
		                    // added to the message.
		                    if (apiResult == 0)
		                    {
		                        string errorText = this.pErr2Text(Driver.Rs232.GetLastError());
		                        throw new CIOChannelException("Unable to set COM state0" + errorText);
		                    }
		                    // Input and output queues both get BufferSize, which is 512 bytes each
		                    // by default.
		                    apiResult = Driver.Rs232.SetupComm(this.mhRS, this.miBufferSize, this.miBufferSize);
		                    // Must run after the handle is valid, because pSetTimeout returns at
		                    // once on a closed port.
		                    this.pSetTimeout();
		                }
		                else
		                {
		                    throw new CIOChannelException("Unable to open COM" + this.miPort.ToString());
		                }
		            }
		            catch (Exception ex)
		            {
		                // Closing here leaves IsOpen false after any failure. An inner
		                // CIOChannelException is wrapped once more, keeping its message.
		                this.Close();
		                throw new CIOChannelException(ex.Message, ex);
		            }
		            return;
		        }
		        throw new ApplicationException("COM Port not defined, use Port property to set it before invoking InitPort");
		    }
		    
		    /// <summary>
		    /// The settings are stored before opening, so they remain set even if Open throws.
		    /// </summary>
		    public void Open(int Port, int BaudRate, int DataBit, Driver.Rs232.DataParity Parity, Driver.Rs232.DataStopBit StopBit, int BufferSize)
		    {
		        this.Port = Port;
		        this.BaudRate = BaudRate;
		        this.DataBit = DataBit;
		        this.Parity = Parity;
		        this.StopBit = StopBit;
		        this.BufferSize = BufferSize;
		        this.Open();
		    }
		    
		    private string pErr2Text(int lCode)
		    {
		        StringBuilder stringBuilder = new StringBuilder(256);
		        // Writes at most 256 characters and returns the length written; 0 means no text
		        // was produced.
		        int length = Driver.Rs232.FormatMessage(4096, 0, lCode, 0, stringBuilder, 256, 0);
		        if (length > 0)
		        {
		            return stringBuilder.ToString();
		        }
		        return "Error not found.";
		    }
		    
		    /// <summary>
		    /// Starts an overlapped read, or continues one that is pending, and waits up to
		    /// miTimeout ms for it. A time-out throws IOTimeoutException and leaves the read
		    /// pending, with its event, OVERLAPPED and buffer kept for the next call. A finished
		    /// read leaves only the bytes read in the buffer.
		    /// </summary>
		    private void pHandleOverlappedRead(int Bytes2Read)
		    {
		        int lastError;
		        int bytesRead = 0;
		        if (!this.mbWaitOnRead)
		        {
		            // Unnamed, manual-reset event that starts non-signalled (second argument 1,
		            // third 0).
		            this.muOverlapped.hEvent = Driver.Rs232.CreateEvent(0, 1, 0, null);
		            if (this.muOverlapped.hEvent == 0)
		            {
		                throw new ApplicationException("Error creating event for overlapped read.");
		            }
		            this.mabtRxBuf = new byte[Bytes2Read];
		            this.mhRxBuf = GCHandle.Alloc(this.mabtRxBuf, GCHandleType.Pinned);
		            this.mpOverlapped = Marshal.AllocHGlobal(Marshal.SizeOf(typeof(Driver.Rs232.OVERLAPPED)));
		            // The system updates this unmanaged copy, not muOverlapped; only the event
		            // handle is shared between them.
		            Marshal.StructureToPtr(this.muOverlapped, this.mpOverlapped, false);
		            // A nonzero return means the read finished at once, so no waiting is needed.
		            if (Driver.Rs232.ReadFile(this.mhRS, this.mabtRxBuf, Bytes2Read, ref bytesRead, this.mpOverlapped) == 0)
		            {
		                lastError = Driver.Rs232.GetLastError();
		                if (lastError != ERROR_IO_PENDING)
		                {
		                    // Cleans up before throwing so nothing stays pinned or allocated; a
		                    // count of 0 leaves an empty buffer.
		                    this.pEndOverlappedRead(0);
		                    throw new ArgumentException("Overlapped Read Error: " + this.pErr2Text(lastError));
		                }
		                this.mbWaitOnRead = true;
		            }
		            else
		            {
		                // Cleanup clears mbWaitOnRead, so the wait block below is skipped for an
		                // immediate completion.
		                this.pEndOverlappedRead(bytesRead);
		                if (this.DataReceivedEvent != null)
		                {
		                    this.DataReceivedEvent(this, this.mabtRxBuf);
		                }
		            }
		        }
		        if (this.mbWaitOnRead)
		        {
		            // On a call that continues a read left by a time-out, the wait targets the old
		            // read and buffer, and the new Bytes2Read is ignored.
		            int waitResult = Driver.Rs232.WaitForSingleObject(this.muOverlapped.hEvent, this.miTimeout);
		            if (waitResult == WAIT_OBJECT_0)
		            {
		                // bWait is 0 because the event has already signalled.
		                if (Driver.Rs232.GetOverlappedResult(this.mhRS, this.mpOverlapped, ref bytesRead, 0) == 0)
		                {
		                    lastError = Driver.Rs232.GetLastError();
		                    if (lastError == ERROR_IO_INCOMPLETE)
		                    {
		                        // Throws without cleanup, so the read stays pending for the next
		                        // call.
		                        throw new ApplicationException("Read operation incomplete");
		                    }
		                    this.pEndOverlappedRead(0);
		                    throw new ApplicationException("Read operation error " + lastError.ToString());
		                }
		                this.pEndOverlappedRead(bytesRead);
		                if (this.DataReceivedEvent != null)
		                {
		                    this.DataReceivedEvent(this, this.mabtRxBuf);
		                }
		                this.mbWaitOnRead = false;
		            }
		            else
		            {
		                if (waitResult == WAIT_TIMEOUT)
		                {
		                    // Leaves the event, OVERLAPPED and pin in place so a later call can
		                    // collect the result.
		                    throw new IOTimeoutException("Timeout error");
		                }
		                throw new ApplicationException("Overlapped read error");
		            }
		        }
		    }
		    
		    /// <summary>
		    /// Ends the overlapped read: closes its event, frees its OVERLAPPED and the pin of its
		    /// buffer, and cuts the buffer to the bytes read.
		    /// </summary>
		    private void pEndOverlappedRead(int bytesRead)
		    {
		        // For example, when 512 bytes were requested and 20 arrived, the buffer is cut to
		        // 20 and Read returns 20.
		        Driver.Rs232.CloseHandle(this.muOverlapped.hEvent);
		        Marshal.FreeHGlobal(this.mpOverlapped);
		        this.mhRxBuf.Free();
		        this.mbWaitOnRead = false;
		        Array.Resize(ref this.mabtRxBuf, bytesRead);
		    }
		    
		    /// <summary>
		    /// Returns true on failure: Write treats a true result as an error.
		    /// </summary>
		    private bool pHandleOverlappedWrite(byte[] Buffer)
		    {
		        this.muOverlappedW.hEvent = Driver.Rs232.CreateEvent(0, 1, 0, null);
		        if (this.muOverlappedW.hEvent == 0)
		        {
		            throw new ApplicationException("Error creating event for overlapped write.");
		        }
		        // Also empties the receive queue, so bytes received before the write are dropped,
		        // as in the non-overlapped path.
		        Driver.Rs232.PurgeComm(this.mhRS, PURGE_RXCLEAR | PURGE_TXCLEAR);
		        this.mbWaitOnWrite = true;
		        bool result = false;
		        int bytesWritten = 0;
		        // The system reads the buffer and fills the OVERLAPPED until the write ends, so both
		        // stay fixed in memory until then.
		        GCHandle txBuf = GCHandle.Alloc(Buffer, GCHandleType.Pinned);
		        IntPtr overlapped = Marshal.AllocHGlobal(Marshal.SizeOf(typeof(Driver.Rs232.OVERLAPPED)));
		        Marshal.StructureToPtr(this.muOverlappedW, overlapped, false);
		        int writeResult = Driver.Rs232.WriteFile(this.mhRS, Buffer, Buffer.Length, ref bytesWritten, overlapped);
		        if (writeResult == 0)
		        {
		            int lastError = Driver.Rs232.GetLastError();
		            if (lastError != ERROR_IO_PENDING)
		            {
		                txBuf.Free();
		                Marshal.FreeHGlobal(overlapped);
		                Driver.Rs232.CloseHandle(this.muOverlappedW.hEvent);
		                this.mbWaitOnWrite = false;
		                throw new ArgumentException("Overlapped Read Error: " + this.pErr2Text(lastError));
		            }
		            // The wait itself has no limit. The write total time-out from pSetTimeout
		            // bounds the operation, for example 100 + 10 × 50 = 600 ms for 50 bytes.
		            int waitResult = Driver.Rs232.WaitForSingleObject(this.muOverlappedW.hEvent, INFINITE);
		            if (waitResult == WAIT_OBJECT_0)
		            {
		                // A zero result marks failure through the return value, and TxCompleted is
		                // not raised.
		                if (Driver.Rs232.GetOverlappedResult(this.mhRS, overlapped, ref bytesWritten, 0) == 0)
		                {
		                    result = true;
		                }
		                else
		                {
		                    this.mbWaitOnWrite = false;
		                    if (this.TxCompletedEvent != null)
		                    {
		                        this.TxCompletedEvent(this);
		                    }
		                }
		            }
		        }
		        else
		        {
		            // The write finished at once; this path returns success without raising
		            // TxCompleted.
		            result = false;
		        }
		        // Shared cleanup for every path that did not throw: unpin, free, close the event
		        // and clear the pending flag.
		        txBuf.Free();
		        Marshal.FreeHGlobal(overlapped);
		        Driver.Rs232.CloseHandle(this.muOverlappedW.hEvent);
		        this.mbWaitOnWrite = false;
		        return result;
		    }
		    
		    /// <summary>
		    /// Reads finish when the total time reaches miTimeout ms, with no per-byte interval
		    /// limit; writes may take 100 ms plus 10 ms per byte.
		    /// </summary>
		    private void pSetTimeout()
		    {
		        if (this.mhRS == INVALID_HANDLE_VALUE)
		        {
		            return;
		        }
		        Driver.Rs232.COMMTIMEOUTS timeouts;
		        timeouts.ReadIntervalTimeout = 0;
		        timeouts.ReadTotalTimeoutMultiplier = 0;
		        // With the interval and multiplier at 0, a read returns after miTimeout ms, for
		        // example 1000, with whatever bytes have arrived.
		        timeouts.ReadTotalTimeoutConstant = this.miTimeout;
		        timeouts.WriteTotalTimeoutMultiplier = 10;
		        // A 20-byte write may take 100 + 10 × 20 = 300 ms.
		        timeouts.WriteTotalTimeoutConstant = 100;
		        Driver.Rs232.SetCommTimeouts(this.mhRS, ref timeouts);
		    }
		    
		    /// <summary>
		    /// Reads Bytes2Read bytes into InputStream and returns the count read. In non-overlapped
		    /// mode fewer bytes before the time-out throw, so a short or missing reply always ends as
		    /// an exception; in overlapped mode InputStream holds only the bytes that came.
		    /// </summary>
		    public int Read(int Bytes2Read)
		    {
		        int bytesRead = 0;
		        int result = 0;
		        if (Bytes2Read == 0)
		        {
		            // 0 means read BufferSize bytes, 512 by default.
		            Bytes2Read = this.miBufferSize;
		        }
		        if (this.mhRS == INVALID_HANDLE_VALUE)
		        {
		            throw new ApplicationException("Please initialize and open port before using this method");
		        }
		        try
		        {
		            if (this.meMode == Driver.Rs232.Mode.Overlapped)
		            {
		                this.pHandleOverlappedRead(Bytes2Read);
		                // The length after the buffer was trimmed to the bytes actually read.
		                result = this.mabtRxBuf.Length;
		            }
		            else
		            {
		                this.mabtRxBuf = new byte[Bytes2Read];
		                // A zeroed OVERLAPPED satisfies the by-ref parameter. Without the
		                // overlapped flag the call blocks until the bytes arrive or the read
		                // time-out ends it.
		                Driver.Rs232.OVERLAPPED overlapped = default(Driver.Rs232.OVERLAPPED);
		                int readResult = Driver.Rs232.ReadFile(this.mhRS, this.mabtRxBuf, Bytes2Read, ref bytesRead, ref overlapped);
		                if (readResult == 0)
		                {
		                    throw new ApplicationException("ReadFile error " + readResult.ToString());
		                }
		                // For example, when 10 are asked and 7 arrive, this throws, and
		                // InputStream still holds the 10-byte array with the 7 bytes at the front.
		                if (bytesRead < Bytes2Read)
		                {
		                    throw new IOTimeoutException("Timeout error");
		                }
		                this.mbWaitOnRead = false;
		                result = bytesRead;
		            }
		        }
		        catch (IOTimeoutException)
		        {
		            throw;
		        }
		        catch (Exception ex)
		        {
		            throw new ApplicationException("Read Error: " + ex.Message, ex);
		        }
		        return result;
		    }
		    
		    /// <summary>
		    /// In both modes the call returns only after the write ends; AsyncWrite runs it on
		    /// another thread instead.
		    /// </summary>
		    public void Write(byte[] Buffer)
		    {
		        if (this.mhRS == INVALID_HANDLE_VALUE)
		        {
		            throw new ApplicationException("Please initialize and open port before using this method");
		        }
		        int bytesWritten = 0;
		        if (this.meMode == Driver.Rs232.Mode.Overlapped)
		        {
		            // pHandleOverlappedWrite returns true on failure.
		            if (this.pHandleOverlappedWrite(Buffer))
		            {
		                throw new ApplicationException("Error in overllapped write");
		            }
		        }
		        else
		        {
		            // Pending input is discarded before each request so the next read sees
		            // only this reply.
		            Driver.Rs232.PurgeComm(this.mhRS, PURGE_RXCLEAR | PURGE_TXCLEAR);
		            Driver.Rs232.OVERLAPPED overlapped = default(Driver.Rs232.OVERLAPPED);
		            // The write blocks until all bytes are sent or the write time-out from
		            // pSetTimeout ends it.
		            int writeResult = Driver.Rs232.WriteFile(this.mhRS, Buffer, Buffer.Length, ref bytesWritten, ref overlapped);
		            if (writeResult == 0)
		            {
		                // The message reports how many bytes went out before the failure.
		                throw new ApplicationException("Write Error - Bytes Written " + bytesWritten.ToString() + " of " + Buffer.Length.ToString());
		            }
		        }
		    }
		    
		    /// <summary>
		    /// Encodes the string as ASCII before writing.
		    /// </summary>
		    public void Write(string Buffer)
		    {
		        ASCIIEncoding encoding = new ASCIIEncoding();
		        byte[] bytes = encoding.GetBytes(Buffer);
		        this.Write(bytes);
		    }
		}
	}
}
