using System.Collections.Generic;
using System.Threading;
using Instrument;
using MelsaZo;
using Xunit;
using static MelsaZoTests.Ports;
using Flag = MelsaZo.Driver.enID.K1P_WriteProgram_ErrorFlags;
using Status = MelsaZo.Driver.enID.K1P_ProgrammerStatus;

namespace MelsaZoTests
{
	public class PortTests
	{
		[Fact]
		public void ComPort_ChecksOpensAndClosesTheInstrumentLine()
		{
			using (StandIn instrument = new StandIn())
			{
				Driver driver = instrument.NewDriver();
				Assert.True(driver.ComPort_Check(instrument.Port));
				Assert.True(driver.ComPort_Open(instrument.Port));
				Assert.True(driver.ComPort_Close());
			}
		}

		// No device at all, and a device that is no serial line (SetCommState fails there); the
		// failed check leaves the port closed.
		[Theory]
		[InlineData(null)]
		[InlineData("/dev/null")]
		public void ComPort_WithoutSerialDevice_FailsCleanly(string device)
		{
			// With null, Link deletes the COM link and makes no new one, so the path leads
			// nowhere; with /dev/null the link leads to a device that is not a terminal.
			int port = Link(device);
			Driver driver = NewDriver(port);
			Assert.False(driver.ComPort_Check(port));
			Assert.False(driver.ComPort_Open(port));
		}
	}

	public class PollingTests
	{
		[Fact]
		public void Polling_FillsInstParamsAndRaisesAsyncReading()
		{
			// MEAS takes its decimals from register 20.
			using (StandIn instrument = new StandIn("1=-125", "2=250", "3=1", "20=1"))
			{
				Driver driver = instrument.NewDriver();
				// Plain SetParameters with no Install, so the Ticks below drive the first cycle.
				// MEAS is given Decimals 20 and register 20 holds 1. The raw -125 is expected to
				// come out as -12.5, and SP1's 250 with one decimal as 25.
				driver.SetParameters(new Driver.instrument_Structure { Type = "K1X CONTROLLER", Under = -200f, Over = 1200f, parameterArray = new[] { P("MEAS", 1, 20), P("SP1", 2, 1), P("AL1_S", 3) } });
				// Polling switched off during the cycle stays off after it.
				driver.AsyncReading += (start, end) => { if (start) driver.AsyncReading_Enable = false; };
				// Ticks adds its handler after the one above and switches polling on, so one
				// cycle's start event runs both handlers.
				Ticks ticks = new Ticks(driver);
				ticks.Wait();
				// Idle waits for comUsed to drop plus 50 ms, so the Enable check below sees the
				// state after the cycle has finished with the line.
				ticks.Idle();
				Assert.False(driver.AsyncReading_Enable);
				Assert.True(ticks.Started);
				Driver.parametri values = driver.InstParams[1];
				Assert.Equal(-12.5f, values.Meas);
				Assert.Equal("", values.Meas_String);
				Assert.Equal(25f, values.SetPoint_1);
				Assert.True(values.Alarm_1_Status);
			}
		}

		[Fact]
		public void Polling_DecodesMarkersAndScales()
		{
			// Set casts each value to ushort, so -32768 and 32767 are stored as 0x8000 and 0x7FFF.
			// The expected TD and TIMER_V strings match minutes.seconds: 125 is 2 min 5 s, and
			// 123.4 is 2 min 3.4 s.
			using (StandIn instrument = new StandIn("1=100", "2=2", "3=30001", "4=-32768", "5=32767", "6=125", "7=0", "8=3", "9=1234", "10=15000"))
			{
				Driver driver = instrument.NewDriver();
				Install(driver, "K1X CONTROLLER", P("MEAS", 1), P("MEAS_STATUS", 2), P("AUX_MEAS", 3), P("OUT1", 4, 1), P("TI", 5),
					P("TD", 6), P("PB", 7, 1), P("AL2_S", 8), P("TIMER_V", 9, 1), P("SP2", 10, 1));
				Driver.parametri values = driver.InstParams[1];
				Assert.Equal("OVER", values.Meas_String);
				Assert.Equal(1200f, values.Meas);
				Assert.Equal("ERR", values.MeasAux_String);
				Assert.Equal("ERR", values.Out_1_String);
				Assert.Equal("INF", values.Pid_Ti_String);
				Assert.Equal("2.05", values.Pid_Td_String);
				Assert.Equal("OFF", values.Pid_Pb_String);
				Assert.Equal("ERR", values.Alarm_2_Status_String);
				Assert.Equal(123.4f, values.Timer_Value);
				Assert.Equal("2.03", values.Timer_Value_String);
				Assert.Equal("ERR", values.SetPoint_2_String);
			}
		}

