/*
 * Talks to serial instruments with Modbus RTU style frames, polling one instrument's readings on a
 * timer and offering reads and writes of set points, recipes and multi-segment programs.
 * SetParameters turns an instrument description into grouped register reads and stages them in cS.
 * The next timer tick copies that plan into cSstructure, and TimerInt_Elapsed uses slot 1 to read
 * decimal counts first and then values, which _StoreValue turns into the InstParams fields and
 * their status strings. Every device exchange goes through Send, which appends the CRC, receives a
 * reply of a known length into idReply and checks it, so callers parse idReply straight after a
 * successful Send. The comUsed flag keeps a timer cycle from starting while ComPort_Engage,
 * _K1P_ReadPrograms or a running cycle holds the link. The retry count, the error limit and
 * whether each operation opens and closes the port are shared settings that every exchange method
 * reads.
 */
using System;
using System.Diagnostics;
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Threading;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using System.Timers;

namespace MelsaZo
{
	public partial class Driver
	{
		/// <summary>
		/// Groups the enums of the public API; several are cast straight from raw reply bytes or
		/// written as numbers, so their numeric values matter as much as their names.
		/// </summary>
		public class enID
		{
			/// <summary>
			/// _FirmwareRevision returns the literal 99998 on failure, the same number as
			/// erGeneric.
			/// </summary>
			public enum errorValues
			{
				erUnderflow = 99997,
				erGeneric = 99998,
				erOverflow = 99999
			}
			
			/// <summary>
			/// Carried in errorViewerArgs: the timer cycle reports CommunicationError when opening
			/// fails or the cycle throws, and ComError when one of its read stages fails.
			/// </summary>
			public enum errorType
			{
				None = 0,
				ComError,
				CommunicationError
			}
			
			/// <summary>
			/// _AskRemoteStatus casts the coil byte straight to this enum, so 0 gives
			/// rmtStatusLocale and 1 gives rmtStatusRemote; rmtStatusReturnError is that method's
			/// own result when the read fails.
			/// </summary>
			public enum remoteStatus
			{
				rmtStatusLocale = 0,
				rmtStatusRemote,
				rmtStatusReturnError
			}
			
			/// <summary>
			/// _K1x_WriteOP_SP maps each member to the RealTimeParam name it looks up: SPop to
			/// SP_OP, and SP1 to SP4 to names of the same spelling.
			/// </summary>
			public enum Set_Point
			{
				SPop = 0,
				SP1,
				SP2,
				SP3,
				SP4
			}
			
			/// <summary>
			/// A SMART_STS reading of 0, 1 or 2 is cast to off, tune or adaptive; any other
			/// reading, and _FillErr, give errore.
			/// </summary>
			public enum Smart_Status
			{
				errore = -1,
				off = 0,
				tune,
				adaptive
			}
			
			/// <summary>
			/// Status bytes 0 to 4 are cast straight to these members; the status readers map any
			/// larger byte to ErrorX (-1).
			/// </summary>
			public enum K1x_DeviceStatus
			{
				ErrorX = -1,
				Operative = 0,
				InputCalibration,
				CheckedConfiguration,
				UncheckedConfiguration,
				FactoryTest
			}
			
			/// <summary>
			/// Running-mode bytes 0 to 4 are cast straight to these members; larger bytes become
			/// ErrorX.
			/// </summary>
			public enum K1x_RunningMode
			{
				ErrorX = -1,
				BasicOperator = 0,
				SetUpOperator,
				Programmer,
				TwoPointCalibration,
				Configuration
			}
			
			/// <summary>
			/// Read values 0 to 8 are cast directly and larger ones become ErrorX;
			/// _K1P_ManageProgram also writes a member's number to the device, so the order and
			/// values must not change.
			/// </summary>
			public enum K1P_ProgrammerStatus
			{
				ErrorX = -1,
				Idle_PulseBuzzer = 0,
				Idle_BuzzerSilent,
				Run,
				Hold_KeyboardModbusCommand,
				Hold_DoorOpeningFromHOLD,
				Hold_DoorOpeningFromRUN,
				Tracking,
				Recovery,
				TrackingDuringRecovery
			}
			
			/// <summary>
			/// Carried, with the segment it concerns, in strctr_K1PWriteProgram_FeedBack.
			/// </summary>
			public enum K1P_WriteProgram_ErrorFlags
			{
				NONE = 0,
				WRONG_PROGRAMMER_STATUS,
				WRONG_SEGMENTS_NUMBER,
				WRONG_PROGRAM_NUMBER,
				WRONG_REPETITIONS_NUMBER,
				WRONG_INITIAL_SET_POINT,
				WRONG_SET_POINT,
				WRONG_TIME_UNIT,
				WRONG_TIME_VALUE,
				NO_PROGRAM_WRITING,
				CHECK_ERROR,
				NO_CONNECTION
			}
			
			/// <summary>
			/// _K1x_ReadRecipe sets the recipe's errorFlag to NONE on success and CHECK_ERROR on
			/// any failure.
			/// </summary>
			public enum K1x_Communication_ErrorFlags
			{
				NONE = 0,
				ILLEGAL_DATA_ADDRESS,
				ILLEGAL_DATA_VALUE,
				ILLEGAL_NUMBER_OF_DATA_REQUIRED,
				WORD_NOT_MODIFICABLE,
				NO_CONNECTION,
				NO_RECIPE_WRITING,
				CHECK_ERROR,
				WRONG_CONTROLLER_STATUS
			}
			
			/// <summary>
			/// The values are the baud numbers themselves, cast to and from int by ComPort_BaudRate
			/// and ComPort_Open.
			/// </summary>
			public enum baudRate
			{
				Baud_19200 = 19200,
				Baud_9600 = 9600,
				Baud_4800 = 4800,
				Baud_2400 = 2400,
				Baud_1200 = 1200,
				Baud_600 = 600
			}
			
			/// <summary>
			/// Converted to Driver.Rs232.DataParity by numeric value, so each member must keep the
			/// same number as its counterpart there.
			/// </summary>
			public enum dataParity
			{
				Parity_None = 0,
				Parity_Odd,
				Parity_Even,
				Parity_Mark
			}
			
			/// <summary>
			/// Converted to Driver.Rs232.DataStopBit by numeric value, so 1 and 2 must line up with
			/// that enum's values.
			/// </summary>
			public enum dataStopBit
			{
				StopBit_1 = 1,
				StopBit_2
			}
		}
		
		/// <summary>
		/// Raised by the timer cycle with (true, false) when it starts reading and (false, true)
		/// when it has finished, whether the reads worked or not.
		/// </summary>
		public delegate void AsyncReadingEventHandler(bool arStart, bool arEnd);
		/// <summary>
		/// Receives one call per failed stage, so a single polling cycle can report several errors.
		/// </summary>
		public delegate void ErrorViewerEventHandler(Driver.errorViewerArgs e);
		
		/// <summary>
		/// One grouped read request: stringToSend holds address, function, start register and count
		/// without CRC, nrOfByteToRecive the whole reply length, and parametersToRecive the
		/// parameter ID at each register offset, null where no parameter sits.
		/// </summary>
		private struct communication_String
		{
			public byte[] stringToSend;
			public int nrOfByteToRecive;
			public string[] parametersToRecive;
		}
		
		/// <summary>
		/// A per-instrument read plan, built in cS by SetParameters and copied into cSstructure by
		/// the timer; cString and dString are the requests, pStructure and dStructure the parameter
		/// tables they refer to.
		/// </summary>
		private struct communication_Structure
		{
			public string Name;
			public string Type;
			public float Under;
			public float Over;
			public Driver.decimal_String[] dString;
			public Driver.decimal_Structure[] dStructure;
			public Driver.communication_String[] cString;
			public Driver.parameter_Structure[] pStructure;
		}
		
		/// <summary>
		/// A request for registers that hold decimal counts: firstWord is the start register, and
		/// parametersToRecive keeps the register number at each used offset and 0 at offsets no
		/// parameter uses.
		/// </summary>
		public struct decimal_String
		{
			public int firstWord;
			public byte[] stringToSend;
			public int nrOfByteToRecive;
			public int[] parametersToRecive;
		}
		
		/// <summary>
		/// Pairs a parameter ID with the register that holds its decimals count.
		/// </summary>
		public struct decimal_Structure
		{
			public string ID;
			public int Register;
		}
		
		public struct errorViewerArgs
		{
			public int InstrumentAddress;
			public Driver.enID.errorType ErrorType;
		}
		
		/// <summary>
		/// Result of _InstrumentSearch: found is true only when the four-register read passed
		/// Send's checks, and the two codes hold the register values, code121 reduced as described
		/// there.
		/// </summary>
		public struct instrumentFound
		{
			public bool found;
			public int code121;
			public int code118;
		}
		
		/// <summary>
		/// Input to SetParameters: Under and Over bound readings in _StoreValue, and Type decides
		/// whether the timer cycle adds the programmer status read.
		/// </summary>
		public struct instrument_Structure
		{
			public string Name;
			public string Type;
			public float Under;
			public float Over;
			public Driver.parameter_Structure[] parameterArray;
		}
		
		/// <summary>
		/// ReadF is the function code for the parameter's request and Register its address;
		/// Decimals below 5 is a fixed decimals count, above 5 the register holding the count, and
		/// CalcDecimals the count actually used to decode.
		/// </summary>
		public struct parameter_Structure
		{
			public string ID;
			public int ReadF;
			public int Register;
			public int Decimals;
			public int CalcDecimals;
		}
		
		/// <summary>
		/// Latest readings of one instrument slot; each _String companion is empty when its value
		/// is valid and holds a word such as ERR, OFF, INF or UNDER otherwise, and the _ReadString
		/// flags are true when the string is such a word rather than a formatted time.
		/// </summary>
		public struct parametri
		{
			public int Address;
			public float Meas;
			public string Meas_String;
			public float MeasAux;
			public string MeasAux_String;
			public float SetPoint_Op;
			public string SetPoint_Op_String;
			public float SetPoint_1;
			public string SetPoint_1_String;
			public float SetPoint_2;
			public string SetPoint_2_String;
			public float SetPoint_3;
			public string SetPoint_3_String;
			public float SetPoint_4;
			public string SetPoint_4_String;
			public float Out_1;
			public string Out_1_String;
			public float Out_2;
			public string Out_2_String;
			public float Out_Pid;
			public string Out_Pid_String;
			public float Pid_Pb;
			public string Pid_Pb_String;
			public float Pid_Ti;
			public string Pid_Ti_String;
			public bool Pid_Ti_ReadString;
			public float Pid_Td;
			public string Pid_Td_String;
			public bool Pid_Td_ReadString;
			public float Pid_Hys;
			public string Pid_Hys_String;
			public float Alarm_1;
			public string Alarm_1_String;
			public float Alarm_2;
			public string Alarm_2_String;
			public float Alarm_3;
			public string Alarm_3_String;
			public float Alarm_4;
			public string Alarm_4_String;
			public bool Alarm_1_Status;
			public string Alarm_1_Status_String;
			public bool Alarm_2_Status;
			public string Alarm_2_Status_String;
			public bool Alarm_3_Status;
			public string Alarm_3_Status_String;
			public bool Alarm_4_Status;
			public string Alarm_4_Status_String;
			public float Timer_Value;
			public string Timer_Value_String;
			public bool Timer_Value_ReadString;
			public float Timer_Value_U;
			public string Timer_Value_U_String;
			public bool Dig_Inp_1;
			public bool Dig_Inp_2;
			public bool Dig_Inp_3;
			public bool Run_Sts;
			public bool Hold_Sts;
			public bool Tracking_Sts;
			public Driver.enID.Smart_Status Smart_Sts;
			internal short MeasDecimal;
		}
		
		/// <summary>
		/// One recipe register: when toWrite is set, valueW scaled by 10^decimals is sent with
		/// writeFunction; _K1x_ReadRecipe fills valueR using readFunction.
		/// </summary>
		public struct strctr_Parameter_Recipe_K1x
		{
			public string name;
			public bool toWrite;
			public int register;
			public int decimals;
			public float valueW;
			public float valueR;
			public int readFunction;
			public int writeFunction;
		}
		
		/// <summary>
		/// parameterName receives the entry that failed a write, a read or the check, so the caller
		/// can report which value went wrong.
		/// </summary>
		public struct strctr_Recipe_K1x
		{
			public Driver.strctr_Parameter_Recipe_K1x[] parameters;
			public Driver.enID.K1x_Communication_ErrorFlags errorFlag;
			public string parameterName;
		}
		
		public struct strctr_K1xWriteRecipe_FeedBack
		{
			public Driver.enID.K1x_Communication_ErrorFlags errorFlag;
			public string parameterName;
		}
		
		/// <summary>
		/// Looked up by name in RealTimeParam by _K1x_SMART and _K1x_WriteOP_SP, which scale the
		/// value by 10^decimals before writing it to register with writeFunction.
		/// </summary>
		public struct strctr_RealTimeParam_K
		{
			public string name;
			public int register;
			public int decimals;
			public int writeFunction;
		}
		
		public struct strctr_TimeRemaining_K1P
		{
			public int endTimeHH;
			public int endTimeMM;
			public int endTimeSS;
		}
		
		/// <summary>
		/// A segmentTimeEngUnit of 2 makes segmentTimeValue travel with one decimal (×10); any
		/// other unit sends it as a rounded whole number.
		/// </summary>
		public struct strctr_Segments_K1P
		{
			public float segmentSetPoint;
			public int segmentTimeEngUnit;
			public float segmentTimeValue;
		}
		
		/// <summary>
		/// firstNoProgrammedSegment comes from the program header when reading and, when writing
		/// with __K1P_WriteProgram, is the number of segments sent.
		/// </summary>
		public struct strctr_Program_K1P
		{
			public float initialSetPoint;
			public int firstNoProgrammedSegment;
			public Driver.strctr_Segments_K1P[] prgSegments;
			public int prgRepetition;
		}
		
		/// <summary>
		/// Filled by _K1P_ReadPrograms; a program's prgSegments is null when the device's segment
		/// split leaves no room for that program.
		/// </summary>
		public struct strctr_Programs_K1P
		{
			public bool areRealData;
			public bool isMultiprogram;
			public int segmentsPerProgram;
			public Driver.strctr_Program_K1P program1;
			public Driver.strctr_Program_K1P program2;
			public Driver.strctr_Program_K1P program3;
			public Driver.strctr_Program_K1P program4;
			public float setPointLowLimit;
			public float setPointHighLimit;
		}
		
		public struct strctr_MultiProgramOption_K1P
		{
			public bool areRealData;
			public bool isMultiprogram;
			public int segmentsPerProgram;
		}
		
		public struct strctr_BaseLimits_K1P
		{
			public bool areRealData;
			public int segmentsPerProgram;
			public float setPointLowLimit;
			public float setPointHighLimit;
		}
		
		public struct strctr_DeviceStatus_K1P
		{
			public Driver.enID.K1x_DeviceStatus deviceStatus;
			public Driver.enID.K1x_RunningMode deviceRunningMode;
			public Driver.enID.K1P_ProgrammerStatus programmerStatus;
		}
		
		public struct strctr_DeviceStatus_K1x
		{
			public Driver.enID.K1x_DeviceStatus deviceStatus;
			public Driver.enID.K1x_RunningMode deviceRunningMode;
		}
		
		public struct strctr_DigInpStatus_K1P
		{
			public bool digitalInput1;
			public bool digitalInput2;
			public bool digitalInput3;
		}
		
		public struct strctr_K1PWriteProgram_FeedBack
		{
			public Driver.enID.K1P_WriteProgram_ErrorFlags errorFlag;
			public int segmentNr;
		}
		
		/// <summary>
		/// Filled in one pass by _K1P_ReadStatus; areRealData false means a read failed part way,
		/// so fields read before the failure hold new values and the rest old ones.
		/// </summary>
		public struct strctr_Status_K1P
		{
			public bool areRealData;
			public Driver.strctr_DeviceStatus_K1P deviceStatus;
			public Driver.strctr_DigInpStatus_K1P digitalInputStatus;
			public int selectedProgram;
			public int segmentExecuted;
			public float setPoint;
			public Driver.strctr_TimeRemaining_K1P endProgramTime;
			public Driver.strctr_TimeRemaining_K1P endSegmentTime;
			public int endRepetitions;
			public Driver.strctr_TimeRemaining_K1P endComplPrgrTime;
		}
		
		private Driver.AsyncReadingEventHandler AsyncReadingEvent;
		private Driver.ErrorViewerEventHandler ErrorViewerEvent;
		public Driver.strctr_Status_K1P K1PStatus;
		/// <summary>
		/// Besides _K1P_ReadPrograms, every _K1P_ReadStatus call also refreshes the set point
		/// limits held here.
		/// </summary>
		private Driver.strctr_Programs_K1P K1Pprograms;
		private Driver.strctr_MultiProgramOption_K1P K1PmultiProgramOption;
		private Driver.strctr_BaseLimits_K1P K1PbaseLimits;
		/// <summary>
		/// Highest valid instrument slot for the address accessors; the 11-element arrays leave
		/// index 0 unused so slots are numbered 1 to 10.
		/// </summary>
		private const int INSTR_NR = 10;
		/// <summary>
		/// Attempts per frame in the methods that loop on Send; kept at least 1 by
		/// Communication_Retry, default 3. The timer's value and decimal reads make a single
		/// attempt each.
		/// </summary>
		private int idRetryNumber;
		/// <summary>
		/// Number of consecutive failed stages after which the timer cycle marks slot 1 as ERR with
		/// _FillErr; default 3.
		/// </summary>
		private int idMaxCommunicationErrors;
		/// <summary>
		/// Failed stages since the last successful one; any successful stage resets it to 0. It
		/// keeps growing past the limit, so every further failure calls _FillErr again.
		/// </summary>
		private int commErrorsCnt;
		/// <summary>
		/// When true, the exchange methods call ComPort_Open at their start and Close when done;
		/// when false nothing here opens the port, so ComPort_Open must have been called
		/// beforehand.
		/// </summary>
		private bool idOpenPortEachTime;
		/// <summary>
		/// Polling as the user set it; the timer itself is also stopped while a cycle runs.
		/// </summary>
		private bool idAsyncReadingEnable;
		private Driver.enID.errorValues idError;
		public Driver.parametri Parameters;
		/// <summary>
		/// Readings per instrument slot, indexed 1 to 10; the timer cycle only ever updates slot 1.
		/// </summary>
		public Driver.parametri[] InstParams;
		/// <summary>
		/// Read plans in use by the timer, indexed like InstParams; a slot is replaced from cS only
		/// inside TimerInt_Elapsed, while _ReadDecimals updates CalcDecimals in place.
		/// </summary>
		private Driver.communication_Structure[] cSstructure;
		/// <summary>
		/// Staging plan that SetParameters builds; the timer copies it at the start of a cycle, so
		/// a cycle already reading keeps the plan it started with.
		/// </summary>
		private Driver.communication_Structure cS;
		/// <summary>
		/// Set last by SetParameters, together with cSstructureIndex; the next tick copies cS into
		/// that slot and clears the flag.
		/// </summary>
		private bool cSstructureUpdated;
		private int cSstructureIndex;
		/// <summary>
		/// Link ownership flag, set while a timer cycle, an engaged caller or _K1P_ReadPrograms
		/// uses the port; a tick that finds it set returns at once.
		/// </summary>
		public bool comUsed;
		/// <summary>
		/// Matches, one for one, the IDs _StoreValue acts on; a plan parameter with any other ID is
		/// read from the device but never stored.
		/// </summary>
		public string[] supportedParameters;
		public string[] recipeParameters;
		public string[] realTimeParameters;
		private Driver.Rs232 Rs;
		/// <summary>
		/// The last reply frame, CRC included; every parser indexes it straight after a successful
		/// Send, and for a register read byte 3 is the first data byte.
		/// </summary>
		private byte[] idReply;
		private System.Timers.Timer TimerInt;
		public Driver.strctr_DeviceStatus_K1x K1xStatus;
		/// <summary>
		/// Must be filled before _K1x_SMART or _K1x_WriteOP_SP is used; while it is null those
		/// methods throw inside their try and return false.
		/// </summary>
		public Driver.strctr_RealTimeParam_K[] RealTimeParam;
		