		// The stand-in refuses function 4, so the first of the two blocks fails.
		[Fact]
		public void Polling_FailedEarlyBlock_RaisesComError()
		{
			using (StandIn instrument = new StandIn("20=250"))
			{
				Driver driver = instrument.NewDriver();
				int comErrors = 0;
				driver.ErrorViewer += e => { if (e.ErrorType == Driver.enID.errorType.ComError) Interlocked.Increment(ref comErrors); };
				Install(driver, "K1X CONTROLLER", new Driver.parameter_Structure { ID = "MEAS", ReadF = 4, Register = 1 }, P("SP1", 20, 1));
				// Exactly one ComError is expected from the single tick Install runs.
				Assert.Equal(1, comErrors);
				Assert.Equal(25f, driver.InstParams[1].SetPoint_1);
			}
		}

		// The first plan, with a decimals register, was made for address 1, where nothing answers.
		[Fact]
		public void SetParameters_WithoutDecimals_DropsTheEarlierDecimalsReads()
		{
			using (StandIn instrument = new StandIn("address=2", "1=234"))
			{
				Driver driver = instrument.NewDriver();
				driver.SetParameters(new Driver.instrument_Structure { Type = "K1X CONTROLLER", Under = -200f, Over = 1200f, parameterArray = new[] { P("MEAS", 1, 20) } });
				driver.set_Instr_Address(1, 2);
				Install(driver, "K1X CONTROLLER", P("MEAS", 1, 1));
				Assert.Equal("", driver.InstParams[1].Meas_String);
				Assert.Equal(23.4f, driver.InstParams[1].Meas);
			}
		}

		[Fact]
		public void SilentInstrument_RaisesErrorViewer_ThenMarksErrAfterMaxErrors()
		{
			using (StandIn instrument = new StandIn("1=234"))
			{
				Driver driver = instrument.NewDriver();
				// With MaxErrors 2 and one retry, each silent cycle counts one error, and the
				// marker is expected only after the second one.
				driver.Communication_MaxErrors = 2;
				driver.Communication_Retry = 1;
				int comErrors = 0;
				driver.ErrorViewer += e => { if (e.ErrorType == Driver.enID.errorType.ComError) Interlocked.Increment(ref comErrors); };
				Driver.instrument_Structure plan = new Driver.instrument_Structure { Type = "K1X CONTROLLER", Under = -200f, Over = 1200f, parameterArray = new[] { P("MEAS", 1, 1) } };
				driver.SetParameters(plan);
				Ticks ticks = new Ticks(driver);
				// The first cycle at address 1 gets an answer, so Meas_String stays empty.
				ticks.Wait();
				Assert.Equal("", driver.InstParams[1].Meas_String);
				// The stand-in does not answer another address.
				driver.set_Instr_Address(1, 9);
				driver.SetParameters(plan);
				// Ticks keeps polling on, so each Wait takes the next cycle end. After one silent
				// cycle there is one error but no marker yet.
				ticks.Wait();
				Assert.Equal(1, comErrors);
				Assert.Equal("", driver.InstParams[1].Meas_String);
				ticks.Wait();
				ticks.Stop();
				Assert.Equal(2, comErrors);
				Assert.Equal("ERR", driver.InstParams[1].Meas_String);
			}
		}
	}

	public class ControllerTests
	{
		/// <summary>
		/// 153=0 is the Operative device status. SP1's raw 250 reads as 25.0 with one decimal, AL1
		/// is 50 and SMART starts at 0.
		/// </summary>
		private static readonly string[] Controller = { "153=0", "2=250", "4=50", "5=0" };

		private static Driver Connect(StandIn instrument)
		{
			Driver driver = instrument.NewDriver();
			Install(driver, "K1X CONTROLLER", P("SP1", 2, 1), P("AL1", 4), P("SMART_STS", 5));
			// RealTimeParam names registers 2 and 5, the same ones polled as SP1 and SMART_STS, so
			// the set point and SMART tests read back what they changed.
			driver.RealTimeParam = new[]
			{
				new Driver.strctr_RealTimeParam_K { name = "SP1", register = 2, decimals = 1, writeFunction = 6 },
				new Driver.strctr_RealTimeParam_K { name = "SMART", register = 5, decimals = 0, writeFunction = 6 }
			};
			return driver;
		}

		private static Driver.strctr_Recipe_K1x Recipe(bool toWrite)
		{
			return new Driver.strctr_Recipe_K1x
			{
				parameters = new[]
				{
					new Driver.strctr_Parameter_Recipe_K1x { name = "SP1", toWrite = toWrite, register = 2, decimals = 1, valueW = 31.5f, readFunction = 3, writeFunction = 6 },
					new Driver.strctr_Parameter_Recipe_K1x { name = "AL1", toWrite = toWrite, register = 4, decimals = 0, valueW = 75f, readFunction = 3, writeFunction = 6 }
				}
			};
		}

		[Fact]
		public void K1x_WriteOP_SP_ThenReadSP_GivesTheValueBack()
		{
			using (StandIn instrument = new StandIn(Controller))
			{
				Driver driver = Connect(instrument);
				// At one decimal -12.5 is the raw word -125, stored as 0xFF83. Reading back -12.5
				// shows the sign survives the round trip through an unsigned 16-bit register.
				Assert.True(driver.K1x_WriteOP_SP(-12.5f, Driver.enID.Set_Point.SP1));
				Assert.Equal(-12.5f, driver.K1x_ReadSP(Driver.enID.Set_Point.SP1));
			}
		}

		[Fact]
		public void K1x_SMART_SwitchesAndReadsTheStatusBack()
		{
			using (StandIn instrument = new StandIn(Controller))
			{
				Driver driver = Connect(instrument);
				Assert.True(driver.K1x_SMART(true));
				Assert.Equal(Driver.enID.Smart_Status.tune, driver.InstParams[1].Smart_Sts);
				Assert.True(driver.K1x_SMART(false));
				Assert.Equal(Driver.enID.Smart_Status.off, driver.InstParams[1].Smart_Sts);
			}
		}

		[Fact]
		public void K1x_ReadRecipe_ReadsEveryEntry()
		{
			using (StandIn instrument = new StandIn(Controller))
			{
				// Recipe(false) marks both entries as not to be written, so only their
				// readFunction 3 reads take part.
				Driver.strctr_Recipe_K1x recipe = Connect(instrument).K1x_ReadRecipe(Recipe(false));
				Assert.Equal(Driver.enID.K1x_Communication_ErrorFlags.NONE, recipe.errorFlag);
				Assert.Equal(25f, recipe.parameters[0].valueR);
				Assert.Equal(50f, recipe.parameters[1].valueR);
			}
		}