		/// <summary>
		/// MethodImplOptions.Synchronized locks the Driver instance for add and remove, so handlers
		/// subscribed from different threads are not lost when combining delegates.
		/// </summary>
		public event Driver.AsyncReadingEventHandler AsyncReading
		{
			[MethodImpl(MethodImplOptions.Synchronized)]
			add
			{
				this.AsyncReadingEvent += value;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			remove
			{
				this.AsyncReadingEvent -= value;
			}
		}
		
		public event Driver.ErrorViewerEventHandler ErrorViewer
		{
			[MethodImpl(MethodImplOptions.Synchronized)]
			add
			{
				this.ErrorViewerEvent += value;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			remove
			{
				this.ErrorViewerEvent -= value;
			}
		}
		
		/// <summary>
		/// Sets defaults and puts every slot 1 to 10 into the ERR state, so nothing shows a value
		/// before its first successful read. The timer starts disabled with a 3 s interval and
		/// AutoReset on; the Elapsed handler itself stops and restarts it around each cycle.
		/// </summary>
		public Driver()
		{
			idRetryNumber = 3;
			idMaxCommunicationErrors = 3;
			idOpenPortEachTime = true;
			this.InstParams = new Driver.parametri[11];
			this.cSstructure = new Driver.communication_Structure[11];
			this.cSstructureUpdated = false;
			this.supportedParameters = new string[]
			{
				"MEAS",
				"MEAS_STATUS",
				"AUX_MEAS",
				"SP_OP",
				"SP1",
				"SP2",
				"SP3",
				"SP4",
				"PID",
				"OUT1",
				"OUT2",
				"AL1",
				"AL2",
				"AL3",
				"AL4",
				"PB",
				"HYS",
				"TI",
				"TD",
				"AL1_S",
				"AL2_S",
				"AL3_S",
				"AL4_S",
				"TIMER_V",
				"TIMER_VEU",
				"SMART_STS"
			};
			this.recipeParameters = new string[]
			{
				"SP1",
				"SP2",
				"SP3",
				"SP4",
				"TIMER_V",
				"GR",
				"GR1",
				"GR2",
				"AL1",
				"AL2",
				"AL3",
				"AL4",
				"PB",
				"HYS",
				"TI",
				"TD",
				"IP"
			};
			this.realTimeParameters = new string[]
			{
				"SP_OP",
				"SP1",
				"SP2",
				"SMART"
			};
			this.Rs = new Driver.Rs232();
			this.TimerInt = new System.Timers.Timer();
			int lastInstrument = this.InstParams.Length - 1;
			for (int instrument = 1; instrument <= lastInstrument; instrument++)
			{
				// Address 1 is the default device address; it is copied into frames only when
				// SetParameters builds a plan.
				this.InstParams[instrument].MeasDecimal = -1;
				this.InstParams[instrument].Address = 1;
				this._FillErr(instrument);
			}
			System.Timers.Timer timer = this.TimerInt;
			timer.AutoReset = true;
			timer.Enabled = false;
			timer.Interval = 3000.0;
			timer.Elapsed += new ElapsedEventHandler(this.TimerInt_Elapsed);
			this.Rs.Timeout = 1000;
			this.comUsed = false;
		}
		
		/// <summary>
		/// Setting true starts the timer right away, and its first cycle runs one interval later,
		/// not at once.
		/// </summary>
		public bool AsyncReading_Enable
		{
			get
			{
				return this.TimerInt.Enabled;
			}
			set
			{
				this.idAsyncReadingEnable = value;
				this.TimerInt.Enabled = value;
			}
		}
		
		/// <summary>
		/// In seconds; any value under 5, including 0 and negatives, becomes 5 s, e.g. 2 gives 5000
		/// ms and 7.5 gives 7500 ms. The constructor's 3 s default sits below this floor and lasts
		/// only until the property is set.
		/// </summary>
		public double AsyncReading_Interval
		{
			get
			{
				return this.TimerInt.Interval / 1000.0;
			}
			set
			{
				this.TimerInt.Interval = value < 5.0 ? 5000.0 : value * 1000.0;
			}
		}
		
		/// <summary>
		/// One polling cycle for slot 1: applies any staged plan, reads register-held decimal
		/// counts, then values, then, for the programmer type, its status, counting failed stages
		/// toward _FillErr.
		/// </summary>
		private void TimerInt_Elapsed(object sender, ElapsedEventArgs e)
		{
			Driver.errorViewerArgs errorViewerArgs = default(Driver.errorViewerArgs);
			bool readOk = true;
			// Returning before Stop leaves the timer running, so while another holder keeps
			// comUsed set the ticks keep arriving and each one tries again.
			if (this.comUsed)
			{
				return;
			}
			this.comUsed = true;
			// Stopped for the length of the cycle so ticks do not stack up behind a slow exchange;
			// it is restarted at the end.
			this.TimerInt.Stop();
			if (this.cSstructureUpdated)
			{
				this.cSstructure[this.cSstructureIndex].Name = this.cS.Name;
				this.cSstructure[this.cSstructureIndex].Type = this.cS.Type;
				this.cSstructure[this.cSstructureIndex].Over = this.cS.Over;
				this.cSstructure[this.cSstructureIndex].Under = this.cS.Under;
				// Each array may be null (for example no decimal registers), so each copy is
				// guarded on its own; a null decimals plan also clears the slot's one.
				this.cSstructure[this.cSstructureIndex].dString = null;
				this.cSstructure[this.cSstructureIndex].dStructure = null;
				try
				{
					// The outer arrays are copied so a later SetParameters resizing cS.cString
					// does not change the array in use; if cS.cString is null the copy throws, the
					// catch swallows it and the slot keeps its previous cString.
					this.cSstructure[this.cSstructureIndex].cString = new Driver.communication_String[this.cS.cString.Length];
					Array.Copy(this.cS.cString, this.cSstructure[this.cSstructureIndex].cString, this.cS.cString.Length);
				}
				catch (Exception)
				{
				}
				try
				{
					this.cSstructure[this.cSstructureIndex].pStructure = new Driver.parameter_Structure[this.cS.pStructure.Length];
					Array.Copy(this.cS.pStructure, this.cSstructure[this.cSstructureIndex].pStructure, this.cS.pStructure.Length);
				}
				catch (Exception)
				{
				}
				try
				{
					this.cSstructure[this.cSstructureIndex].dString = new Driver.decimal_String[this.cS.dString.Length];
					Array.Copy(this.cS.dString, this.cSstructure[this.cSstructureIndex].dString, this.cS.dString.Length);
				}
				catch (Exception)
				{
				}
				try
				{
					this.cSstructure[this.cSstructureIndex].dStructure = new Driver.decimal_Structure[this.cS.dStructure.Length];
					Array.Copy(this.cS.dStructure, this.cSstructure[this.cSstructureIndex].dStructure, this.cS.dStructure.Length);
				}
				catch (Exception)
				{
				}
				this.cSstructureUpdated = false;
			}
			// Only slot 1 is polled; with no plan there the cycle does nothing but release the
			// flag and restart the timer.
			if (this.cSstructure[1].cString != null)
			{
				if (this.AsyncReadingEvent != null)
				{
					this.AsyncReadingEvent(true, false);
				}
				try
				{
					// readOk stays true when ports are not reopened per cycle, so the reads then
					// run on whatever state the port is already in.
					if (this.idOpenPortEachTime)
					{
						readOk = this.ComPort_Open(this.Rs.Port);
					}
					if (!readOk)
					{
						errorViewerArgs.ErrorType = Driver.enID.errorType.CommunicationError;
						if (this.ErrorViewerEvent != null)
						{
							this.ErrorViewerEvent(errorViewerArgs);
						}
					}
					else
					{
						// Decimal counts are read first so the values decoded below use this
						// cycle's CalcDecimals; if that stage fails, the value reads are skipped
						// for this cycle.
						bool decimalsFailed = false;
						if (this.cSstructure[1].dString != null)
						{
							int lastDecimalString = this.cSstructure[1].dString.Length - 1;
							for (int index = 0; index <= lastDecimalString; index++)
							{
								// The &= keeps sending the remaining requests after one fails, but
								// a single failure fails the whole stage.
								readOk &= this._ReadDecimals(this.cSstructure[1].dString[index], 1);
							}
							if (!readOk)
							{
								errorViewerArgs.ErrorType = Driver.enID.errorType.ComError;
								if (this.ErrorViewerEvent != null)
								{
									this.ErrorViewerEvent(errorViewerArgs);
								}
								this.commErrorsCnt = checked(this.commErrorsCnt + 1);
								// With the default limit of 3, the third consecutive failed stage,
								// counted across cycles, marks slot 1 as ERR; the numeric fields
								// keep their last values.
								if (this.commErrorsCnt >= this.idMaxCommunicationErrors)
								{
									this._FillErr(1);
								}
								decimalsFailed = true;
							}
							else
							{
								this.commErrorsCnt = 0;
							}
						}
						if (!decimalsFailed)
						{
							// readOk is still true here, because a failed decimals stage skips
							// this block and a missing one never touched it.
							int lastCommunicationString = this.cSstructure[1].cString.Length - 1;
							for (int index = 0; index <= lastCommunicationString; index++)
							{
								readOk &= this._ReadParameters(this.cSstructure[1].cString[index], 1);
							}
							if (!readOk)
							{
								errorViewerArgs.ErrorType = Driver.enID.errorType.ComError;
								if (this.ErrorViewerEvent != null)
								{
									this.ErrorViewerEvent(errorViewerArgs);
								}
								this.commErrorsCnt = checked(this.commErrorsCnt + 1);
								if (this.commErrorsCnt >= this.idMaxCommunicationErrors)
								{
									this._FillErr(1);
								}
							}
							else
							{
								this.commErrorsCnt = 0;
							}
							// Programmer-type instruments get an extra status read. With
							// idOpenPortEachTime set, _K1P_ReadStatus makes its own ComPort_Open
							// and Close calls inside this cycle's, so Close is called twice in one
							// cycle.
							if (this.Is_K1P_programmer(1))
							{
								try
								{
									readOk = this._K1P_ReadStatus(this.InstParams[1].Address);
									if (!readOk)
									{
										errorViewerArgs.ErrorType = Driver.enID.errorType.ComError;
										if (this.ErrorViewerEvent != null)
										{
											this.ErrorViewerEvent(errorViewerArgs);
										}
										this.commErrorsCnt = checked(this.commErrorsCnt + 1);
										if (this.commErrorsCnt >= this.idMaxCommunicationErrors)
										{
											this._FillErr(1);
										}
									}
									else
									{
										this.commErrorsCnt = 0;
									}
								}
								catch (Exception)
								{
								}
							}
						}
						if (this.idOpenPortEachTime)
						{
							this.Rs.Close();
						}
					}
				}
				catch (Exception)
				{
					errorViewerArgs.ErrorType = Driver.enID.errorType.CommunicationError;
					if (this.ErrorViewerEvent != null)
					{
						this.ErrorViewerEvent(errorViewerArgs);
					}
				}
				if (this.AsyncReadingEvent != null)
				{
					this.AsyncReadingEvent(false, true);
				}
			}
			// Released, and restarted unless polling was switched off meanwhile, even after an
			// exception, because the catch above does not rethrow.
			this.comUsed = false;
			if (this.idAsyncReadingEnable)
			{
				this.TimerInt.Start();
			}
		}
		
		/// <summary>
		/// Built from the executing assembly's file version; minor and build parts are joined with
		/// no separator between them, e.g. 2, 1 and 5 give "2.15".
		/// </summary>
		public string Driver_Version
		{
			get
			{
				int part = FileVersionInfo.GetVersionInfo(Assembly.GetExecutingAssembly().Location).FileMajorPart;
				string version = part.ToString() + ".";
				part = FileVersionInfo.GetVersionInfo(Assembly.GetExecutingAssembly().Location).FileMinorPart;
				version += part.ToString();
				part = FileVersionInfo.GetVersionInfo(Assembly.GetExecutingAssembly().Location).FileBuildPart;
				version += part.ToString();
				return version;
			}
		}
		
		public int ComPort_PortNumber
		{
			get
			{
				return this.Rs.Port;
			}
			set
			{
				this.Rs.Port = value;
			}
		}
		
		public Driver.enID.baudRate ComPort_BaudRate
		{
			get
			{
				return (Driver.enID.baudRate)this.Rs.BaudRate;
			}
			set
			{
				this.Rs.BaudRate = (int)value;
			}
		}
		
		public int ComPort_DataBit
		{
			get
			{
				return this.Rs.DataBit;
			}
			set
			{
				this.Rs.DataBit = value;
			}
		}
		
		public Driver.enID.dataParity ComPort_Parity
		{
			get
			{
				return (Driver.enID.dataParity)this.Rs.Parity;
			}
			set
			{
				this.Rs.Parity = (Driver.Rs232.DataParity)value;
			}
		}
		
		public Driver.enID.dataStopBit ComPort_StopBit
		{
			get
			{
				return (Driver.enID.dataStopBit)this.Rs.StopBit;
			}
			set
			{
				this.Rs.StopBit = (Driver.Rs232.DataStopBit)value;
			}
		}
		
		public bool Communication_OpenPortEachTime
		{
			get
			{
				return this.idOpenPortEachTime;
			}
			set
			{
				this.idOpenPortEachTime = value;
			}
		}
		
		/// <summary>
		/// Values below 1 become 1, so every retry loop makes at least one attempt.
		/// </summary>
		public int Communication_Retry
		{
			get
			{
				return this.idRetryNumber;
			}
			set
			{
				this.idRetryNumber = value < 1 ? 1 : value;
			}
		}
		
		/// <summary>
		/// Only 0 is replaced, by 500; negative values are stored as given.
		/// </summary>
		public int Communication_Timeout
		{
			get
			{
				return this.Rs.Timeout;
			}
			set
			{
				this.Rs.Timeout = value == 0 ? 500 : value;
			}
		}
		
		/// <summary>
		/// Values below 1 become 1, which marks slot 1 as ERR after its first failed stage.
		/// </summary>
		public int Communication_MaxErrors
		{
			get
			{
				return this.idMaxCommunicationErrors;
			}
			set
			{
				this.idMaxCommunicationErrors = value < 1 ? 1 : value;
			}
		}
		
		/// <summary>
		/// Slots outside 1 to 10 return 0.
		/// </summary>
		public int get_Instr_Address(int instrID)
		{
			if (instrID < 1 | instrID > INSTR_NR)
			{
				return 0;
			}
			return this.InstParams[instrID].Address;
		}
		
		/// <summary>
		/// Out-of-range slots are ignored. The new address only reaches frames built afterwards:
		/// plans already built by SetParameters keep the address they were built with, and the K1P
		/// and K1x methods take their address as an argument.
		/// </summary>
		public void set_Instr_Address(int instrID, int instrumentAddress)
		{
			if (instrID < 1 | instrID > INSTR_NR)
			{
				return;
			}
			try
			{
				this.InstParams[instrID].Address = instrumentAddress;
			}
			catch (Exception)
			{
			}
		}
		
		/// <summary>
		/// Waits up to 5 s, through _ComIsBusy, until no cycle or other holder has the link, then
		/// claims it. Returns false without claiming on timeout; a caller given true must call
		/// ComPort_Disengage, or every timer tick keeps returning early.
		/// </summary>
		public bool ComPort_Engage()
		{
			if (this._ComIsBusy(5000.0, 200.0))
			{
				return false;
			}
			this.comUsed = true;
			return true;
		}
		
		/// <summary>
		/// Clears the flag whoever set it, including a running timer cycle.
		/// </summary>
		public void ComPort_Disengage()
		{
			this.comUsed = false;
		}
		
		/// <summary>
		/// Tests a port by passing fixed settings, 19200 baud, 8 data bits, no parity, 1 stop bit
		/// and a 4096 buffer, to Open and then calling Close; any exception gives false. The
		/// configured settings and comUsed are not consulted.
		/// </summary>
		public bool ComPort_Check(int Port)
		{
			if (Port < 1)
			{
				return false;
			}
			bool result;
			try
			{
				this.Rs.Open(Port, 19200, 8, Driver.Rs232.DataParity.Parity_None, Driver.Rs232.DataStopBit.StopBit_1, 4096);
				this.Rs.Close();
				result = true;
			}
			catch (Exception)
			{
				result = false;
			}
			return result;
		}
		
		/// <summary>
		/// Each -1 default stands for the setting currently held, so ComPort_Open(port) reuses the
		/// last baud rate, framing and buffer size. When IsOpen is already true the arguments are
		/// ignored and the result is true. After a successful Open the port number is stored for
		/// the later per-operation calls.
		/// </summary>
		public bool ComPort_Open(int portNumber, Driver.enID.baudRate baudRate = (Driver.enID.baudRate)(-1), int dataBit = -1, Driver.enID.dataParity dataParity = (Driver.enID.dataParity)(-1), Driver.enID.dataStopBit stopBit = (Driver.enID.dataStopBit)(-1), int bufferSize = -1)
		{
			bool result;
			if (!this.Rs.IsOpen)
			{
				if (baudRate == (Driver.enID.baudRate)(-1))
				{
					baudRate = (Driver.enID.baudRate)this.Rs.BaudRate;
				}
				if (dataBit == -1)
				{
					dataBit = this.Rs.DataBit;
				}
				if (dataParity == (Driver.enID.dataParity)(-1))
				{
					dataParity = (Driver.enID.dataParity)this.Rs.Parity;
				}
				if (stopBit == (Driver.enID.dataStopBit)(-1))
				{
					stopBit = (Driver.enID.dataStopBit)this.Rs.StopBit;
				}
				if (bufferSize == -1)
				{
					bufferSize = this.Rs.BufferSize;
				}
				try
				{
					this.Rs.Open(portNumber, (int)baudRate, dataBit, (Driver.Rs232.DataParity)dataParity, (Driver.Rs232.DataStopBit)stopBit, bufferSize);
					this.Rs.Port = portNumber;
					result = true;
				}
				catch (Exception)
				{
					result = false;
				}
			}
			else
			{
				result = true;
			}
			return result;
		}
		
		/// <summary>
		/// Returns false only when Close throws.
		/// </summary>
		public bool ComPort_Close()
		{
			bool result;
			try
			{
				this.Rs.Close();
				result = true;
			}
			catch (Exception)
			{
				result = false;
			}
			return result;
		}
		
		/// <summary>
		/// Builds the read plan for one instrument into cS and flags it for the timer; nothing is
		/// sent here. Parameters are sorted by register and grouped into reads spanning under 10
		/// registers, and parameters whose decimals count lives in a register get a second set of
		/// requests built the same way. The caller's parameterArray is sorted and given
		/// CalcDecimals in place, because the struct copy shares the array. Frames take
		/// InstParams[instrIndex].Address as it is now; everything runs checked, so an address over
		/// 255 throws OverflowException to the caller.
		/// </summary>
		public void SetParameters(Driver.instrument_Structure instrData, int instrIndex = 1)
		{
			checked
			{
				int lastParameter = instrData.parameterArray.Length - 1;
				int[] registers = new int[instrData.parameterArray.Length];
				for (int index = 0; index <= lastParameter; index++)
				{
					registers[index] = instrData.parameterArray[index].Register;
				}
				// Sorts the register numbers, then rebuilds parameterArray in that order by
				// taking, for each register, the first entry with that register from a copy of the
				// original order.
				Array.Sort(registers);
				Driver.parameter_Structure[] unsortedParameters = new Driver.parameter_Structure[instrData.parameterArray.Length];
				Array.Copy(instrData.parameterArray, unsortedParameters, instrData.parameterArray.Length);
				int position = 0;
				foreach (int register in registers)
				{
					for (int index = 0; index <= unsortedParameters.Length - 1; index++)
					{
						if (register == unsortedParameters[index].Register)
						{
							instrData.parameterArray[position] = unsortedParameters[index];
							position++;
							break;
						}
					}
				}
				// Decimals under 5 is used as a fixed count; from 5 up CalcDecimals starts at 0
				// until _ReadDecimals fills it. Exactly 5 is neither a count nor, by the test
				// below, a register, so it stays at 0.
				for (int index = 0; index <= lastParameter; index++)
				{
					if (instrData.parameterArray[index].Decimals < 5)
					{
						instrData.parameterArray[index].CalcDecimals = instrData.parameterArray[index].Decimals;
					}
					else
					{
						instrData.parameterArray[index].CalcDecimals = 0;
					}
				}
				int stringIndex = 0;
				int lastInGroup = 0;
				// A request starts at the first parameter not yet placed and takes the following
				// ones while their register is less than 10 above the start. E.g. registers 1, 2,
				// 5 and 12 give one request for 1 to 5 (count 5, 15-byte reply) and one for 12
				// alone (count 1, 7-byte reply).
				for (int first = 0; first <= lastParameter; first = lastInGroup + 1)
				{
					// The whole request uses the first member's read function; later members with
					// a different ReadF are still read with it.
					int readFunction = instrData.parameterArray[first].ReadF;
					int firstRegister = instrData.parameterArray[first].Register;
					// Stops at the first register 10 or more above the start and steps back to the
					// member before it; when every remaining member fits, it stops on the last
					// parameter.
					for (lastInGroup = first; lastInGroup <= lastParameter; lastInGroup++)
					{
						if (instrData.parameterArray[lastInGroup].Register - firstRegister < 10)
						{
							if (lastInGroup != lastParameter)
							{
								continue;
							}
							break;
						}
						if (lastInGroup > first)
						{
							lastInGroup--;
							break;
						}
					}
					// The count spans gaps too: registers between members are read and ignored.
					int registerCount = 1 + instrData.parameterArray[lastInGroup].Register - firstRegister;
					this.cS.Name = instrData.Name;
					this.cS.Type = instrData.Type;
					this.cS.Over = instrData.Over;
					this.cS.Under = instrData.Under;
					// Utils.CopyArray keeps the existing entries while resizing to stringIndex +
					// 1, so after the loop cS.cString has exactly one entry per request, whatever
					// length an earlier call left.
					this.cS.cString = (Driver.communication_String[])Utils.CopyArray(this.cS.cString, new Driver.communication_String[stringIndex + 1]);
					// Reply length: address, function and byte count (3 bytes), two bytes per
					// register, and 2 CRC bytes.
					this.cS.cString[stringIndex].nrOfByteToRecive = 5 + registerCount * 2;
					this.cS.cString[stringIndex].stringToSend = new byte[6];
					this.cS.cString[stringIndex].parametersToRecive = new string[registerCount];
					// Request layout is address, function, start register high and low, count high
					// (always 0) and low; Send appends the CRC.
					this.cS.cString[stringIndex].stringToSend[0] = (byte)this.InstParams[instrIndex].Address;
					this.cS.cString[stringIndex].stringToSend[1] = (byte)readFunction;
					this.cS.cString[stringIndex].stringToSend[2] = (byte)(firstRegister / 256);
					this.cS.cString[stringIndex].stringToSend[3] = (byte)(firstRegister % 256);
					this.cS.cString[stringIndex].stringToSend[4] = 0;
					this.cS.cString[stringIndex].stringToSend[5] = (byte)registerCount;
					// Indexed by offset from the start register, so unused offsets stay null;
					// _ReadParameters compares them with string.Empty through
					// Operators.CompareString, which treats null as empty, and skips them.
					for (int member = first; member <= lastInGroup; member++)
					{
						int offset = instrData.parameterArray[member].Register - instrData.parameterArray[first].Register;
						this.cS.cString[stringIndex].parametersToRecive[offset] = instrData.parameterArray[member].ID;
					}
					stringIndex++;
				}
				// A Decimals above 5 is taken as the address of a register that holds the
				// parameter's decimals count.
				int decimalsCount = 0;
				for (int index = 0; index <= lastParameter; index++)
				{
					if (instrData.parameterArray[index].Decimals > 5)
					{
						decimalsCount++;
					}
				}
				if (decimalsCount > 0)
				{
					stringIndex = 0;
					this.cS.dStructure = new Driver.decimal_Structure[decimalsCount];
					for (int index = 0; index <= lastParameter; index++)
					{
						if (instrData.parameterArray[index].Decimals > 5)
						{
							this.cS.dStructure[stringIndex].ID = instrData.parameterArray[index].ID;
							this.cS.dStructure[stringIndex].Register = instrData.parameterArray[index].Decimals;
							stringIndex++;
						}
					}
					int lastDecimal = this.cS.dStructure.Length - 1;
					registers = new int[this.cS.dStructure.Length];
					for (int index = 0; index <= lastDecimal; index++)
					{
						registers[index] = this.cS.dStructure[index].Register;
					}
					// Sorts by decimals register; IDs are cleared first so the duplicate check
					// starts empty. When several parameters share a decimals register, the
					// register appears once per parameter in the sorted list, and each pass places
					// the next one whose ID is not yet stored.
					Array.Sort(registers);
					Driver.decimal_Structure[] unsortedDecimals = new Driver.decimal_Structure[this.cS.dStructure.Length];
					Array.Copy(this.cS.dStructure, unsortedDecimals, this.cS.dStructure.Length);
					position = 0;
					for (int index = 0; index <= lastDecimal; index++)
					{
						this.cS.dStructure[index].ID = string.Empty;
					}
					foreach (int register in registers)
					{
						for (int index = 0; index <= unsortedDecimals.Length - 1; index++)
						{
							if (register == unsortedDecimals[index].Register)
							{
								bool alreadyStored = false;
								for (int stored = 0; stored <= position; stored++)
								{
									if (Operators.CompareString(this.cS.dStructure[stored].ID, unsortedDecimals[index].ID, false) == 0)
									{
										alreadyStored = true;
									}
								}
								if (!alreadyStored)
								{
									this.cS.dStructure[position] = unsortedDecimals[index];
									position++;
									break;
								}
							}
						}
					}
					stringIndex = 0;
					// Same grouping as for values, but always with function 3, and the offsets
					// store the register number itself, 0 marking an offset no parameter uses.
					for (int first = 0; first <= lastDecimal; first = lastInGroup + 1)
					{
						int readFunction = 3;
						int firstRegister = this.cS.dStructure[first].Register;
						for (lastInGroup = first; lastInGroup <= lastDecimal; lastInGroup++)
						{
							if (this.cS.dStructure[lastInGroup].Register - firstRegister < 10)
							{
								if (lastInGroup != lastDecimal)
								{
									continue;
								}
								break;
							}
							if (lastInGroup > first)
							{
								lastInGroup--;
								break;
							}
						}
						int registerCount = 1 + this.cS.dStructure[lastInGroup].Register - firstRegister;
						this.cS.dString = (Driver.decimal_String[])Utils.CopyArray(this.cS.dString, new Driver.decimal_String[stringIndex + 1]);
						this.cS.dString[stringIndex].nrOfByteToRecive = 5 + registerCount * 2;
						this.cS.dString[stringIndex].stringToSend = new byte[6];
						this.cS.dString[stringIndex].parametersToRecive = new int[registerCount];
						this.cS.dString[stringIndex].firstWord = firstRegister;
						this.cS.dString[stringIndex].stringToSend[0] = (byte)this.InstParams[instrIndex].Address;
						this.cS.dString[stringIndex].stringToSend[1] = (byte)readFunction;
						this.cS.dString[stringIndex].stringToSend[2] = (byte)(firstRegister / 256);
						this.cS.dString[stringIndex].stringToSend[3] = (byte)(firstRegister % 256);
						this.cS.dString[stringIndex].stringToSend[4] = 0;
						this.cS.dString[stringIndex].stringToSend[5] = (byte)registerCount;
						for (int member = first; member <= lastInGroup; member++)
						{
							int offset = this.cS.dStructure[member].Register - this.cS.dStructure[first].Register;
							this.cS.dString[stringIndex].parametersToRecive[offset] = this.cS.dStructure[member].Register;
						}
						stringIndex++;
					}
				}
				else
				{
					// With no register-held decimals both stay null, which the timer copies
					// through so that it skips the decimals stage.
					this.cS.dString = null;
					this.cS.dStructure = null;
				}
				// pStructure is a copy of the sorted parameters, which the read methods search by
				// ID and by Decimals.
				this.cS.pStructure = new Driver.parameter_Structure[instrData.parameterArray.Length];
				Array.Copy(instrData.parameterArray, this.cS.pStructure, this.cS.pStructure.Length);
				this.cSstructureIndex = instrIndex;
				// Set last; the next tick copies cS into cSstructure[instrIndex], although only
				// slot 1 is polled.
				this.cSstructureUpdated = true;
			}
		}
		
		/// <summary>
		/// Sends one grouped request and stores each named register through _StoreValue, decoding
		/// it with that parameter's CalcDecimals; any failed exchange or exception gives false.
		/// </summary>
		private bool _ReadParameters(Driver.communication_String communicationString, int arrayIndex)
		{
			try
			{
				if (!this.Send(communicationString.nrOfByteToRecive, communicationString.stringToSend))
				{
					throw new Exception();
				}
				checked
				{
					int lastWord = communicationString.parametersToRecive.Length - 1;
					for (int word = 0; word <= lastWord; word++)
					{
						if (Operators.CompareString(communicationString.parametersToRecive[word], string.Empty, false) != 0)
						{
							// Data starts at reply byte 3, after address, function and byte count,
							// with two bytes per register: offset 2 reads bytes 7 and 8.
							int highByte = 3 + word * 2;
							int lowByte = highByte + 1;
							int lastParameter = this.cSstructure[arrayIndex].pStructure.Length - 1;
							// The first pStructure entry with the same ID supplies the decimals;
							// the value is stored once per offset.
							for (int index = 0; index <= lastParameter; index++)
							{
								if (Operators.CompareString(communicationString.parametersToRecive[word], this.cSstructure[arrayIndex].pStructure[index].ID, false) == 0)
								{
									float value = this.ByteToSingle(this.idReply[highByte], this.idReply[lowByte], this.cSstructure[arrayIndex].pStructure[index].CalcDecimals);
									this._StoreValue(communicationString.parametersToRecive[word], value, this.cSstructure[arrayIndex].pStructure[index].CalcDecimals, arrayIndex);
									break;
								}
							}
						}
					}
				}
			}
			catch (Exception)
			{
				return false;
			}
			return true;
		}
		
		/// <summary>
		/// Reads one decimals request and sets CalcDecimals for every parameter whose Decimals
		/// equals the register at a used offset. Only the low byte of each register is used.
		/// </summary>
		private bool _ReadDecimals(Driver.decimal_String communicationString, int arrayIndex)
		{
			try
			{
				if (!this.Send(communicationString.nrOfByteToRecive, communicationString.stringToSend))
				{
					throw new Exception();
				}
				checked
				{
					int lastWord = communicationString.parametersToRecive.Length - 1;
					for (int word = 0; word <= lastWord; word++)
					{
						if (communicationString.parametersToRecive[word] != 0)
						{
							// The low byte of offset word sits at 4 + 2 × word, e.g. offset 1
							// reads byte 6.
							int lowByte = 4 + word * 2;
							int lastParameter = this.cSstructure[arrayIndex].pStructure.Length - 1;
							for (int index = 0; index <= lastParameter; index++)
							{
								// No break: parameters sharing one decimals register all receive
								// the count.
								if (communicationString.parametersToRecive[word] == this.cSstructure[arrayIndex].pStructure[index].Decimals)
								{
									this.cSstructure[arrayIndex].pStructure[index].CalcDecimals = (int)this.idReply[lowByte];
								}
							}
						}
					}
				}
			}
			catch (Exception)
			{
				return false;
			}
			return true;
		}
		
		/// <summary>
		/// Writes one decoded value into InstParams[arrayIndex] and sets its companion string by
		/// the rules for that ID; unknown IDs change nothing. Under and Over come from the slot's
		/// plan. Requests and their offsets follow register order, so when two IDs write the same
		/// string, as MEAS and MEAS_STATUS both write Meas_String, the one at the higher register
		/// is applied last and wins.
		/// </summary>
		private void _StoreValue(string ID, float value, int decimals, int arrayIndex)
		{
			float over = this.cSstructure[arrayIndex].Over;
			float under = this.cSstructure[arrayIndex].Under;
			string parameterId = ID;
			float pidValue;
			if (Operators.CompareString(parameterId, "MEAS", false) == 0)
			{
				this.InstParams[arrayIndex].Meas = value;
				// ERR when the value is above 30000 raw counts at this scaling, e.g. above 3000.0
				// with 1 decimal; the value is still kept and then clamped to Under..Over.
				if (value > 30000.0 / Math.Pow(10.0, decimals))
				{
					this.InstParams[arrayIndex].Meas_String = "ERR";
				}
				else
				{
					this.InstParams[arrayIndex].Meas_String = string.Empty;
				}
				if (this.InstParams[arrayIndex].Meas < under)
				{
					this.InstParams[arrayIndex].Meas = under;
				}
				if (this.InstParams[arrayIndex].Meas > over)
				{
					this.InstParams[arrayIndex].Meas = over;
				}
			}
			else if (Operators.CompareString(parameterId, "MEAS_STATUS", false) == 0)
			{
				// Status 1 and 2 pin Meas to Under or Over, 3 and 4 set it to 0; any other status
				// changes neither field.
				float status = value;
				if (status == 0f)
				{
					this.InstParams[arrayIndex].Meas_String = string.Empty;
				}
				else if (status == 1f)
				{
					this.InstParams[arrayIndex].Meas_String = "UNDER";
					this.InstParams[arrayIndex].Meas = under;
				}
				else if (status == 2f)
				{
					this.InstParams[arrayIndex].Meas_String = "OVER";
					this.InstParams[arrayIndex].Meas = over;
				}
				else if (status == 3f)
				{
					this.InstParams[arrayIndex].Meas_String = "CJ.ER";
					this.InstParams[arrayIndex].Meas = 0f;
				}
				else if (status == 4f)
				{
					this.InstParams[arrayIndex].Meas_String = "AZ.ER";
					this.InstParams[arrayIndex].Meas = 0f;
				}
			}
			else if (Operators.CompareString(parameterId, "AUX_MEAS", false) == 0)
			{
				this.InstParams[arrayIndex].MeasAux = value;
				if (value > 30000.0 / Math.Pow(10.0, decimals))
				{
					this.InstParams[arrayIndex].MeasAux_String = "ERR";
				}
				else
				{
					this.InstParams[arrayIndex].MeasAux_String = string.Empty;
				}
				if (this.InstParams[arrayIndex].MeasAux < under)
				{
					this.InstParams[arrayIndex].MeasAux = under;
				}
				if (this.InstParams[arrayIndex].MeasAux > over)
				{
					this.InstParams[arrayIndex].MeasAux = over;
				}
			}
			else if (Operators.CompareString(parameterId, "SP_OP", false) == 0)
			{
				this.InstParams[arrayIndex].SetPoint_Op = value;
				// Set points and alarms keep out-of-range values as read and only flag them ERR,
				// unlike the measurements, which are clamped.
				if (this.InstParams[arrayIndex].SetPoint_Op < under | this.InstParams[arrayIndex].SetPoint_Op > over)
				{
					this.InstParams[arrayIndex].SetPoint_Op_String = "ERR";
				}
				else
				{
					this.InstParams[arrayIndex].SetPoint_Op_String = string.Empty;
				}
			}
			else if (Operators.CompareString(parameterId, "SP1", false) == 0)
			{
				this.InstParams[arrayIndex].SetPoint_1 = value;
				if (this.InstParams[arrayIndex].SetPoint_1 < under | this.InstParams[arrayIndex].SetPoint_1 > over)
				{
					this.InstParams[arrayIndex].SetPoint_1_String = "ERR";
				}
				else
				{
					this.InstParams[arrayIndex].SetPoint_1_String = string.Empty;
				}
			}
			else if (Operators.CompareString(parameterId, "SP2", false) == 0)
			{
				this.InstParams[arrayIndex].SetPoint_2 = value;
				if (this.InstParams[arrayIndex].SetPoint_2 < under | this.InstParams[arrayIndex].SetPoint_2 > over)
				{
					this.InstParams[arrayIndex].SetPoint_2_String = "ERR";
				}
				else
				{
					this.InstParams[arrayIndex].SetPoint_2_String = string.Empty;
				}
			}
			else if (Operators.CompareString(parameterId, "SP3", false) == 0)
			{
				this.InstParams[arrayIndex].SetPoint_3 = value;
				if (this.InstParams[arrayIndex].SetPoint_3 < under | this.InstParams[arrayIndex].SetPoint_3 > over)
				{
					this.InstParams[arrayIndex].SetPoint_3_String = "ERR";
				}
				else
				{
					this.InstParams[arrayIndex].SetPoint_3_String = string.Empty;
				}
			}
			else if (Operators.CompareString(parameterId, "SP4", false) == 0)
			{
				this.InstParams[arrayIndex].SetPoint_4 = value;
				if (this.InstParams[arrayIndex].SetPoint_4 < under | this.InstParams[arrayIndex].SetPoint_4 > over)
				{
					this.InstParams[arrayIndex].SetPoint_4_String = "ERR";
				}
				else
				{
					this.InstParams[arrayIndex].SetPoint_4_String = string.Empty;
				}
			}
			else if (Operators.CompareString(parameterId, "PID", false) == 0)
			{
				// No check here: any value clears the string.
				this.InstParams[arrayIndex].Out_Pid = value;
				this.InstParams[arrayIndex].Out_Pid_String = string.Empty;
			}
			else if (Operators.CompareString(parameterId, "OUT1", false) == 0)
			{
				this.InstParams[arrayIndex].Out_1 = value;
				// ERR when the raw word is -32768 (bytes 0x80 0x00) after scaling, e.g. -3276.8
				// with 1 decimal; both sides are rounded to float the same way so the equality
				// holds.
				if (value == (float)(-32768.0 / Math.Pow(10.0, decimals)))
				{
					this.InstParams[arrayIndex].Out_1_String = "ERR";
				}
				else
				{
					this.InstParams[arrayIndex].Out_1_String = string.Empty;
				}
			}
			else if (Operators.CompareString(parameterId, "OUT2", false) == 0)
			{
				this.InstParams[arrayIndex].Out_2 = value;
				if (value == (float)(-32768.0 / Math.Pow(10.0, decimals)))
				{
					this.InstParams[arrayIndex].Out_2_String = "ERR";
				}
				else
				{
					this.InstParams[arrayIndex].Out_2_String = string.Empty;
				}
			}
			else if (Operators.CompareString(parameterId, "AL1", false) == 0)
			{
				this.InstParams[arrayIndex].Alarm_1 = value;
				if (this.InstParams[arrayIndex].Alarm_1 < under | this.InstParams[arrayIndex].Alarm_1 > over)
				{
					this.InstParams[arrayIndex].Alarm_1_String = "ERR";
				}
				else
				{
					this.InstParams[arrayIndex].Alarm_1_String = string.Empty;
				}
			}
			else if (Operators.CompareString(parameterId, "AL2", false) == 0)
			{
				this.InstParams[arrayIndex].Alarm_2 = value;
				if (this.InstParams[arrayIndex].Alarm_2 < under | this.InstParams[arrayIndex].Alarm_2 > over)
				{
					this.InstParams[arrayIndex].Alarm_2_String = "ERR";
				}
				else
				{
					this.InstParams[arrayIndex].Alarm_2_String = string.Empty;
				}
			}
			else if (Operators.CompareString(parameterId, "AL3", false) == 0)
			{
				this.InstParams[arrayIndex].Alarm_3 = value;
				if (this.InstParams[arrayIndex].Alarm_3 < under | this.InstParams[arrayIndex].Alarm_3 > over)
				{
					this.InstParams[arrayIndex].Alarm_3_String = "ERR";
				}
				else
				{
					this.InstParams[arrayIndex].Alarm_3_String = string.Empty;
				}
			}
			else if (Operators.CompareString(parameterId, "AL4", false) == 0)
			{
				this.InstParams[arrayIndex].Alarm_4 = value;
				if (this.InstParams[arrayIndex].Alarm_4 < under | this.InstParams[arrayIndex].Alarm_4 > over)
				{
					this.InstParams[arrayIndex].Alarm_4_String = "ERR";
				}
				else
				{
					this.InstParams[arrayIndex].Alarm_4_String = string.Empty;
				}
			}
			else if (Operators.CompareString(parameterId, "PB", false) == 0)
			{
				this.InstParams[arrayIndex].Pid_Pb = value;
				pidValue = this.InstParams[arrayIndex].Pid_Pb;
				// A PB reading of 0 shows as OFF.
				if (pidValue == 0f)
				{
					this.InstParams[arrayIndex].Pid_Pb_String = "OFF";
				}
				else
				{
					this.InstParams[arrayIndex].Pid_Pb_String = string.Empty;
				}
			}
			else if (Operators.CompareString(parameterId, "HYS", false) == 0)
			{
				this.InstParams[arrayIndex].Pid_Hys = value;
				if (value == (float)(-32768.0 / Math.Pow(10.0, decimals)))
				{
					this.InstParams[arrayIndex].Pid_Hys_String = "ERR";
				}
				else
				{
					this.InstParams[arrayIndex].Pid_Hys_String = string.Empty;
				}
			}
			else if (Operators.CompareString(parameterId, "TI", false) == 0)
			{
				this.InstParams[arrayIndex].Pid_Ti = value;
				pidValue = this.InstParams[arrayIndex].Pid_Ti;
				// Raw 32767 (bytes 0x7F 0xFF) shows INF and raw -32768 shows ERR; both set the
				// ReadString flag.
				if (pidValue == (float)(32767.0 / Math.Pow(10.0, decimals)))
				{
					this.InstParams[arrayIndex].Pid_Ti_String = "INF";
					this.InstParams[arrayIndex].Pid_Ti_ReadString = true;
				}
				else if (pidValue == (float)(-32768.0 / Math.Pow(10.0, decimals)))
				{
					this.InstParams[arrayIndex].Pid_Ti_String = "ERR";
					this.InstParams[arrayIndex].Pid_Ti_ReadString = true;
				}
				else
				{
					// Seconds shown as minutes.seconds, e.g. 125 gives "2.05"; both parts use the
					// rounded value.
					this.InstParams[arrayIndex].Pid_Ti_String = (checked((long)Math.Round(this.InstParams[arrayIndex].Pid_Ti)) / 60L).ToString() + "." + Strings.Format(Math.Round(this.InstParams[arrayIndex].Pid_Ti) % 60.0, "00");
					this.InstParams[arrayIndex].Pid_Ti_ReadString = false;
				}
			}
			else if (Operators.CompareString(parameterId, "TD", false) == 0)
			{
				this.InstParams[arrayIndex].Pid_Td = value;
				// Only -32768 is special here; a raw 32767 is formatted like any other value.
				if (value == (float)(-32768.0 / Math.Pow(10.0, decimals)))
				{
					this.InstParams[arrayIndex].Pid_Td_String = "ERR";
					this.InstParams[arrayIndex].Pid_Td_ReadString = true;
				}
				else
				{
					this.InstParams[arrayIndex].Pid_Td_String = (checked((long)Math.Round(this.InstParams[arrayIndex].Pid_Td)) / 60L).ToString() + "." + Strings.Format(Math.Round(this.InstParams[arrayIndex].Pid_Td) % 60.0, "00");
					this.InstParams[arrayIndex].Pid_Td_ReadString = false;
				}
			}
			else if (Operators.CompareString(parameterId, "AL1_S", false) == 0)
			{
				// 0 clears the alarm, 1 or 2 set it, and anything else gives ERR with the alarm
				// off.
				if (value == 0f)
				{
					this.InstParams[arrayIndex].Alarm_1_Status = false;
					this.InstParams[arrayIndex].Alarm_1_Status_String = string.Empty;
				}
				else if (value == 1f || value == 2f)
				{
					this.InstParams[arrayIndex].Alarm_1_Status = true;
					this.InstParams[arrayIndex].Alarm_1_Status_String = string.Empty;
				}
				else
				{
					this.InstParams[arrayIndex].Alarm_1_Status = false;
					this.InstParams[arrayIndex].Alarm_1_Status_String = "ERR";
				}
			}
			else if (Operators.CompareString(parameterId, "AL2_S", false) == 0)
			{
				if (value == 0f)
				{
					this.InstParams[arrayIndex].Alarm_2_Status = false;
					this.InstParams[arrayIndex].Alarm_2_Status_String = string.Empty;
				}
				else if (value == 1f || value == 2f)
				{
					this.InstParams[arrayIndex].Alarm_2_Status = true;
					this.InstParams[arrayIndex].Alarm_2_Status_String = string.Empty;
				}
				else
				{
					this.InstParams[arrayIndex].Alarm_2_Status = false;
					this.InstParams[arrayIndex].Alarm_2_Status_String = "ERR";
				}
			}
			else if (Operators.CompareString(parameterId, "AL3_S", false) == 0)
			{
				if (value == 0f)
				{
					this.InstParams[arrayIndex].Alarm_3_Status = false;
					this.InstParams[arrayIndex].Alarm_3_Status_String = string.Empty;
				}
				else if (value == 1f || value == 2f)
				{
					this.InstParams[arrayIndex].Alarm_3_Status = true;
					this.InstParams[arrayIndex].Alarm_3_Status_String = string.Empty;
				}
				else
				{
					this.InstParams[arrayIndex].Alarm_3_Status = false;
					this.InstParams[arrayIndex].Alarm_3_Status_String = "ERR";
				}
			}
			else if (Operators.CompareString(parameterId, "AL4_S", false) == 0)
			{
				if (value == 0f)
				{
					this.InstParams[arrayIndex].Alarm_4_Status = false;
					this.InstParams[arrayIndex].Alarm_4_Status_String = string.Empty;
				}
				else if (value == 1f || value == 2f)
				{
					this.InstParams[arrayIndex].Alarm_4_Status = true;
					this.InstParams[arrayIndex].Alarm_4_Status_String = string.Empty;
				}
				else
				{
					this.InstParams[arrayIndex].Alarm_4_Status = false;
					this.InstParams[arrayIndex].Alarm_4_Status_String = "ERR";
				}
			}
			else if (Operators.CompareString(parameterId, "TIMER_V", false) == 0)
			{
				// Outside 0 to 10000 the value is replaced by 0 with ERR; inside it is shown as
				// minutes.seconds, e.g. 3600 gives "60.00".
				if (value < 0f | value > 10000f)
				{
					this.InstParams[arrayIndex].Timer_Value = 0f;
					this.InstParams[arrayIndex].Timer_Value_String = "ERR";
					this.InstParams[arrayIndex].Timer_Value_ReadString = true;
				}
				else
				{
					this.InstParams[arrayIndex].Timer_Value = value;
					this.InstParams[arrayIndex].Timer_Value_String = (checked((long)Math.Round(this.InstParams[arrayIndex].Timer_Value)) / 60L).ToString() + "." + Strings.Format(Math.Round(this.InstParams[arrayIndex].Timer_Value) % 60.0, "00");
					this.InstParams[arrayIndex].Timer_Value_ReadString = false;
				}
			}
			else if (Operators.CompareString(parameterId, "TIMER_VEU", false) == 0)
			{
				// Any value from 0 to 1 passes, fractions included; outside that the unit becomes
				// 0 with ERR.
				if (value < 0f | value > 1f)
				{
					this.InstParams[arrayIndex].Timer_Value_U = 0f;
					this.InstParams[arrayIndex].Timer_Value_U_String = "ERR";
				}
				else
				{
					this.InstParams[arrayIndex].Timer_Value_U = value;
					this.InstParams[arrayIndex].Timer_Value_U_String = string.Empty;
				}
			}
			else if (Operators.CompareString(parameterId, "SMART_STS", false) == 0)
			{
				if (value < 0f | value > 2f)
				{
					this.InstParams[arrayIndex].Smart_Sts = Driver.enID.Smart_Status.errore;
				}
				else
				{
					// Rounded before the cast, e.g. 1.0 gives tune; the range check has already
					// limited it to 0 to 2.
					this.InstParams[arrayIndex].Smart_Sts = (Driver.enID.Smart_Status)checked((int)Math.Round(value));
				}
			}
		}
		
		/// <summary>
		/// Writes single coil 218 (function 5) with 0xFF00, the Modbus ON value; the 8-byte reply
		/// must echo the request and its CRC. One attempt only, and the port is not opened here.
		/// </summary>
		private bool _RemoteCtrl(int sAdd)
		{
			bool result;
			try
			{
				if (!this.Send(8, new byte[] { checked((byte)sAdd), 5, 0, 218, 255, 0 }))
				{
					throw new Exception();
				}
				result = true;
			}
			catch (Exception)
			{
				result = false;
			}
			return result;
		}
		
		/// <summary>
		/// Writes the same coil as _RemoteCtrl with 0x0000, the Modbus OFF value; one attempt, no
		/// port handling.
		/// </summary>
		private bool _LocalCtrl(int sAdd)
		{
			bool result;
			try
			{
				if (!this.Send(8, new byte[] { checked((byte)sAdd), 5, 0, 218, 0, 0 }))
				{
					throw new Exception();
				}
				result = true;
			}
			catch (Exception)
			{
				result = false;
			}
			return result;
		}
		
		/// <summary>
		/// Reads coil 218 with function 1; the 6-byte reply carries one data byte at index 3, cast
		/// straight to remoteStatus, so 0 is local and 1 remote.
		/// </summary>
		private Driver.enID.remoteStatus _AskRemoteStatus(int sAdd)
		{
			Driver.enID.remoteStatus result;
			try
			{
				if (!this.Send(6, new byte[] { checked((byte)sAdd), 1, 0, 218, 0, 1 }))
				{
					throw new Exception();
				}
				result = (Driver.enID.remoteStatus)this.idReply[3];
			}
			catch (Exception)
			{
				result = Driver.enID.remoteStatus.rmtStatusReturnError;
			}
			return result;
		}
		
		/// <summary>
		/// Reads register 120 once and returns a fixed name only when it holds 50; a failed read or
		/// any other value returns "None".
		/// </summary>
		private string _Manufacturer(int sAdd)
		{
			string result;
			try
			{
				if (!this.Send(7, new byte[] { checked((byte)sAdd), 3, 0, 120, 0, 1 }))
				{
					throw new Exception();
				}
				int lowPart = (int)this.idReply[4];
				int highPart = checked(256 * (int)this.idReply[3]);
				if (checked(highPart + lowPart) != 50)
				{
					throw new Exception();
				}
				result = "Sample Instruments";
			}
			catch (Exception)
			{
				result = "None";
			}
			return result;
		}
		
		/// <summary>
		/// Reads register 121 once; a failed read returns 99998, the same number as
		/// enID.errorValues.erGeneric.
		/// </summary>
		private float _FirmwareRevision(int sAdd)
		{
			float result;
			try
			{
				if (!this.Send(7, new byte[] { checked((byte)sAdd), 3, 0, 121, 0, 1 }))
				{
					throw new Exception();
				}
				int lowPart = (int)this.idReply[4];
				int highPart = checked(256 * (int)this.idReply[3]);
				// E.g. 215 gives 2.15.
				result = checked(lowPart + highPart) / 100f;
			}
			catch (Exception)
			{
				result = 99998f;
			}
			return result;
		}
		
		private Driver.instrumentFound _Type(int sAdd)
		{
			return this._InstrumentSearch(sAdd);
		}
		
		/// <summary>
		/// Returns true if comUsed stays set longer than timeout1 ms, false once it is clear. It
		/// spins without sleeping while the flag is set; after such a wait it sleeps timeout2 ms
		/// and checks again, so a holder that takes the link back within that pause is waited for
		/// as well. DateAndTime.Timer counts seconds since midnight, so a wait crossing midnight
		/// sees now below startTime and reports busy at once.
		/// </summary>
		private bool _ComIsBusy(double timeout1 = 5000.0, double timeout2 = 200.0)
		{
			bool hasWaited = false;
			timeout1 /= 1000.0;
			double startTime = DateAndTime.Timer;
			double endTime = startTime + timeout1;
			do
			{
				if (this.comUsed)
				{
					hasWaited = true;
				}
				while (this.comUsed)
				{
					double now = DateAndTime.Timer;
					if (now > endTime | now < startTime)
					{
						return true;
					}
				}
				// Never having been busy, the loop ends at once with no sleep.
				if (!hasWaited)
				{
					break;
				}
				Thread.Sleep(checked((int)Math.Round(timeout2)));
			}
			while (this.comUsed);
			return false;
		}
		
		/// <summary>
		/// Marks every status string of the slot ERR and clears the digital inputs, run flags,
		/// Smart_Sts and Timer_Value_U; the other numeric fields keep their last values.
		/// </summary>
		private void _FillErr(int arrayIndex)
		{
			int index = arrayIndex;
			this.InstParams[index].Alarm_1_Status_String = "ERR";
			this.InstParams[index].Alarm_1_String = "ERR";
			this.InstParams[index].Alarm_2_Status_String = "ERR";
			this.InstParams[index].Alarm_2_String = "ERR";
			this.InstParams[index].Alarm_3_Status_String = "ERR";
			this.InstParams[index].Alarm_3_String = "ERR";
			this.InstParams[index].Alarm_4_Status_String = "ERR";
			this.InstParams[index].Alarm_4_String = "ERR";
			this.InstParams[index].Meas_String = "ERR";
			this.InstParams[index].MeasAux_String = "ERR";
			this.InstParams[index].Out_1_String = "ERR";
			this.InstParams[index].Out_2_String = "ERR";
			this.InstParams[index].Out_Pid_String = "ERR";
			this.InstParams[index].Pid_Hys_String = "ERR";
			this.InstParams[index].Pid_Pb_String = "ERR";
			this.InstParams[index].Pid_Td_ReadString = true;
			this.InstParams[index].Pid_Td_String = "ERR";
			this.InstParams[index].Pid_Ti_ReadString = true;
			this.InstParams[index].Pid_Ti_String = "ERR";
			this.InstParams[index].SetPoint_1_String = "ERR";
			this.InstParams[index].SetPoint_2_String = "ERR";
			this.InstParams[index].SetPoint_3_String = "ERR";
			this.InstParams[index].SetPoint_4_String = "ERR";
			this.InstParams[index].SetPoint_Op_String = "ERR";
			this.InstParams[index].Timer_Value_String = "ERR";
			this.InstParams[index].Timer_Value_U = 0f;
			this.InstParams[index].Timer_Value_U_String = "ERR";
			this.InstParams[index].Smart_Sts = Driver.enID.Smart_Status.errore;
			this.InstParams[index].Dig_Inp_1 = false;
			this.InstParams[index].Dig_Inp_2 = false;
			this.InstParams[index].Dig_Inp_3 = false;
			this.InstParams[index].Run_Sts = false;
			this.InstParams[index].Hold_Sts = false;
			this.InstParams[index].Tracking_Sts = false;
		}
		
		/// <summary>
		/// Reads four registers from 118 (function 3, 13-byte reply): code118 is register 118 from
		/// bytes 3 and 4, code121 register 121 from bytes 9 and 10. Below 40960 code121 keeps only
		/// its last two decimal digits, e.g. 215 gives 15. Any failure leaves found false and both
		/// codes 0.
		/// </summary>
		private Driver.instrumentFound _InstrumentSearch(int sAdd)
		{
			Driver.instrumentFound result = default(Driver.instrumentFound);
			result.found = false;
			result.code118 = 0;
			result.code121 = 0;
			try
			{
				if (!this.Send(13, new byte[] { checked((byte)sAdd), 3, 0, 118, 0, 4 }))
				{
					throw new Exception();
				}
				checked
				{
					result.found = true;
					result.code118 = (int)this.idReply[4] + 256 * (int)this.idReply[3];
					result.code121 = (int)this.idReply[10] + 256 * (int)this.idReply[9];
					if (result.code121 < 40960)
					{
						result.code121 %= 100;
					}
				}
			}
			catch (Exception)
			{
			}
			return result;
		}
		
		/// <summary>
		/// Case-insensitive match of the plan's Type against the programmer type name, done by
		/// upper-casing the Type first.
		/// </summary>
		private bool Is_K1P_programmer(int cSstructure_Index)
		{
			if (Operators.CompareString(Strings.UCase(this.cSstructure[cSstructure_Index].Type), "K1X PROGRAMMER", false) == 0)
			{
				return true;
			}
			return false;
		}
		
		/// <summary>
		/// Case-insensitive match against the controller type name, like Is_K1P_programmer.
		/// </summary>
		private bool Is_K1x_controller(int cSstructure_Index)
		{
			if (Operators.CompareString(Strings.UCase(this.cSstructure[cSstructure_Index].Type), "K1X CONTROLLER", false) == 0)
			{
				return true;
			}
			return false;
		}
		
		/// <summary>
		/// Writes a program header: initial set point ×10 to register 1000 + (programNumber − 1) ×
		/// 100, e.g. 1100 for program 2, and 500 ms later the repetition count two registers
		/// higher. Both use function 6, whose reply must echo the request, with up to idRetryNumber
		/// attempts; e.g. a set point of 25.3 goes out as 253.
		/// </summary>
		private bool _K1P_WriteProgram_S2(int sAdd, int programNumber, Driver.strctr_Program_K1P program)
		{
			bool sent = false;
			byte[] frame;
			byte[] word = new byte[2];
			int delay = 500;
			int baseRegister = checked(1000 + (programNumber - 1) * 100);
			try
			{
				if (this.idOpenPortEachTime)
				{
					this.ComPort_Open(this.Rs.Port);
				}
				frame = new byte[6];
				frame[0] = checked((byte)sAdd);
				frame[1] = 6;
				word = this._NumberToByte(baseRegister);
				frame[2] = word[0];
				frame[3] = word[1];
				word = this._NumberToByte(checked((int)Math.Round((float)(program.initialSetPoint * 10f))));
				frame[4] = word[0];
				frame[5] = word[1];
				for (int attempt = 1; attempt <= this.idRetryNumber; attempt++)
				{
					sent = this.Send(8, frame);
					if (sent)
					{
						break;
					}
				}
				if (!sent)
				{
					throw new Exception();
				}
				Thread.Sleep(delay);
				frame = new byte[6];
				frame[0] = checked((byte)sAdd);
				frame[1] = 6;
				word = this._NumberToByte(checked(baseRegister + 2));
				frame[2] = word[0];
				frame[3] = word[1];
				word = this._NumberToByte(program.prgRepetition);
				frame[4] = word[0];
				frame[5] = word[1];
				for (int attempt = 1; attempt <= this.idRetryNumber; attempt++)
				{
					sent = this.Send(8, frame);
					if (sent)
					{
						break;
					}
				}
				if (!sent)
				{
					throw new Exception();
				}
			}
			catch (Exception)
			{
				if (this.idOpenPortEachTime)
				{
					this.Rs.Close();
				}
				return false;
			}
			if (this.idOpenPortEachTime)
			{
				this.Rs.Close();
			}
			return true;
		}
		
		/// <summary>
		/// Writes one segment from register base + 4 + 3 × prgStep, e.g. step 2 of program 1 starts
		/// at 1010. Normally one function 16 frame writes three registers: set point ×10, time
		/// unit, and time, sent ×10 for unit 2 and rounded for others. When the scaled set point is
		/// exactly 32767 only that register is written, with function 6. Both replies are 8 bytes,
		/// checked by ReplyCheck for their function.
		/// </summary>
		private bool _K1P_WriteProgram_S3(int sAdd, int programNumber, Driver.strctr_Program_K1P program, int prgStep)
		{
			bool sent = false;
			byte[] frame;
			byte[] word = new byte[2];
			int baseRegister = checked(1000 + (programNumber - 1) * 100);
			try
			{
				if (this.idOpenPortEachTime)
				{
					this.ComPort_Open(this.Rs.Port);
				}
				if (program.prgSegments[prgStep].segmentSetPoint * 10f != 32767f)
				{
					frame = new byte[13];
					frame[0] = checked((byte)sAdd);
					frame[1] = 16;
					word = this._NumberToByte(checked(baseRegister + 4 + prgStep * 3));
					frame[2] = word[0];
					frame[3] = word[1];
					frame[4] = 0;
					frame[5] = 3;
					// Byte count of the data: three registers × 2.
					frame[6] = 6;
					word = this._NumberToByte(checked((int)Math.Round((float)(program.prgSegments[prgStep].segmentSetPoint * 10f))));
					frame[7] = word[0];
					frame[8] = word[1];
					frame[9] = 0;
					frame[10] = checked((byte)program.prgSegments[prgStep].segmentTimeEngUnit);
					if (program.prgSegments[prgStep].segmentTimeEngUnit == 2)
					{
						word = this._NumberToByte(checked((int)Math.Round((float)(program.prgSegments[prgStep].segmentTimeValue * 10f))));
						frame[11] = word[0];
						frame[12] = word[1];
					}
					else
					{
						word = this._NumberToByte(checked((int)Math.Round(program.prgSegments[prgStep].segmentTimeValue)));
						frame[11] = word[0];
						frame[12] = word[1];
					}
				}
				else
				{
					frame = new byte[6];
					frame[0] = checked((byte)sAdd);
					frame[1] = 6;
					word = this._NumberToByte(checked(baseRegister + 4 + prgStep * 3));
					frame[2] = word[0];
					frame[3] = word[1];
					word = this._NumberToByte(checked((int)Math.Round((float)(program.prgSegments[prgStep].segmentSetPoint * 10f))));
					frame[4] = word[0];
					frame[5] = word[1];
				}
				for (int attempt = 1; attempt <= this.idRetryNumber; attempt++)
				{
					sent = this.Send(8, frame);
					if (sent)
					{
						break;
					}
				}
				if (!sent)
				{
					throw new Exception();
				}
			}
			catch (Exception)
			{
				if (this.idOpenPortEachTime)
				{
					this.Rs.Close();
				}
				return false;
			}
			if (this.idOpenPortEachTime)
			{
				this.Rs.Close();
			}
			return true;
		}
		
		/// <summary>
		/// Writes a whole program with single-register writes: the header as in
		/// _K1P_WriteProgram_S2, then for segments 0 to firstNoProgrammedSegment − 1 the set point,
		/// unit and time registers, pausing 500 ms after the header writes and after each segment.
		/// prgSegments must hold at least firstNoProgrammedSegment entries. The first register that
		/// fails every attempt ends with false; nothing written before it is undone.
		/// </summary>
		private bool __K1P_WriteProgram(int sAdd, int programNumber, Driver.strctr_Program_K1P program)
		{
			bool sent = false;
			byte[] frame;
			byte[] word = new byte[2];
			int delay = 500;
			int baseRegister = checked(1000 + (programNumber - 1) * 100);
			try
			{
				if (this.idOpenPortEachTime)
				{
					this.ComPort_Open(this.Rs.Port);
				}
				frame = new byte[6];
				frame[0] = checked((byte)sAdd);
				frame[1] = 6;
				word = this._NumberToByte(baseRegister);
				frame[2] = word[0];
				frame[3] = word[1];
				word = this._NumberToByte(checked((int)Math.Round((float)(program.initialSetPoint * 10f))));
				frame[4] = word[0];
				frame[5] = word[1];
				for (int attempt = 1; attempt <= this.idRetryNumber; attempt++)
				{
					sent = this.Send(8, frame);
					if (sent)
					{
						break;
					}
				}
				if (!sent)
				{
					throw new Exception();
				}
				Thread.Sleep(delay);
				frame = new byte[6];
				frame[0] = checked((byte)sAdd);
				frame[1] = 6;
				word = this._NumberToByte(checked(baseRegister + 2));
				frame[2] = word[0];
				frame[3] = word[1];
				word = this._NumberToByte(program.prgRepetition);
				frame[4] = word[0];
				frame[5] = word[1];
				for (int attempt = 1; attempt <= this.idRetryNumber; attempt++)
				{
					sent = this.Send(8, frame);
					if (sent)
					{
						break;
					}
				}
				if (!sent)
				{
					throw new Exception();
				}
				Thread.Sleep(delay);
				int lastSegment = checked(program.firstNoProgrammedSegment - 1);
				for (int segment = 0; segment <= lastSegment; segment++)
				{
					// Conversion.Int truncates toward negative infinity before the compare, unlike
					// the exact compare in _K1P_WriteProgram_S3; a matching segment gets only its
					// set point written.
					if (Conversion.Int(program.prgSegments[segment].segmentSetPoint * 10f) != 32767f)
					{
						frame = new byte[6];
						frame[0] = checked((byte)sAdd);
						frame[1] = 6;
						word = this._NumberToByte(checked(baseRegister + 4 + segment * 3));
						frame[2] = word[0];
						frame[3] = word[1];
						word = this._NumberToByte(checked((int)Math.Round((float)(program.prgSegments[segment].segmentSetPoint * 10f))));
						frame[4] = word[0];
						frame[5] = word[1];
						for (int attempt = 1; attempt <= this.idRetryNumber; attempt++)
						{
							sent = this.Send(8, frame);
							if (sent)
							{
								break;
							}
						}
						if (!sent)
						{
							throw new Exception();
						}
						frame = new byte[6];
						frame[0] = checked((byte)sAdd);
						frame[1] = 6;
						word = this._NumberToByte(checked(baseRegister + 5 + segment * 3));
						frame[2] = word[0];
						frame[3] = word[1];
						// The unit goes in the low byte with a high byte of 0.
						frame[4] = 0;
						frame[5] = checked((byte)program.prgSegments[segment].segmentTimeEngUnit);
						for (int attempt = 1; attempt <= this.idRetryNumber; attempt++)
						{
							sent = this.Send(8, frame);
							if (sent)
							{
								break;
							}
						}
						if (!sent)
						{
							throw new Exception();
						}
						frame = new byte[6];
						frame[0] = checked((byte)sAdd);
						frame[1] = 6;
						word = this._NumberToByte(checked(baseRegister + 6 + segment * 3));
						frame[2] = word[0];
						frame[3] = word[1];
						// Unit 2 sends the time ×10, e.g. 1.5 as 15; other units send it rounded.
						if (program.prgSegments[segment].segmentTimeEngUnit == 2)
						{
							word = this._NumberToByte(checked((int)Math.Round((float)(program.prgSegments[segment].segmentTimeValue * 10f))));
							frame[4] = word[0];
							frame[5] = word[1];
						}
						else
						{
							word = this._NumberToByte(checked((int)Math.Round(program.prgSegments[segment].segmentTimeValue)));
							frame[4] = word[0];
							frame[5] = word[1];
						}
						for (int attempt = 1; attempt <= this.idRetryNumber; attempt++)
						{
							sent = this.Send(8, frame);
							if (sent)
							{
								break;
							}
						}
						if (!sent)
						{
							throw new Exception();
						}
					}
					else
					{
						frame = new byte[6];
						frame[0] = checked((byte)sAdd);
						frame[1] = 6;
						word = this._NumberToByte(checked(baseRegister + 4 + segment * 3));
						frame[2] = word[0];
						frame[3] = word[1];
						word = this._NumberToByte(checked((int)Math.Round((float)(program.prgSegments[segment].segmentSetPoint * 10f))));
						frame[4] = word[0];
						frame[5] = word[1];
						for (int attempt = 1; attempt <= this.idRetryNumber; attempt++)
						{
							sent = this.Send(8, frame);
							if (sent)
							{
								break;
							}
						}
						if (!sent)
						{
							throw new Exception();
						}
					}
					Thread.Sleep(delay);
				}
			}
			catch (Exception)
			{
				if (this.idOpenPortEachTime)
				{
					this.Rs.Close();
				}
				return false;
			}
			if (this.idOpenPortEachTime)
			{
				this.Rs.Close();
			}
			return true;
		}
		
		/// <summary>
		/// Five reads fill K1PStatus and the set point limits in K1Pprograms, then copy the inputs
		/// and run flags into InstParams[1]. Any read that fails every attempt stops the rest and
		/// leaves areRealData false.
		/// </summary>
		private bool _K1P_ReadStatus(int sAdd)
		{
			bool sent = false;
			try
			{
				if (this.idOpenPortEachTime)
				{
					this.ComPort_Open(this.Rs.Port);
				}
				for (int attempt = 1; attempt <= this.idRetryNumber; attempt++)
				{
					// Registers 153 to 157: reply byte 4 is the low byte of 153 (device status)
					// and byte 12 the low byte of 157 (running mode).
					sent = this.Send(15, new byte[] { checked((byte)sAdd), 3, 0, 153, 0, 5 });
					if (sent)
					{
						break;
					}
				}
				if (!sent)
				{
					throw new Exception();
				}
				int status;
				// Bytes above 4 become -1, which casts to ErrorX.
				if (this.idReply[4] > 4)
				{
					status = -1;
				}
				else
				{
					status = this.idReply[4];
				}
				this.K1PStatus.deviceStatus.deviceStatus = (Driver.enID.K1x_DeviceStatus)status;
				if (this.idReply[12] > 4)
				{
					status = -1;
				}
				else
				{
					status = this.idReply[12];
				}
				this.K1PStatus.deviceStatus.deviceRunningMode = (Driver.enID.K1x_RunningMode)status;
				for (int attempt = 1; attempt <= this.idRetryNumber; attempt++)
				{
					// Registers 606 to 608 (2 × 256 + 94); a nonzero low byte sets each input.
					sent = this.Send(11, new byte[] { checked((byte)sAdd), 3, 2, 94, 0, 3 });
					if (sent)
					{
						break;
					}
				}
				if (!sent)
				{
					throw new Exception();
				}
				this.K1PStatus.digitalInputStatus.digitalInput1 = (this.idReply[4] != 0);
				this.K1PStatus.digitalInputStatus.digitalInput2 = (this.idReply[6] != 0);
				this.K1PStatus.digitalInputStatus.digitalInput3 = (this.idReply[8] != 0);
				for (int attempt = 1; attempt <= this.idRetryNumber; attempt++)
				{
					// Registers 415 and 416 (1 × 256 + 159), each decoded with one decimal.
					sent = this.Send(9, new byte[] { checked((byte)sAdd), 3, 1, 159, 0, 2 });
					if (sent)
					{
						break;
					}
				}
				if (!sent)
				{
					throw new Exception();
				}
				this.K1Pprograms.setPointLowLimit = this.ByteToSingle(this.idReply[3], this.idReply[4], 1);
				this.K1Pprograms.setPointHighLimit = this.ByteToSingle(this.idReply[5], this.idReply[6], 1);
				for (int attempt = 1; attempt <= this.idRetryNumber; attempt++)
				{
					// Registers 630 to 639 (2 × 256 + 118): programmer status in the low byte of
					// 630, then program, segment, set point with one decimal, and the hours,
					// minutes and seconds of endProgramTime and endSegmentTime, one register each.
					sent = this.Send(25, new byte[] { checked((byte)sAdd), 3, 2, 118, 0, 10 });
					if (sent)
					{
						break;
					}
				}
				if (!sent)
				{
					throw new Exception();
				}
				// Programmer status bytes above 8 become ErrorX.
				if (this.idReply[4] > 8)
				{
					status = -1;
				}
				else
				{
					status = this.idReply[4];
				}
				checked
				{
					this.K1PStatus.deviceStatus.programmerStatus = (Driver.enID.K1P_ProgrammerStatus)status;
					this.K1PStatus.selectedProgram = (int)Math.Round(this.ByteToSingle(this.idReply[5], this.idReply[6], 0));
					this.K1PStatus.segmentExecuted = (int)Math.Round(this.ByteToSingle(this.idReply[7], this.idReply[8], 0));
					this.K1PStatus.setPoint = this.ByteToSingle(this.idReply[9], this.idReply[10], 1);
					this.K1PStatus.endProgramTime.endTimeHH = (int)Math.Round(this.ByteToSingle(this.idReply[11], this.idReply[12], 0));
					this.K1PStatus.endProgramTime.endTimeMM = (int)Math.Round(this.ByteToSingle(this.idReply[13], this.idReply[14], 0));
					this.K1PStatus.endProgramTime.endTimeSS = (int)Math.Round(this.ByteToSingle(this.idReply[15], this.idReply[16], 0));
					this.K1PStatus.endSegmentTime.endTimeHH = (int)Math.Round(this.ByteToSingle(this.idReply[17], this.idReply[18], 0));
					this.K1PStatus.endSegmentTime.endTimeMM = (int)Math.Round(this.ByteToSingle(this.idReply[19], this.idReply[20], 0));
					this.K1PStatus.endSegmentTime.endTimeSS = (int)Math.Round(this.ByteToSingle(this.idReply[21], this.idReply[22], 0));
				}
				for (int attempt = 1; attempt <= this.idRetryNumber; attempt++)
				{
					// Registers 640 to 643: endRepetitions and the three endComplPrgrTime fields.
					sent = this.Send(13, new byte[] { checked((byte)sAdd), 3, 2, 128, 0, 4 });
					if (sent)
					{
						break;
					}
				}
				if (!sent)
				{
					throw new Exception();
				}
				checked
				{
					this.K1PStatus.endRepetitions = (int)Math.Round(this.ByteToSingle(this.idReply[3], this.idReply[4], 0));
					this.K1PStatus.endComplPrgrTime.endTimeHH = (int)Math.Round(this.ByteToSingle(this.idReply[5], this.idReply[6], 0));
					this.K1PStatus.endComplPrgrTime.endTimeMM = (int)Math.Round(this.ByteToSingle(this.idReply[7], this.idReply[8], 0));
					this.K1PStatus.endComplPrgrTime.endTimeSS = (int)Math.Round(this.ByteToSingle(this.idReply[9], this.idReply[10], 0));
				}
				int instrument = 1;
				this.InstParams[instrument].Dig_Inp_1 = this.K1PStatus.digitalInputStatus.digitalInput1;
				this.InstParams[instrument].Dig_Inp_2 = this.K1PStatus.digitalInputStatus.digitalInput2;
				this.InstParams[instrument].Dig_Inp_3 = this.K1PStatus.digitalInputStatus.digitalInput3;
				// Hold states count as running too, so Run_Sts alone does not tell run from hold;
				// tracking likewise. Idle states and ErrorX clear all three flags.
				switch (this.K1PStatus.deviceStatus.programmerStatus)
				{
				case Driver.enID.K1P_ProgrammerStatus.Run:
				case Driver.enID.K1P_ProgrammerStatus.Recovery:
					this.InstParams[instrument].Run_Sts = true;
					this.InstParams[instrument].Hold_Sts = false;
					this.InstParams[instrument].Tracking_Sts = false;
					break;
				case Driver.enID.K1P_ProgrammerStatus.Hold_KeyboardModbusCommand:
				case Driver.enID.K1P_ProgrammerStatus.Hold_DoorOpeningFromHOLD:
				case Driver.enID.K1P_ProgrammerStatus.Hold_DoorOpeningFromRUN:
					this.InstParams[instrument].Run_Sts = true;
					this.InstParams[instrument].Hold_Sts = true;
					this.InstParams[instrument].Tracking_Sts = false;
					break;
				case Driver.enID.K1P_ProgrammerStatus.Tracking:
				case Driver.enID.K1P_ProgrammerStatus.TrackingDuringRecovery:
					this.InstParams[instrument].Run_Sts = true;
					this.InstParams[instrument].Hold_Sts = false;
					this.InstParams[instrument].Tracking_Sts = true;
					break;
				default:
					this.InstParams[instrument].Run_Sts = false;
					this.InstParams[instrument].Hold_Sts = false;
					this.InstParams[instrument].Tracking_Sts = false;
					break;
				}
			}
			catch (Exception)
			{
				if (this.idOpenPortEachTime)
				{
					this.Rs.Close();
				}
				this.K1PStatus.areRealData = false;
				return false;
			}
			if (this.idOpenPortEachTime)
			{
				this.Rs.Close();
			}
			this.K1PStatus.areRealData = true;
			return true;
		}
		
		/// <summary>
		/// Register 164 at zero means a single program of 8 segments; otherwise register 241 gives
		/// 0, 1 or 2 for 32, 16 or 8 segments per program, and any other value fails. On failure
		/// areRealData is false while fields set before it keep their new values.
		/// </summary>
		private bool _K1P_ReadMultiProgramOption(int sAdd)
		{
			bool sent = false;
			try
			{
				if (this.idOpenPortEachTime)
				{
					this.ComPort_Open(this.Rs.Port);
				}
				for (int attempt = 1; attempt <= this.idRetryNumber; attempt++)
				{
					sent = this.Send(7, new byte[] { checked((byte)sAdd), 3, 0, 164, 0, 1 });
					if (sent)
					{
						break;
					}
				}
				if (!sent)
				{
					throw new Exception();
				}
				if (this.idReply[4] == 0)
				{
					this.K1PmultiProgramOption.isMultiprogram = false;
					this.K1PmultiProgramOption.segmentsPerProgram = 8;
				}
				else
				{
					this.K1PmultiProgramOption.isMultiprogram = true;
				}
				if (this.K1PmultiProgramOption.isMultiprogram)
				{
					for (int attempt = 1; attempt <= this.idRetryNumber; attempt++)
					{
						sent = this.Send(7, new byte[] { checked((byte)sAdd), 3, 0, 241, 0, 1 });
						if (sent)
						{
							break;
						}
					}
					if (!sent)
					{
						throw new Exception();
					}
					switch (this.idReply[4])
					{
					case 0:
						this.K1PmultiProgramOption.segmentsPerProgram = 32;
						break;
					case 1:
						this.K1PmultiProgramOption.segmentsPerProgram = 16;
						break;
					case 2:
						this.K1PmultiProgramOption.segmentsPerProgram = 8;
						break;
					default:
						throw new Exception();
					}
				}
			}
			catch (Exception)
			{
				if (this.idOpenPortEachTime)
				{
					this.Rs.Close();
				}
				this.K1PmultiProgramOption.areRealData = false;
				return false;
			}
			if (this.idOpenPortEachTime)
			{
				this.Rs.Close();
			}
			this.K1PmultiProgramOption.areRealData = true;
			return true;
		}
		
		/// <summary>
		/// Claims comUsed without waiting, reads the option and limits as
		/// _K1P_ReadMultiProgramOption and _K1P_ReadSetPointLimits do, allocates the segment arrays
		/// for the requested program and reads it. prgNumber 0 reads every program the split
		/// allows, 1 to 4 one program; a program the split does not allow, or any other number,
		/// fails. comUsed is cleared on both exits, whoever had set it.
		/// </summary>
		private bool _K1P_ReadPrograms(int sAdd, int prgNumber)
		{
			bool readOk = false;
			this.comUsed = true;
			try
			{
				if (this.idOpenPortEachTime)
				{
					this.ComPort_Open(this.Rs.Port);
				}
				for (int attempt = 1; attempt <= this.idRetryNumber; attempt++)
				{
					readOk = this.Send(7, new byte[] { checked((byte)sAdd), 3, 0, 164, 0, 1 });
					if (readOk)
					{
						break;
					}
				}
				if (!readOk)
				{
					throw new Exception();
				}
				if (this.idReply[4] == 0)
				{
					this.K1Pprograms.isMultiprogram = false;
					this.K1Pprograms.segmentsPerProgram = 8;
				}
				else
				{
					this.K1Pprograms.isMultiprogram = true;
				}
				for (int attempt = 1; attempt <= this.idRetryNumber; attempt++)
				{
					readOk = this.Send(9, new byte[] { checked((byte)sAdd), 3, 1, 159, 0, 2 });
					if (readOk)
					{
						break;
					}
				}
				if (!readOk)
				{
					throw new Exception();
				}
				this.K1Pprograms.setPointLowLimit = this.ByteToSingle(this.idReply[3], this.idReply[4], 1);
				this.K1Pprograms.setPointHighLimit = this.ByteToSingle(this.idReply[5], this.idReply[6], 1);
				if (this.K1Pprograms.isMultiprogram)
				{
					for (int attempt = 1; attempt <= this.idRetryNumber; attempt++)
					{
						readOk = this.Send(7, new byte[] { checked((byte)sAdd), 3, 0, 241, 0, 1 });
						if (readOk)
						{
							break;
						}
					}
					if (!readOk)
					{
						throw new Exception();
					}
					switch (this.idReply[4])
					{
					case 0:
						this.K1Pprograms.segmentsPerProgram = 32;
						break;
					case 1:
						this.K1Pprograms.segmentsPerProgram = 16;
						break;
					case 2:
						this.K1Pprograms.segmentsPerProgram = 8;
						break;
					default:
						throw new Exception();
					}
				}
				// With 32 segments only program 1 exists, with 16 programs 1 and 2, with 8 all
				// four, and a single-program device has only program 1. The arrays are created
				// anew, so earlier contents are dropped.
				switch (prgNumber)
				{
				case 0:
					if (!this.K1Pprograms.isMultiprogram)
					{
						this.K1Pprograms.program1.prgSegments = new Driver.strctr_Segments_K1P[this.K1Pprograms.segmentsPerProgram];
						this.K1Pprograms.program2.prgSegments = null;
						this.K1Pprograms.program3.prgSegments = null;
						this.K1Pprograms.program4.prgSegments = null;
					}
					else
					{
						this.K1Pprograms.program1.prgSegments = new Driver.strctr_Segments_K1P[this.K1Pprograms.segmentsPerProgram];
						if (this.K1Pprograms.segmentsPerProgram != 32)
						{
							this.K1Pprograms.program2.prgSegments = new Driver.strctr_Segments_K1P[this.K1Pprograms.segmentsPerProgram];
						}
						else
						{
							this.K1Pprograms.program2.prgSegments = null;
						}
						if (this.K1Pprograms.segmentsPerProgram == 8)
						{
							this.K1Pprograms.program3.prgSegments = new Driver.strctr_Segments_K1P[this.K1Pprograms.segmentsPerProgram];
						}
						else
						{
							this.K1Pprograms.program3.prgSegments = null;
						}
						if (this.K1Pprograms.segmentsPerProgram == 8)
						{
							this.K1Pprograms.program4.prgSegments = new Driver.strctr_Segments_K1P[this.K1Pprograms.segmentsPerProgram];
						}
						else
						{
							this.K1Pprograms.program4.prgSegments = null;
						}
					}
					break;
				case 1:
					this.K1Pprograms.program1.prgSegments = new Driver.strctr_Segments_K1P[this.K1Pprograms.segmentsPerProgram];
					break;
				case 2:
					if (!this.K1Pprograms.isMultiprogram)
					{
						throw new Exception();
					}
					if (this.K1Pprograms.segmentsPerProgram == 32)
					{
						throw new Exception();
					}
					this.K1Pprograms.program2.prgSegments = new Driver.strctr_Segments_K1P[this.K1Pprograms.segmentsPerProgram];
					break;
				case 3:
					if (!this.K1Pprograms.isMultiprogram)
					{
						throw new Exception();
					}
					if (this.K1Pprograms.segmentsPerProgram != 8)
					{
						throw new Exception();
					}
					this.K1Pprograms.program3.prgSegments = new Driver.strctr_Segments_K1P[this.K1Pprograms.segmentsPerProgram];
					break;
				case 4:
					if (!this.K1Pprograms.isMultiprogram)
					{
						throw new Exception();
					}
					if (this.K1Pprograms.segmentsPerProgram != 8)
					{
						throw new Exception();
					}
					this.K1Pprograms.program4.prgSegments = new Driver.strctr_Segments_K1P[this.K1Pprograms.segmentsPerProgram];
					break;
				default:
					throw new Exception();
				}
				// The read methods fill exactly segmentsPerProgram entries of these arrays, so
				// they must be allocated first.
				switch (prgNumber)
				{
				case 0:
					if (this.K1Pprograms.program1.prgSegments != null)
					{
						readOk = this._K1P_ReadProgram_1(sAdd);
						if (!readOk)
						{
							throw new Exception();
						}
					}
					if (this.K1Pprograms.program2.prgSegments != null)
					{
						readOk = this._K1P_ReadProgram_2(sAdd);
						if (!readOk)
						{
							throw new Exception();
						}
					}
					if (this.K1Pprograms.program3.prgSegments != null)
					{
						readOk = this._K1P_ReadProgram_3(sAdd);
						if (!readOk)
						{
							throw new Exception();
						}
					}
					if (this.K1Pprograms.program4.prgSegments != null)
					{
						readOk = this._K1P_ReadProgram_4(sAdd);
						if (!readOk)
						{
							throw new Exception();
						}
					}
					break;
				case 1:
					readOk = this._K1P_ReadProgram_1(sAdd);
					if (!readOk)
					{
						throw new Exception();
					}
					break;
				case 2:
					readOk = this._K1P_ReadProgram_2(sAdd);
					if (!readOk)
					{
						throw new Exception();
					}
					break;
				case 3:
					readOk = this._K1P_ReadProgram_3(sAdd);
					if (!readOk)
					{
						throw new Exception();
					}
					break;
				case 4:
					readOk = this._K1P_ReadProgram_4(sAdd);
					if (!readOk)
					{
						throw new Exception();
					}
					break;
				default:
					throw new Exception();
				}
			}
			catch (Exception)
			{
				if (this.idOpenPortEachTime)
				{
					this.Rs.Close();
				}
				this.K1Pprograms.areRealData = false;
				this.comUsed = false;
				return false;
			}
			if (this.idOpenPortEachTime)
			{
				this.Rs.Close();
			}
			this.K1Pprograms.areRealData = true;
			this.comUsed = false;
			return true;
		}
		
		/// <summary>
		/// Reads program 1's header at register 1000 (3 × 256 + 232): initial set point with one
		/// decimal, firstNoProgrammedSegment from the low byte of 1001 and repetitions from 1002.
		/// Segments are then read in pairs, six registers from 1004 + 3 × segment, e.g. the pair 2
		/// and 3 starts at 1010. It does no port handling itself and needs prgSegments sized to
		/// segmentsPerProgram, which is always even here.
		/// </summary>
		private bool _K1P_ReadProgram_1(int sAdd)
		{
			bool sent = false;
			int registerHigh = 3;
			int registerLow = 232;
			int decimals;
			try
			{
				for (int attempt = 1; attempt <= this.idRetryNumber; attempt++)
				{
					sent = this.Send(11, new byte[] { checked((byte)sAdd), 3, checked((byte)registerHigh), checked((byte)registerLow), 0, 3 });
					if (sent)
					{
						break;
					}
				}
				if (!sent)
				{
					throw new Exception();
				}
				this.K1Pprograms.program1.initialSetPoint = this.ByteToSingle(this.idReply[3], this.idReply[4], 1);
				this.K1Pprograms.program1.firstNoProgrammedSegment = this.idReply[6];
				this.K1Pprograms.program1.prgRepetition = checked((int)Math.Round(this.ByteToSingle(this.idReply[7], this.idReply[8], 0)));
				int lastSegment = checked(this.K1Pprograms.segmentsPerProgram - 1);
				for (int segment = 0; segment <= lastSegment; segment = checked(segment + 2))
				{
					registerHigh = checked(1004 + segment * 3) / 256;
					registerLow = checked(1004 + segment * 3) % 256;
					for (int attempt = 1; attempt <= this.idRetryNumber; attempt++)
					{
						sent = this.Send(17, new byte[] { checked((byte)sAdd), 3, checked((byte)registerHigh), checked((byte)registerLow), 0, 6 });
						if (sent)
						{
							break;
						}
					}
					if (!sent)
					{
						throw new Exception();
					}
					// Bytes 3 to 8 hold the even segment's set point, unit (low byte at 6) and
					// time, bytes 9 to 14 the odd segment's; time has one decimal when its unit is
					// 2.
					this.K1Pprograms.program1.prgSegments[segment].segmentSetPoint = this.ByteToSingle(this.idReply[3], this.idReply[4], 1);
					this.K1Pprograms.program1.prgSegments[segment].segmentTimeEngUnit = this.idReply[6];
					decimals = (this.idReply[6] == 2) ? 1 : 0;
					this.K1Pprograms.program1.prgSegments[segment].segmentTimeValue = this.ByteToSingle(this.idReply[7], this.idReply[8], decimals);
					this.K1Pprograms.program1.prgSegments[checked(segment + 1)].segmentSetPoint = this.ByteToSingle(this.idReply[9], this.idReply[10], 1);
					this.K1Pprograms.program1.prgSegments[checked(segment + 1)].segmentTimeEngUnit = this.idReply[12];
					decimals = (this.idReply[12] == 2) ? 1 : 0;
					this.K1Pprograms.program1.prgSegments[checked(segment + 1)].segmentTimeValue = this.ByteToSingle(this.idReply[13], this.idReply[14], decimals);
				}
			}
			catch (Exception)
			{
				return false;
			}
			return true;
		}
		
		/// <summary>
		/// Same as _K1P_ReadProgram_1 for program 2: header at 1100 (4 × 256 + 76), segments from
		/// 1104.
		/// </summary>
		private bool _K1P_ReadProgram_2(int sAdd)
		{
			bool sent = false;
			int registerHigh = 4;
			int registerLow = 76;
			int decimals;
			try
			{
				for (int attempt = 1; attempt <= this.idRetryNumber; attempt++)
				{
					sent = this.Send(11, new byte[] { checked((byte)sAdd), 3, checked((byte)registerHigh), checked((byte)registerLow), 0, 3 });
					if (sent)
					{
						break;
					}
				}
				if (!sent)
				{
					throw new Exception();
				}
				this.K1Pprograms.program2.initialSetPoint = this.ByteToSingle(this.idReply[3], this.idReply[4], 1);
				this.K1Pprograms.program2.firstNoProgrammedSegment = this.idReply[6];
				this.K1Pprograms.program2.prgRepetition = checked((int)Math.Round(this.ByteToSingle(this.idReply[7], this.idReply[8], 0)));
				int lastSegment = checked(this.K1Pprograms.segmentsPerProgram - 1);
				for (int segment = 0; segment <= lastSegment; segment = checked(segment + 2))
				{
					registerHigh = checked(1104 + segment * 3) / 256;
					registerLow = checked(1104 + segment * 3) % 256;
					for (int attempt = 1; attempt <= this.idRetryNumber; attempt++)
					{
						sent = this.Send(17, new byte[] { checked((byte)sAdd), 3, checked((byte)registerHigh), checked((byte)registerLow), 0, 6 });
						if (sent)
						{
							break;
						}
					}
					if (!sent)
					{
						throw new Exception();
					}
					this.K1Pprograms.program2.prgSegments[segment].segmentSetPoint = this.ByteToSingle(this.idReply[3], this.idReply[4], 1);
					this.K1Pprograms.program2.prgSegments[segment].segmentTimeEngUnit = this.idReply[6];
					decimals = (this.idReply[6] == 2) ? 1 : 0;
					this.K1Pprograms.program2.prgSegments[segment].segmentTimeValue = this.ByteToSingle(this.idReply[7], this.idReply[8], decimals);
					this.K1Pprograms.program2.prgSegments[checked(segment + 1)].segmentSetPoint = this.ByteToSingle(this.idReply[9], this.idReply[10], 1);
					this.K1Pprograms.program2.prgSegments[checked(segment + 1)].segmentTimeEngUnit = this.idReply[12];
					decimals = (this.idReply[12] == 2) ? 1 : 0;
					this.K1Pprograms.program2.prgSegments[checked(segment + 1)].segmentTimeValue = this.ByteToSingle(this.idReply[13], this.idReply[14], decimals);
				}
			}
			catch (Exception)
			{
				return false;
			}
			return true;
		}
		
		/// <summary>
		/// Same as _K1P_ReadProgram_1 for program 3: header at 1200 (4 × 256 + 176), segments from
		/// 1204.
		/// </summary>
		private bool _K1P_ReadProgram_3(int sAdd)
		{
			bool sent = false;
			int registerHigh = 4;
			int registerLow = 176;
			int decimals;
			try
			{
				for (int attempt = 1; attempt <= this.idRetryNumber; attempt++)
				{
					sent = this.Send(11, new byte[] { checked((byte)sAdd), 3, checked((byte)registerHigh), checked((byte)registerLow), 0, 3 });
					if (sent)
					{
						break;
					}
				}
				if (!sent)
				{
					throw new Exception();
				}
				this.K1Pprograms.program3.initialSetPoint = this.ByteToSingle(this.idReply[3], this.idReply[4], 1);
				this.K1Pprograms.program3.firstNoProgrammedSegment = this.idReply[6];
				this.K1Pprograms.program3.prgRepetition = checked((int)Math.Round(this.ByteToSingle(this.idReply[7], this.idReply[8], 0)));
				int lastSegment = checked(this.K1Pprograms.segmentsPerProgram - 1);
				for (int segment = 0; segment <= lastSegment; segment = checked(segment + 2))
				{
					registerHigh = checked(1204 + segment * 3) / 256;
					registerLow = checked(1204 + segment * 3) % 256;
					for (int attempt = 1; attempt <= this.idRetryNumber; attempt++)
					{
						sent = this.Send(17, new byte[] { checked((byte)sAdd), 3, checked((byte)registerHigh), checked((byte)registerLow), 0, 6 });
						if (sent)
						{
							break;
						}
					}
					if (!sent)
					{
						throw new Exception();
					}
					this.K1Pprograms.program3.prgSegments[segment].segmentSetPoint = this.ByteToSingle(this.idReply[3], this.idReply[4], 1);
					this.K1Pprograms.program3.prgSegments[segment].segmentTimeEngUnit = this.idReply[6];
					decimals = (this.idReply[6] == 2) ? 1 : 0;
					this.K1Pprograms.program3.prgSegments[segment].segmentTimeValue = this.ByteToSingle(this.idReply[7], this.idReply[8], decimals);
					this.K1Pprograms.program3.prgSegments[checked(segment + 1)].segmentSetPoint = this.ByteToSingle(this.idReply[9], this.idReply[10], 1);
					this.K1Pprograms.program3.prgSegments[checked(segment + 1)].segmentTimeEngUnit = this.idReply[12];
					decimals = (this.idReply[12] == 2) ? 1 : 0;
					this.K1Pprograms.program3.prgSegments[checked(segment + 1)].segmentTimeValue = this.ByteToSingle(this.idReply[13], this.idReply[14], decimals);
				}
			}
			catch (Exception)
			{
				return false;
			}
			return true;
		}
		
		/// <summary>
		/// Same as _K1P_ReadProgram_1 for program 4: header at 1300 (5 × 256 + 20), segments from
		/// 1304.
		/// </summary>
		private bool _K1P_ReadProgram_4(int sAdd)
		{
			bool sent = false;
			int registerHigh = 5;
			int registerLow = 20;
			int decimals;
			try
			{
				for (int attempt = 1; attempt <= this.idRetryNumber; attempt++)
				{
					sent = this.Send(11, new byte[] { checked((byte)sAdd), 3, checked((byte)registerHigh), checked((byte)registerLow), 0, 3 });
					if (sent)
					{
						break;
					}
				}
				if (!sent)
				{
					throw new Exception();
				}
				this.K1Pprograms.program4.initialSetPoint = this.ByteToSingle(this.idReply[3], this.idReply[4], 1);
				this.K1Pprograms.program4.firstNoProgrammedSegment = this.idReply[6];
				this.K1Pprograms.program4.prgRepetition = checked((int)Math.Round(this.ByteToSingle(this.idReply[7], this.idReply[8], 0)));
				int lastSegment = checked(this.K1Pprograms.segmentsPerProgram - 1);
				for (int segment = 0; segment <= lastSegment; segment = checked(segment + 2))
				{
					registerHigh = checked(1304 + segment * 3) / 256;
					registerLow = checked(1304 + segment * 3) % 256;
					for (int attempt = 1; attempt <= this.idRetryNumber; attempt++)
					{
						sent = this.Send(17, new byte[] { checked((byte)sAdd), 3, checked((byte)registerHigh), checked((byte)registerLow), 0, 6 });
						if (sent)
						{
							break;
						}
					}
					if (!sent)
					{
						throw new Exception();
					}
					this.K1Pprograms.program4.prgSegments[segment].segmentSetPoint = this.ByteToSingle(this.idReply[3], this.idReply[4], 1);
					this.K1Pprograms.program4.prgSegments[segment].segmentTimeEngUnit = this.idReply[6];
					decimals = (this.idReply[6] == 2) ? 1 : 0;
					this.K1Pprograms.program4.prgSegments[segment].segmentTimeValue = this.ByteToSingle(this.idReply[7], this.idReply[8], decimals);
					this.K1Pprograms.program4.prgSegments[checked(segment + 1)].segmentSetPoint = this.ByteToSingle(this.idReply[9], this.idReply[10], 1);
					this.K1Pprograms.program4.prgSegments[checked(segment + 1)].segmentTimeEngUnit = this.idReply[12];
					decimals = (this.idReply[12] == 2) ? 1 : 0;
					this.K1Pprograms.program4.prgSegments[checked(segment + 1)].segmentTimeValue = this.ByteToSingle(this.idReply[13], this.idReply[14], decimals);
				}
			}
			catch (Exception)
			{
				return false;
			}
			return true;
		}
		
		/// <summary>
		/// Same reads as the start of _K1P_ReadPrograms, storing into K1PbaseLimits; a
		/// single-program device is given 8 segments per program. Unlike _K1P_ReadPrograms it does
		/// not touch comUsed.
		/// </summary>
		private bool _K1P_ReadSetPointLimits(int sAdd)
		{
			bool sent = false;
			try
			{
				if (this.idOpenPortEachTime)
				{
					this.ComPort_Open(this.Rs.Port);
				}
				for (int attempt = 1; attempt <= this.idRetryNumber; attempt++)
				{
					sent = this.Send(7, new byte[] { checked((byte)sAdd), 3, 0, 164, 0, 1 });
					if (sent)
					{
						break;
					}
				}
				if (!sent)
				{
					throw new Exception();
				}
				bool isMultiprogram;
				if (this.idReply[4] == 0)
				{
					isMultiprogram = false;
				}
				else
				{
					isMultiprogram = true;
				}
				for (int attempt = 1; attempt <= this.idRetryNumber; attempt++)
				{
					sent = this.Send(9, new byte[] { checked((byte)sAdd), 3, 1, 159, 0, 2 });
					if (sent)
					{
						break;
					}
				}
				if (!sent)
				{
					throw new Exception();
				}
				this.K1PbaseLimits.setPointLowLimit = this.ByteToSingle(this.idReply[3], this.idReply[4], 1);
				this.K1PbaseLimits.setPointHighLimit = this.ByteToSingle(this.idReply[5], this.idReply[6], 1);
				if (isMultiprogram)
				{
					for (int attempt = 1; attempt <= this.idRetryNumber; attempt++)
					{
						sent = this.Send(7, new byte[] { checked((byte)sAdd), 3, 0, 241, 0, 1 });
						if (sent)
						{
							break;
						}
					}
					if (!sent)
					{
						throw new Exception();
					}
					switch (this.idReply[4])
					{
					case 0:
						this.K1PbaseLimits.segmentsPerProgram = 32;
						break;
					case 1:
						this.K1PbaseLimits.segmentsPerProgram = 16;
						break;
					case 2:
						this.K1PbaseLimits.segmentsPerProgram = 8;
						break;
					default:
						throw new Exception();
					}
				}
				else
				{
					this.K1PbaseLimits.segmentsPerProgram = 8;
				}
			}
			catch (Exception)
			{
				if (this.idOpenPortEachTime)
				{
					this.Rs.Close();
				}
				this.K1PbaseLimits.areRealData = false;
				return false;
			}
			if (this.idOpenPortEachTime)
			{
				this.Rs.Close();
			}
			this.K1PbaseLimits.areRealData = true;
			return true;
		}
		
		/// <summary>
		/// Optionally writes the program number to register 631, writes the enum's number to 630 as
		/// the requested state, e.g. Run as 2, then reads both back and checks them. Run passes
		/// when the status is neither 0 nor 1 and the program matches; Idle_BuzzerSilent needs
		/// status 1 and Hold_KeyboardModbusCommand status 3; any other requested state passes once
		/// the read-back succeeds.
		/// </summary>
		private bool _K1P_ManageProgram(int sAdd, int programNumber, Driver.enID.K1P_ProgrammerStatus programStatus, bool writeProgramNumber)
		{
			bool sent = false;
			try
			{
				if (this.idOpenPortEachTime)
				{
					this.ComPort_Open(this.Rs.Port);
				}
				if (writeProgramNumber)
				{
					for (int attempt = 1; attempt <= this.idRetryNumber; attempt++)
					{
						sent = this.Send(8, new byte[] { checked((byte)sAdd), 6, 2, 119, 0, checked((byte)programNumber) });
						if (sent)
						{
							break;
						}
					}
					if (!sent)
					{
						throw new Exception();
					}
				}
				for (int attempt = 1; attempt <= this.idRetryNumber; attempt++)
				{
					sent = this.Send(8, new byte[] { checked((byte)sAdd), 6, 2, 118, 0, checked((byte)(int)programStatus) });
					if (sent)
					{
						break;
					}
				}
				if (!sent)
				{
					throw new Exception();
				}
				for (int attempt = 1; attempt <= this.idRetryNumber; attempt++)
				{
					// Reads 630 and 631 together: byte 4 is the low byte of the status and byte 6
					// the low byte of the program number.
					sent = this.Send(9, new byte[] { checked((byte)sAdd), 3, 2, 118, 0, 2 });
					if (sent)
					{
						break;
					}
				}
				if (!sent)
				{
					throw new Exception();
				}
				switch (programStatus)
				{
				case Driver.enID.K1P_ProgrammerStatus.Run:
					if ((int)this.idReply[4] == -1 | (int)this.idReply[4] == 1 | (int)this.idReply[4] == 0)
					{
						throw new Exception();
					}
					if ((int)this.idReply[6] != programNumber)
					{
						throw new Exception();
					}
					break;
				case Driver.enID.K1P_ProgrammerStatus.Idle_BuzzerSilent:
					if ((int)this.idReply[4] != 1)
					{
						throw new Exception();
					}
					break;
				case Driver.enID.K1P_ProgrammerStatus.Hold_KeyboardModbusCommand:
					if ((int)this.idReply[4] != 3)
					{
						throw new Exception();
					}
					break;
				}
			}
			catch (Exception)
			{
				if (this.idOpenPortEachTime)
				{
					this.Rs.Close();
				}
				return false;
			}
			if (this.idOpenPortEachTime)
			{
				this.Rs.Close();
			}
			return true;
		}
		
		/// <summary>
		/// Writes 0 or 1, scaled by 10^decimals, to every RealTimeParam entry named SMART, using
		/// that entry's write function and register. With no such entry nothing is sent and the
		/// result is still true; the reply is checked by ReplyCheck for the entry's function code.
		/// </summary>
		private bool _K1x_SMART(int sAdd, bool SMARTactivate)
		{
			bool result = false;
			byte[] frame = new byte[6];
			byte[] word = new byte[2];
			int activeValue;
			if (!SMARTactivate)
			{
				activeValue = 0;
			}
			else
			{
				activeValue = 1;
			}
			try
			{
				if (this.idOpenPortEachTime)
				{
					this.ComPort_Open(this.Rs.Port);
				}
				frame[0] = checked((byte)sAdd);
				Driver.strctr_RealTimeParam_K[] realTimeParam = this.RealTimeParam;
				for (int index = 0; index < realTimeParam.Length; index++)
				{
					Driver.strctr_RealTimeParam_K parameter = realTimeParam[index];
					if (Operators.CompareString(parameter.name, "SMART", false) == 0)
					{
						frame[1] = checked((byte)parameter.writeFunction);
						word = this._NumberToByte(parameter.register);
						frame[2] = word[0];
						frame[3] = word[1];
						word = this._NumberToByte(checked((int)Math.Round(activeValue * Math.Pow(10.0, parameter.decimals))));
						frame[4] = word[0];
						frame[5] = word[1];
						for (int attempt = 1; attempt <= this.idRetryNumber; attempt++)
						{
							result = this.Send(8, frame);
							if (result)
							{
								break;
							}
						}
						if (!result)
						{
							throw new Exception();
						}
					}
				}
			}
			catch (Exception)
			{
				if (this.idOpenPortEachTime)
				{
					this.Rs.Close();
				}
				return false;
			}
			if (this.idOpenPortEachTime)
			{
				this.Rs.Close();
			}
			return true;
		}
		
		/// <summary>
		/// Picks the RealTimeParam name from setPointNo and writes the value scaled by 10^decimals
		/// and rounded, e.g. 25.46 with 1 decimal sends 255, to each entry of that name. Negative
		/// values go out as 16-bit two's complement; a scaled value above 65535 throws
		/// OverflowException, caught as a failure.
		/// </summary>
		private bool _K1x_WriteOP_SP(int sAdd, float setPointValue, Driver.enID.Set_Point setPointNo)
		{
			bool result = false;
			string parameterName = string.Empty;
			byte[] frame = new byte[6];
			byte[] word = new byte[2];
			switch (setPointNo)
			{
			case Driver.enID.Set_Point.SPop:
				parameterName = "SP_OP";
				break;
			case Driver.enID.Set_Point.SP1:
				parameterName = "SP1";
				break;
			case Driver.enID.Set_Point.SP2:
				parameterName = "SP2";
				break;
			case Driver.enID.Set_Point.SP3:
				parameterName = "SP3";
				break;
			case Driver.enID.Set_Point.SP4:
				parameterName = "SP4";
				break;
			}
			try
			{
				if (this.idOpenPortEachTime)
				{
					this.ComPort_Open(this.Rs.Port);
				}
				frame[0] = checked((byte)sAdd);
				Driver.strctr_RealTimeParam_K[] realTimeParam = this.RealTimeParam;
				for (int index = 0; index < realTimeParam.Length; index++)
				{
					Driver.strctr_RealTimeParam_K parameter = realTimeParam[index];
					if (Operators.CompareString(parameter.name, parameterName, false) == 0)
					{
						frame[1] = checked((byte)parameter.writeFunction);
						word = this._NumberToByte(parameter.register);
						frame[2] = word[0];
						frame[3] = word[1];
						word = this._NumberToByte(checked((int)Math.Round(setPointValue * Math.Pow(10.0, parameter.decimals))));
						frame[4] = word[0];
						frame[5] = word[1];
						for (int attempt = 1; attempt <= this.idRetryNumber; attempt++)
						{
							result = this.Send(8, frame);
							if (result)
							{
								break;
							}
						}
						if (!result)
						{
							throw new Exception();
						}
					}
				}
			}
			catch (Exception)
			{
				if (this.idOpenPortEachTime)
				{
					this.Rs.Close();
				}
				return false;
			}
			if (this.idOpenPortEachTime)
			{
				this.Rs.Close();
			}
			return true;
		}
		
		/// <summary>
		/// Compares written and read-back values scaled by 10^decimals and rounded, as they are
		/// written, for each entry marked toWrite. On the first mismatch it stores that name and
		/// returns false.
		/// </summary>
		private bool _K1x_CheckRecipe(ref Driver.strctr_Recipe_K1x recipe)
		{
			try
			{
				Driver.strctr_Parameter_Recipe_K1x[] parameters = recipe.parameters;
				for (int index = 0; index < parameters.Length; index++)
				{
					Driver.strctr_Parameter_Recipe_K1x parameter = parameters[index];
					// E.g. valueW 12.34 and valueR 12.3 with 1 decimal both give 123 and pass.
					if (parameter.toWrite && Math.Round(parameter.valueW * Math.Pow(10.0, parameter.decimals)) != Math.Round(parameter.valueR * Math.Pow(10.0, parameter.decimals)))
					{
						recipe.parameterName = parameter.name;
						throw new Exception();
					}
				}
			}
			catch (Exception)
			{
				return false;
			}
			return true;
		}
		
		/// <summary>
		/// Writes every toWrite entry with its write function, register and valueW scaled and
		/// rounded as the check does, stopping at the first entry that fails every attempt and
		/// naming it in parameterName. Entries already written stay written, and errorFlag is not
		/// set here.
		/// </summary>
		private bool _K1x_WriteRecipe(int sAdd, ref Driver.strctr_Recipe_K1x recipe)
		{
			bool result = false;
			byte[] frame = new byte[6];
			byte[] word = new byte[2];
			try
			{
				if (this.idOpenPortEachTime)
				{
					this.ComPort_Open(this.Rs.Port);
				}
				frame[0] = checked((byte)sAdd);
				Driver.strctr_Parameter_Recipe_K1x[] parameters = recipe.parameters;
				for (int index = 0; index < parameters.Length; index++)
				{
					Driver.strctr_Parameter_Recipe_K1x parameter = parameters[index];
					if (parameter.toWrite)
					{
						frame[1] = checked((byte)parameter.writeFunction);
						word = this._NumberToByte(parameter.register);
						frame[2] = word[0];
						frame[3] = word[1];
						word = this._NumberToByte(checked((int)Math.Round(parameter.valueW * Math.Pow(10.0, parameter.decimals))));
						frame[4] = word[0];
						frame[5] = word[1];
						for (int attempt = 1; attempt <= this.idRetryNumber; attempt++)
						{
							result = this.Send(8, frame);
							if (result)
							{
								break;
							}
						}
						if (!result)
						{
							recipe.parameterName = parameter.name;
							throw new Exception();
						}
					}
				}
			}
			catch (Exception)
			{
				if (this.idOpenPortEachTime)
				{
					this.Rs.Close();
				}
				return false;
			}
			if (this.idOpenPortEachTime)
			{
				this.Rs.Close();
			}
			return true;
		}
		
		/// <summary>
		/// Reads every entry, toWrite or not, one register each with its read function, decoding
		/// with its decimals into valueR. When an exchange fails the entry is named in
		/// parameterName; any failure sets errorFlag to CHECK_ERROR, success sets NONE.
		/// </summary>
		private bool _K1x_ReadRecipe(int sAdd, ref Driver.strctr_Recipe_K1x recipe)
		{
			bool result = false;
			byte[] word = new byte[2];
			try
			{
				if (this.idOpenPortEachTime)
				{
					this.ComPort_Open(this.Rs.Port);
				}
				Driver.strctr_Parameter_Recipe_K1x[] parameters = recipe.parameters;
				for (int index = 0; index < parameters.Length; index++)
				{
					Driver.strctr_Parameter_Recipe_K1x parameter = parameters[index];
					// parameter is a copy of the array element, so the value is written back by
					// name below; when names repeat, the first entry with that name receives each
					// of their values.
					parameter.valueR = 0f;
					word = this._NumberToByte(parameter.register);
					for (int attempt = 1; attempt <= this.idRetryNumber; attempt++)
					{
						result = this.Send(7, new byte[] { checked((byte)sAdd), checked((byte)parameter.readFunction), word[0], word[1], 0, 1 });
						if (result)
						{
							break;
						}
					}
					if (!result)
					{
						recipe.parameterName = parameter.name;
						throw new Exception();
					}
					parameter.valueR = this.ByteToSingle(this.idReply[3], this.idReply[4], parameter.decimals);
					int lastParameter = recipe.parameters.Length - 1;
					for (int target = 0; target <= lastParameter; target++)
					{
						if (Operators.CompareString(parameter.name, recipe.parameters[target].name, false) == 0)
						{
							recipe.parameters[target].valueR = parameter.valueR;
							break;
						}
					}
				}
			}
			catch (Exception)
			{
				if (this.idOpenPortEachTime)
				{
					this.Rs.Close();
				}
				recipe.errorFlag = Driver.enID.K1x_Communication_ErrorFlags.CHECK_ERROR;
				return false;
			}
			if (this.idOpenPortEachTime)
			{
				this.Rs.Close();
			}
			recipe.errorFlag = Driver.enID.K1x_Communication_ErrorFlags.NONE;
			return true;
		}
		
		/// <summary>
		/// Same first read as _K1P_ReadStatus, filling K1xStatus from the low bytes of registers
		/// 153 and 157, with bytes above 4 mapped to ErrorX.
		/// </summary>
		private bool _K1x_ReadStatus(int sAdd)
		{
			bool sent = false;
			try
			{
				if (this.idOpenPortEachTime)
				{
					this.ComPort_Open(this.Rs.Port);
				}
				for (int attempt = 1; attempt <= this.idRetryNumber; attempt++)
				{
					sent = this.Send(15, new byte[] { checked((byte)sAdd), 3, 0, 153, 0, 5 });
					if (sent)
					{
						break;
					}
				}
				if (!sent)
				{
					throw new Exception();
				}
				int status;
				if (this.idReply[4] > 4)
				{
					status = -1;
				}
				else
				{
					status = this.idReply[4];
				}
				this.K1xStatus.deviceStatus = (Driver.enID.K1x_DeviceStatus)status;
				if (this.idReply[12] > 4)
				{
					status = -1;
				}
				else
				{
					status = this.idReply[12];
				}
				this.K1xStatus.deviceRunningMode = (Driver.enID.K1x_RunningMode)status;
			}
			catch (Exception)
			{
				if (this.idOpenPortEachTime)
				{
					this.Rs.Close();
				}
				this.K1PStatus.areRealData = false;
				return false;
			}
			if (this.idOpenPortEachTime)
			{
				this.Rs.Close();
			}
			this.K1PStatus.areRealData = true;
			return true;
		}
		
		/// <summary>
		/// The single path to the device: appends the CRC, exchanges the frame expecting
		/// nrOfByteToRecive reply bytes, and checks the reply left in idReply against the request.
		/// Any exception or failed check gives false with no retry; retrying is up to the callers.
		/// </summary>
		private bool Send(int nrOfByteToRecive, params byte[] byteToSend)
		{
			bool result;
			try
			{
				// byteToSend is replaced by the framed copy, so ReplyCheck compares against the
				// CRC-bearing frame, which the function 5 and 6 echo check needs.
				byteToSend = this.StreamGenerate(byteToSend);
				if (!this.StreamSend(nrOfByteToRecive, byteToSend))
				{
					throw new Exception();
				}
				if (!this.ReplyCheck(byteToSend))
				{
					throw new Exception();
				}
				result = true;
			}
			catch (Exception)
			{
				result = false;
			}
			return result;
		}
		
		/// <summary>
		/// Modbus RTU CRC-16: start at 0xFFFF, XOR each byte in, then shift right eight times,
		/// XORing the reflected polynomial 0xA001 (40961) whenever a 1 bit drops out. The input
		/// array is left unchanged.
		/// </summary>
		private byte[] StreamGenerate(params byte[] byteToSend)
		{
			int crc = 65535;
			int lastByte = byteToSend.Length - 1;
			for (int index = 0; index <= lastByte; index++)
			{
				crc ^= (int)byteToSend[index];
				int bit = 1;
				do
				{
					int carry = crc & 1;
					crc >>= 1;
					if (carry != 0)
					{
						crc ^= 40961;
					}
					bit++;
				}
				while (bit <= 8);
			}
			// Utils.CopyArray copies the request into an array two bytes longer, leaving room for
			// the CRC.
			byte[] frame = (byte[])Utils.CopyArray(byteToSend, new byte[checked(byteToSend.Length + 2)]);
			checked
			{
				// The CRC is appended low byte first, then high byte.
				frame[byteToSend.Length + 1] = (byte)(crc / 256);
				frame[byteToSend.Length] = (byte)(crc - crc / 256 * 256);
			}
			return frame;
		}
		
		/// <summary>
		/// idReply is reset to a one-byte array first, so if Write or Read throws no earlier reply
		/// remains to be parsed.
		/// </summary>
		private bool StreamSend(int nByte, byte[] stream)
		{
			bool result;
			try
			{
				this.idReply = new byte[1];
				this.Rs.Write(stream);
				this.Rs.Read(nByte);
				this.idReply = this.Rs.InputStream;
				result = true;
			}
			catch (Exception)
			{
				result = false;
			}
			return result;
		}
		
		/// <summary>
		/// Checks the reply CRC, then the echo rules of the request's function code (1, 3, 5, 6
		/// or 16). Any other function code is rejected.
		/// </summary>
		private bool ReplyCheck(byte[] byteToSend)
		{
			// CRC over all but the last two bytes, compared with the trailer: high byte last, low
			// byte before it. A reply shorter than two bytes makes an index negative and throws,
			// which Send turns into false.
			int crc = 65535;
			int lastByte = checked(this.idReply.Length - 3);
			for (int index = 0; index <= lastByte; index++)
			{
				crc ^= (int)this.idReply[index];
				int bit = 1;
				do
				{
					int carry = crc & 1;
					crc >>= 1;
					if (carry != 0)
					{
						crc ^= 40961;
					}
					bit++;
				}
				while (bit <= 8);
			}
			checked
			{
				if (this.idReply[this.idReply.Length - 1] != (byte)(crc / 256) | this.idReply[this.idReply.Length - 2] != (byte)(crc % 256))
				{
					return false;
				}
				switch (byteToSend[1])
				{
				case 1:
				case 3:
					if (this.idReply.Length < 3)
					{
						return false;
					}
					// Address and function must echo the request; a reply with any other function
					// byte fails here.
					if (byteToSend[0] != this.idReply[0])
					{
						return false;
					}
					if (byteToSend[1] != this.idReply[1])
					{
						return false;
					}
					// The byte count must be twice the register count requested, e.g. 5 registers
					// give 10; a coil read (function 1) gives one byte per 8 coils.
					if ((byteToSend[1] == 1 ? (byteToSend[5] + 7) / 8 : byteToSend[5] * 2) != this.idReply[2])
					{
						return false;
					}
					return true;
				case 5:
				case 6:
					// A function 5 or 6 reply is an exact echo of the request, CRC included.
					if (this.idReply.Length != byteToSend.Length)
					{
						return false;
					}
					for (int index = 0; index <= byteToSend.Length - 1; index++)
					{
						if (byteToSend[index] != this.idReply[index])
						{
							return false;
						}
					}
					return true;
				// A function 16 reply echoes address, function, start register and count, the
				// first six bytes of the request.
				case 16:
					if (this.idReply.Length < 6)
					{
						return false;
					}
					for (int index = 0; index <= 5; index++)
					{
						if (byteToSend[index] != this.idReply[index])
						{
							return false;
						}
					}
					return true;
				default:
					return false;
				}
			}
		}
		
		/// <summary>
		/// Big-endian 16-bit word; negatives become two's complement, e.g. −1 gives 0xFF 0xFF and
		/// −2 gives 0xFF 0xFE. Values above 65535 or below −65536 overflow the checked byte cast
		/// and throw.
		/// </summary>
		private byte[] _NumberToByte(int number)
		{
			byte[] word = new byte[2];
			checked
			{
				if (number < 0)
				{
					word[0] = (byte)((65535 + number + 1) / 256);
					word[1] = (byte)((65535 + number + 1) % 256);
				}
				else
				{
					word[0] = (byte)(number / 256);
					word[1] = (byte)(number % 256);
				}
				return word;
			}
		}
		
		/// <summary>
		/// Decodes a big-endian signed 16-bit word and divides by 10^decimals: 0x01 0x2C gives 300,
		/// or 30.0 with 1 decimal, and 0xFF 0xFF gives 256 × 127 + 255 − 32768 = −1. The catch
		/// returns 0 on any exception.
		/// </summary>
		private float ByteToSingle(byte highByte, byte lowByte, int decimals)
		{
			float result = 0f;
			try
			{
				if (highByte < 128)
				{
					result = (float)(checked(256 * highByte + lowByte) / Math.Pow(10.0, decimals));
				}
				else
				{
					result = (float)(checked(256 * (highByte - 128) + lowByte - 32768) / Math.Pow(10.0, decimals));
				}
			}
			catch (Exception)
			{
			}
			return result;
		}
	}
}