		// Device status 1 (input calibration) is not Operative: nothing is written.
		[Theory]
		[InlineData("153=0", Driver.enID.K1x_Communication_ErrorFlags.NONE, 31.5f)]
		[InlineData("153=1", Driver.enID.K1x_Communication_ErrorFlags.WRONG_CONTROLLER_STATUS, 25f)]
		public void K1x_WriteRecipe_WritesAndChecks_OnlyWhenOperative(string status, Driver.enID.K1x_Communication_ErrorFlags flag, float sp1After)
		{
			// The status entry comes from the theory data in place of the shared Controller set,
			// so 153 is the only thing that differs.
			using (StandIn instrument = new StandIn("2=250", "4=50", status))
			{
				Driver driver = Connect(instrument);
				Driver.strctr_Recipe_K1x recipe = Recipe(true);
				Assert.Equal(flag, driver.K1x_WriteRecipe(ref recipe).errorFlag);
				// Operative writes 31.5 over the initial 25.0, while the refused write leaves
				// register 2 at 250, which reads as 25.
				Assert.Equal(sp1After, driver.K1x_ReadRecipe(Recipe(false)).parameters[0].valueR);
			}
		}
	}

	public class ProgrammerTests
	{
		// Operative, multiprogram with 16 segments, set points -50.0..1200.0, idle (silent buzzer),
		// program 1: starts at 20.0, 3 repetitions, segments 100.0 (unit 1, 30), -20.5 (unit 2, 12.5), end.
		internal static readonly string[] Programmer =
		{
			"153=0", "157=2", "164=1", "241=1", "415=-500", "416=12000", "630=1", "631=1",
			"1000=200", "1001=3", "1002=3", "1004=1000", "1005=1", "1006=30", "1007=-205", "1008=2", "1009=125", "1010=32767"
		};

		private static Driver Connect(StandIn instrument)
		{
			Driver driver = instrument.NewDriver();
			Install(driver, "K1X PROGRAMMER", P("MEAS", 1, 1));
			return driver;
		}

		[Fact]
		public void K1P_ReadStatus_ReadsStatusInputsAndTimes()
		{
			// The set point 633=-455 is expected as -45.5. The ten time and repetition registers
			// 634..643 hold 1..10, so each field can be matched to its own register.
			using (StandIn instrument = new StandIn("153=0", "157=2", "606=1", "607=0", "608=1", "630=3", "631=2", "632=4", "633=-455",
				"634=1", "635=2", "636=3", "637=4", "638=5", "639=6", "640=7", "641=8", "642=9", "643=10"))
			{
				Driver.strctr_Status_K1P status = Connect(instrument).K1P_ReadStatus();
				Assert.True(status.areRealData);
				Assert.Equal(Driver.enID.K1x_DeviceStatus.Operative, status.deviceStatus.deviceStatus);
				Assert.Equal(Driver.enID.K1x_RunningMode.Programmer, status.deviceStatus.deviceRunningMode);
				Assert.Equal(Status.Hold_KeyboardModbusCommand, status.deviceStatus.programmerStatus);
				Assert.Equal(new[] { true, false, true }, new[] { status.digitalInputStatus.digitalInput1, status.digitalInputStatus.digitalInput2, status.digitalInputStatus.digitalInput3 });
				Assert.Equal(new[] { 2, 4 }, new[] { status.selectedProgram, status.segmentExecuted });
				Assert.Equal(-45.5f, status.setPoint);
				Assert.Equal(new[] { 1, 2, 3, 4, 5, 6, 7, 8, 9, 10 }, new[] { status.endProgramTime.endTimeHH, status.endProgramTime.endTimeMM, status.endProgramTime.endTimeSS,
					status.endSegmentTime.endTimeHH, status.endSegmentTime.endTimeMM, status.endSegmentTime.endTimeSS,
					status.endRepetitions, status.endComplPrgrTime.endTimeHH, status.endComplPrgrTime.endTimeMM, status.endComplPrgrTime.endTimeSS });
			}
		}

		[Fact]
		public void K1P_ReadMultiProgramOption_ReadsTheSplit()
		{
			using (StandIn instrument = new StandIn(Programmer))
			{
				Driver.strctr_MultiProgramOption_K1P option = Connect(instrument).K1P_ReadMultiProgramOption();
				Assert.True(option.areRealData);
				Assert.True(option.isMultiprogram);
				Assert.Equal(16, option.segmentsPerProgram);
			}
		}

		[Fact]
		public void K1P_ReadBaseLimits_ReadsLimits_AndOnceNotAProgrammer_NeitherReadsNorRuns()
		{
			using (StandIn instrument = new StandIn(Programmer))
			{
				Driver driver = Connect(instrument);
				Driver.strctr_BaseLimits_K1P limits = driver.K1P_ReadBaseLimits();
				Assert.True(limits.areRealData);
				// The raw limits 415=-500 and 416=12000 read as -50.0 and 1200.0 at one decimal.
				Assert.Equal(new[] { -50f, 1200f }, new[] { limits.setPointLowLimit, limits.setPointHighLimit });
				Assert.Equal(16, limits.segmentsPerProgram);
				Install(driver, "K1X CONTROLLER", P("MEAS", 1, 1));
				Assert.False(driver.K1P_ReadBaseLimits().areRealData);
				Assert.False(driver.K1P_ManageProgram(1, Status.Run));
				Assert.Equal(Status.Idle_BuzzerSilent, driver.K1PStatus.deviceStatus.programmerStatus);
			}
		}

		[Fact]
		public void K1P_ReadPrograms_ReadsOneProgram()
		{
			using (StandIn instrument = new StandIn(Programmer))
			{
				// Program 1 starts at register 1000: the initial set point 200 gives 20.0, and
				// each segment takes three words from 1004 (set point, time unit, time). The time
				// 30 stays 30 under unit 1, while 125 becomes 12.5 under unit 2.
				Driver.strctr_Programs_K1P programs = Connect(instrument).K1P_ReadPrograms(1);
				Assert.True(programs.areRealData);
				Driver.strctr_Program_K1P program = programs.program1;
				Assert.Equal(20f, program.initialSetPoint);
				Assert.Equal(3, program.firstNoProgrammedSegment);
				Assert.Equal(3, program.prgRepetition);
				Assert.Equal(16, program.prgSegments.Length);
				Assert.Equal(new[] { 100f, 1f, 30f, -20.5f, 2f, 12.5f, 3276.7f }, new[] { program.prgSegments[0].segmentSetPoint, program.prgSegments[0].segmentTimeEngUnit,
					program.prgSegments[0].segmentTimeValue, program.prgSegments[1].segmentSetPoint, program.prgSegments[1].segmentTimeEngUnit,
					program.prgSegments[1].segmentTimeValue, program.prgSegments[2].segmentSetPoint });
			}
		}

		[Fact]
		public void K1P_ManageProgram_RunsHoldsAndStops()
		{
			using (StandIn instrument = new StandIn(Programmer))
			{
				Driver driver = Connect(instrument);
				Assert.False(driver.K1P_ManageProgram(1, Status.Hold_KeyboardModbusCommand));
				Assert.True(driver.K1P_ManageProgram(1, Status.Run));
				Driver.strctr_Status_K1P status = driver.K1P_ReadStatus();
				Assert.Equal(Status.Run, status.deviceStatus.programmerStatus);
				Assert.Equal(new[] { 1, 1 }, new[] { status.selectedProgram, status.segmentExecuted });
				Assert.Equal(20f, status.setPoint);
				Assert.True(driver.K1P_ManageProgram(1, Status.Hold_KeyboardModbusCommand));
				Assert.Equal(Status.Hold_KeyboardModbusCommand, driver.K1P_ReadStatus().deviceStatus.programmerStatus);
				Assert.True(driver.K1P_ManageProgram(1, Status.Idle_BuzzerSilent));
				Assert.Equal(Status.Idle_BuzzerSilent, driver.K1P_ReadStatus().deviceStatus.programmerStatus);
			}
		}
	}

	public class UploadTests
	{
		/// <summary>segments: set point, time unit and time of each segment.</summary>
		internal static Driver.strctr_Program_K1P Program(float initialSetPoint, int repetitions, params float[] segments)
		{
			// Values are taken three at a time, so 9 values give 3 segments and
			// firstNoProgrammedSegment 3; one or two values left over are dropped by the integer
			// division.
			Driver.strctr_Program_K1P program = new Driver.strctr_Program_K1P
			{
				initialSetPoint = initialSetPoint,
				prgRepetition = repetitions,
				firstNoProgrammedSegment = segments.Length / 3,
				prgSegments = new Driver.strctr_Segments_K1P[segments.Length / 3]
			};
			for (int i = 0; i < program.prgSegments.Length; i++)
				program.prgSegments[i] = new Driver.strctr_Segments_K1P { segmentSetPoint = segments[3 * i], segmentTimeEngUnit = (int)segments[3 * i + 1], segmentTimeValue = segments[3 * i + 2] };
			return program;
		}

		[Fact]
		public void K1P_WriteProgram_InSteps_WritesWhatS4ReadsBack()
		{
			using (StandIn instrument = new StandIn(ProgrammerTests.Programmer))
			{
				Driver driver = instrument.NewDriver();
				// Three segments, the last with set point 3276.7, the same value program 1's
				// unused third segment reads as. S3 is then called once per segment, steps 0 to 2.
				Driver.strctr_Program_K1P program = Program(-10f, 2, 150f, 0, 45, -20.5f, 2, 2.5f, 3276.7f, 0, 0);
				Assert.Equal(Flag.NONE, driver.K1P_WriteProgram_S1(1, program, true).errorFlag);
				Assert.Equal(Flag.NONE, driver.K1P_WriteProgram_S2(1, program, true).errorFlag);
				for (int step = 0; step < 3; step++)
					Assert.Equal(Flag.NONE, driver.K1P_WriteProgram_S3(1, program, step, true).errorFlag);
				Assert.Equal(Flag.NONE, driver.K1P_WriteProgram_S4(1, program, true).errorFlag);
			}
		}

		[Fact]
		public void K1P_WriteProgram_InOneCall_WritesAndVerifies()
		{
			using (StandIn instrument = new StandIn(ProgrammerTests.Programmer))
			{
				Driver.strctr_Program_K1P program = Program(-10f, 2, 150f, 0, 45, -20.5f, 2, 2.5f, 3276.7f, 0, 0);
				Assert.Equal(Flag.NONE, instrument.NewDriver().__________K1P_WriteProgram(2, program, true).errorFlag);
			}
		}

		// 17 segments where the instrument's split allows 16; a set point above the 1200.0 limit in
		// segment 1.
		[Theory]
		[InlineData(false, 17, 100f, Flag.WRONG_SEGMENTS_NUMBER, 0)]
		[InlineData(false, 2, 1300f, Flag.WRONG_SET_POINT, 1)]
		[InlineData(true, 17, 100f, Flag.WRONG_SEGMENTS_NUMBER, 0)]
		[InlineData(true, 2, 1300f, Flag.WRONG_SET_POINT, 1)]
		public void K1P_WriteProgram_RefusesWrongSegmentsOrSetPoint(bool oneCall, int segments, float lastSetPoint, Flag flag, int segment)
		{
			using (StandIn instrument = new StandIn(ProgrammerTests.Programmer))
			{
				// Every segment is 100.0 with unit 1 and time 10 except the last. With (17, 100)
				// only the count is wrong, and with (2, 1300) only segment index 1 is above the
				// limit.
				List<float> values = new List<float>();
				for (int i = 1; i <= segments; i++)
					values.AddRange(new[] { i < segments ? 100f : lastSetPoint, 1, 10 });
				Driver.strctr_Program_K1P program = Program(20f, 1, values.ToArray());
				Driver driver = instrument.NewDriver();
				Driver.strctr_K1PWriteProgram_FeedBack feedBack = oneCall ? driver.__________K1P_WriteProgram(1, program, true) : driver.K1P_WriteProgram_S1(1, program, true);
				Assert.Equal(flag, feedBack.errorFlag);
				Assert.Equal(segment, feedBack.segmentNr);
			}
		}
	}

	/// <summary>
	/// Frame rules, against a peer that answers one request with a correct reply spoiled on
	/// purpose; it answers only a request whose CRC is right.
	/// </summary>
	public class FrameTests
	{
		/// <summary>
		/// Opens a separate pseudo-terminal and serves it from a background thread that polls for
		/// up to 100 x 50 ms. It writes one reply and stops, or stops silently on a bad CRC.
		/// </summary>
		private static int Peer(string fault)
		{
			string device;
			int master = Pty.Open(out device);
			new Thread(() =>
			{
				List<byte> request = new List<byte>();
				for (int wait = 0; wait < 100; wait++)
				{
					byte[] chunk = Pty.Read(master, 50);
					if (chunk != null)
						request.AddRange(chunk);
					// Function 16 frames carry their byte count at index 6. Writing 3 registers
					// gives count 6 and 9 + 6 = 15 bytes: address, function, start (2), quantity
					// (2), count, 6 data bytes and CRC (2). Any other function is taken as 8
					// bytes.
					int length = request.Count >= 7 && request[1] == 16 ? 9 + request[6] : 8;
					if (request.Count < length)
						continue;
					if (Pty.Crc(request, length - 2) != (request[length - 2] | request[length - 1] << 8))
						return;
					List<byte> reply = request.GetRange(0, 6);
					// A read reply holds 2 x quantity zero bytes, using the low quantity byte,
					// e.g. 6 zero bytes for 3 registers. A write reply echoes the first 6 request
					// bytes.
					if (request[1] == 3)
					{
						reply = new List<byte> { request[0], 3, (byte)(2 * request[5]) };
						reply.AddRange(new byte[2 * request[5]]);
					}
					// For a write echo, reply[3] is the low byte of the start register, so the
					// echo names another register.
					if (fault == "echo")
						reply[3] ^= 1;
					if (fault == "count")
						reply[2] += 2;
					if (fault == "address")
						reply[0] += 1;
					byte[] frame = Pty.WithCrc(reply);
					// The CRC is spoiled after WithCrc has appended it, so only the high CRC byte
					// is wrong.
					if (fault == "crc")
						frame[frame.Length - 1] ^= 1;
					Pty.Write(master, frame);
					return;
				}
			}) { IsBackground = true }.Start();
			// The driver reaches the peer through a fresh COM link to the peer's slave device.
			return Link(device);
		}

		// Function 16 is a segment write (step 3), 6 the end-marker write (step 3), 3 the read-back
		// of a program header (step 4).
		[Theory]
		[InlineData(16, "none", true)]
		[InlineData(16, "crc", false)]
		[InlineData(16, "echo", false)]
		[InlineData(6, "echo", false)]
		[InlineData(3, "count", false)]
		[InlineData(3, "address", false)]
		public void Reply_IsAcceptedOnlyWithRightCrcAndEcho(int function, string fault, bool accepted)
		{
			Driver driver = NewDriver(Peer(fault));
			// With one retry the driver makes a single attempt, so the one reply the peer sends
			// decides the result.
			driver.Communication_Retry = 1;
			Flag flag = function == 3
				? driver.K1P_WriteProgram_S4(1, new Driver.strctr_Program_K1P(), true).errorFlag
				: driver.K1P_WriteProgram_S3(1, UploadTests.Program(20f, 1, function == 6 ? 3276.7f : 100f, 1, 30), 0, true).errorFlag;
			Assert.Equal(accepted, flag == Flag.NONE);
		}
	}
}
