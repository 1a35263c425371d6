/*
 * Sends commands to the instrument in slot 1 of InstParams. For K1P programmers it uploads, reads
 * back and runs programs; for K1x controllers it writes set points, switches SMART and handles
 * recipes. Public commands first gate on the device type with Is_K1P_programmer(1) or
 * Is_K1x_controller(1). Most of them wait up to 5 s for the shared comUsed flag through
 * _ComIsBusy, set it while they talk and clear it before returning. The staged steps
 * K1P_WriteProgram_S1 to S3 never touch comUsed, and S4 only clears it. Reads fill cached
 * structures such as K1PStatus, K1Pprograms, K1PmultiProgramOption and K1PbaseLimits, and those
 * caches are returned as they stand when the line stays busy. S1 sets the segmentsPerProgram that
 * S4 uses to size its read buffers, so S1 must run first.
 */
using System;
using System.Runtime.CompilerServices;
using System.Threading;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using System.Timers;

namespace MelsaZo
{
	public partial class Driver
	{
		/// <summary>
		/// Step 1 of a program upload: checks that the programmer is operative and idle, then
		/// validates program number, segment count, repetitions, set points and times. On failure
		/// segmentNr holds the segment where the check stopped.
		/// </summary>
		public Driver.strctr_K1PWriteProgram_FeedBack K1P_WriteProgram_S1(int programNumber, Driver.strctr_Program_K1P program, bool jumpCode = false)
		{
			// segment also serves as the reported position. It stays 0 when a check fails before
			// the segment loop, and holds the failing index when the loop breaks. It equals
			// firstNoProgrammedSegment when every segment passes.
			int segment = 0;
			Driver.enID.K1P_WriteProgram_ErrorFlags errorFlag = Driver.enID.K1P_WriteProgram_ErrorFlags.NONE;
			Driver.strctr_K1PWriteProgram_FeedBack result;
			result.errorFlag = Driver.enID.K1P_WriteProgram_ErrorFlags.NO_CONNECTION;
			// jumpCode skips the type check.
			if (jumpCode || this.Is_K1P_programmer(1))
			{
				result.errorFlag = Driver.enID.K1P_WriteProgram_ErrorFlags.NONE;
				// The status read fills K1PStatus. The checks below require deviceStatus Operative
				// and one of the two idle programmer states, so an upload is refused while the
				// programmer runs or holds.
				bool readOk = this._K1P_ReadStatus(this.InstParams[1].Address);
				if (!readOk)
				{
					errorFlag = Driver.enID.K1P_WriteProgram_ErrorFlags.NO_CONNECTION;
				}
				else if (this.K1PStatus.deviceStatus.deviceStatus != Driver.enID.K1x_DeviceStatus.Operative)
				{
					errorFlag = Driver.enID.K1P_WriteProgram_ErrorFlags.WRONG_PROGRAMMER_STATUS;
				}
				else if (!(this.K1PStatus.deviceStatus.programmerStatus == Driver.enID.K1P_ProgrammerStatus.Idle_BuzzerSilent) & !(this.K1PStatus.deviceStatus.programmerStatus == Driver.enID.K1P_ProgrammerStatus.Idle_PulseBuzzer))
				{
					errorFlag = Driver.enID.K1P_WriteProgram_ErrorFlags.WRONG_PROGRAMMER_STATUS;
				}
				else
				{
					// Assumes the single-program layout of 8 segments unless the option is read
					// below.
					this.K1PmultiProgramOption.segmentsPerProgram = 8;
					// Programs above 1 allow at most 16 segments, programs above 2 at most 8, in
					// line with the split read in _K1P_ReadMultiProgramOption.
					if (programNumber > 1 & program.firstNoProgrammedSegment > 16)
					{
						errorFlag = Driver.enID.K1P_WriteProgram_ErrorFlags.WRONG_SEGMENTS_NUMBER;
					}
					else if (programNumber > 2 & program.firstNoProgrammedSegment > 8)
					{
						errorFlag = Driver.enID.K1P_WriteProgram_ErrorFlags.WRONG_SEGMENTS_NUMBER;
					}
					else
					{
						// The option is read only when the default of 8 segments and program 1
						// might not be enough.
						if (programNumber > 1 | program.firstNoProgrammedSegment > 8)
						{
							// Pauses of 500 ms separate the successive requests of this step.
							Thread.Sleep(500);
							readOk = this._K1P_ReadMultiProgramOption(this.InstParams[1].Address);
							if (!readOk)
							{
								errorFlag = Driver.enID.K1P_WriteProgram_ErrorFlags.NO_CONNECTION;
							}
							else if (!(programNumber == 1) & !this.K1PmultiProgramOption.isMultiprogram)
							{
								errorFlag = Driver.enID.K1P_WriteProgram_ErrorFlags.WRONG_PROGRAM_NUMBER;
							}
							else if (program.firstNoProgrammedSegment > this.K1PmultiProgramOption.segmentsPerProgram)
							{
								errorFlag = Driver.enID.K1P_WriteProgram_ErrorFlags.WRONG_SEGMENTS_NUMBER;
							}
						}
						if (errorFlag == Driver.enID.K1P_WriteProgram_ErrorFlags.NONE)
						{
							Thread.Sleep(500);
							// This fills K1PbaseLimits, whose low and high set point limits the
							// checks below compare against.
							readOk = this._K1P_ReadSetPointLimits(this.InstParams[1].Address);
							if (!readOk)
							{
								errorFlag = Driver.enID.K1P_WriteProgram_ErrorFlags.NO_CONNECTION;
							}
							else if (program.prgRepetition < 0)
							{
								errorFlag = Driver.enID.K1P_WriteProgram_ErrorFlags.WRONG_REPETITIONS_NUMBER;
							}
							else if (program.prgRepetition > 9999 & program.prgRepetition != 32767)
							{
								errorFlag = Driver.enID.K1P_WriteProgram_ErrorFlags.WRONG_REPETITIONS_NUMBER;
							}
							else if (program.initialSetPoint < this.K1PbaseLimits.setPointLowLimit)
							{
								errorFlag = Driver.enID.K1P_WriteProgram_ErrorFlags.WRONG_INITIAL_SET_POINT;
							}
							else if (program.initialSetPoint > this.K1PbaseLimits.setPointHighLimit & checked((int)Math.Round((float)(program.initialSetPoint * 10f))) != 32767)
							{
								errorFlag = Driver.enID.K1P_WriteProgram_ErrorFlags.WRONG_INITIAL_SET_POINT;
							}
							else
							{
								// firstNoProgrammedSegment acts as the count of segments to check.
								// With 3 the loop checks indices 0, 1 and 2; with 0 or less it
								// checks none. prgSegments needs at least that many entries, or
								// the indexing throws IndexOutOfRangeException, which this method
								// does not catch.
								int lastSegment = checked(program.firstNoProgrammedSegment - 1);
								for (segment = 0; segment <= lastSegment; segment = checked(segment + 1))
								{
									if (program.prgSegments[segment].segmentSetPoint < this.K1PbaseLimits.setPointLowLimit)
									{
										errorFlag = Driver.enID.K1P_WriteProgram_ErrorFlags.WRONG_SET_POINT;
										break;
									}
									if (program.prgSegments[segment].segmentSetPoint > this.K1PbaseLimits.setPointHighLimit & checked((int)Math.Round((float)(program.prgSegments[segment].segmentSetPoint * 10f))) != 32767)
									{
										errorFlag = Driver.enID.K1P_WriteProgram_ErrorFlags.WRONG_SET_POINT;
										break;
									}
									// Each segment's time unit must be 0, 1 or 2 before its time
									// value is checked.
									if (program.prgSegments[segment].segmentTimeEngUnit < 0 | program.prgSegments[segment].segmentTimeEngUnit > 2)
									{
										errorFlag = Driver.enID.K1P_WriteProgram_ErrorFlags.WRONG_TIME_UNIT;
										break;
									}
									if (program.prgSegments[segment].segmentTimeEngUnit == 2)
									{
										// Unit 2 allows 0..3000 (sent in tenths up to 30000); the
										// other units allow 0..5999.
										if (program.prgSegments[segment].segmentTimeValue < 0.0 | program.prgSegments[segment].segmentTimeValue > 3000.0)
										{
											errorFlag = Driver.enID.K1P_WriteProgram_ErrorFlags.WRONG_TIME_VALUE;
											break;
										}
									}
									else if (program.prgSegments[segment].segmentTimeValue < 0f | program.prgSegments[segment].segmentTimeValue > 5999f)
									{
										errorFlag = Driver.enID.K1P_WriteProgram_ErrorFlags.WRONG_TIME_VALUE;
										break;
									}
								}
								// The final pause happens only when every check passed.
								if (errorFlag == Driver.enID.K1P_WriteProgram_ErrorFlags.NONE)
								{
									Thread.Sleep(500);
								}
							}
						}
					}
				}
			}
			result.errorFlag = errorFlag;
			result.segmentNr = segment;
			return result;
		}
		
		/// <summary>
		/// Step 2 of an upload: writes the initial set point and repetitions. It does not take
		/// comUsed; the caller must hold the line.
		/// </summary>
		public Driver.strctr_K1PWriteProgram_FeedBack K1P_WriteProgram_S2(int programNumber, Driver.strctr_Program_K1P program, bool jumpCode = false)
		{
			Driver.enID.K1P_WriteProgram_ErrorFlags errorFlag = Driver.enID.K1P_WriteProgram_ErrorFlags.NONE;
			Driver.strctr_K1PWriteProgram_FeedBack result = default(Driver.strctr_K1PWriteProgram_FeedBack);
			result.errorFlag = Driver.enID.K1P_WriteProgram_ErrorFlags.NO_CONNECTION;
			if (jumpCode || this.Is_K1P_programmer(1))
			{
				result.errorFlag = Driver.enID.K1P_WriteProgram_ErrorFlags.NONE;
				// A failed write reports NO_PROGRAM_WRITING. A successful one is followed by a 500
				// ms pause before the caller goes on to step 3.
				bool written = this._K1P_WriteProgram_S2(this.InstParams[1].Address, programNumber, program);
				if (!written)
				{
					errorFlag = Driver.enID.K1P_WriteProgram_ErrorFlags.NO_PROGRAM_WRITING;
				}
				else
				{
					Thread.Sleep(500);
				}
			}
			result.errorFlag = errorFlag;
			return result;
		}
		
		/// <summary>
		/// Step 3 of an upload: writes one segment, prgStep, counted from 0.
		/// </summary>
		public Driver.strctr_K1PWriteProgram_FeedBack K1P_WriteProgram_S3(int programNumber, Driver.strctr_Program_K1P program, int prgStep, bool jumpCode = false)
		{
			Driver.enID.K1P_WriteProgram_ErrorFlags errorFlag = Driver.enID.K1P_WriteProgram_ErrorFlags.NONE;
			Driver.strctr_K1PWriteProgram_FeedBack result;
			result.errorFlag = Driver.enID.K1P_WriteProgram_ErrorFlags.NO_CONNECTION;
			if (jumpCode || this.Is_K1P_programmer(1))
			{
				result.errorFlag = Driver.enID.K1P_WriteProgram_ErrorFlags.NONE;
				// prgStep picks the segment to send.
				bool written = this._K1P_WriteProgram_S3(this.InstParams[1].Address, programNumber, program, prgStep);
				if (!written)
				{
					errorFlag = Driver.enID.K1P_WriteProgram_ErrorFlags.NO_PROGRAM_WRITING;
				}
			}
			result.errorFlag = errorFlag;
			// segmentNr is always 0 here, since the caller already knows which step it sent.
			result.segmentNr = 0;
			return result;
		}
		
		/// <summary>
		/// Step 4 of an upload: reads the program back and compares it with what was sent, in
		/// tenths. segmentNr points at the first mismatch.
		/// </summary>
		public Driver.strctr_K1PWriteProgram_FeedBack K1P_WriteProgram_S4(int programNumber, Driver.strctr_Program_K1P program, bool jumpCode = false)
		{
			int segment = 0;
			Driver.strctr_Program_K1P readProgram = default(Driver.strctr_Program_K1P);
			Driver.enID.K1P_WriteProgram_ErrorFlags errorFlag = Driver.enID.K1P_WriteProgram_ErrorFlags.NONE;
			bool readOk = false;
			Driver.strctr_K1PWriteProgram_FeedBack result;
			result.errorFlag = Driver.enID.K1P_WriteProgram_ErrorFlags.NO_CONNECTION;
			if (jumpCode || this.Is_K1P_programmer(1))
			{
				result.errorFlag = Driver.enID.K1P_WriteProgram_ErrorFlags.NONE;
				// The segment count comes from the last _K1P_ReadMultiProgramOption (or the
				// default 8 set in step 1), so step 1 must run before this.
				this.K1Pprograms.segmentsPerProgram = this.K1PmultiProgramOption.segmentsPerProgram;
				// Arrays of this length are allocated for all four programs before the read, which
				// drops any segments K1Pprograms held from earlier reads.
				this.K1Pprograms.program1.prgSegments = new Driver.strctr_Segments_K1P[this.K1PmultiProgramOption.segmentsPerProgram];
				this.K1Pprograms.program2.prgSegments = new Driver.strctr_Segments_K1P[this.K1PmultiProgramOption.segmentsPerProgram];
				this.K1Pprograms.program3.prgSegments = new Driver.strctr_Segments_K1P[this.K1PmultiProgramOption.segmentsPerProgram];
				this.K1Pprograms.program4.prgSegments = new Driver.strctr_Segments_K1P[this.K1PmultiProgramOption.segmentsPerProgram];
				// The port is opened and closed around the read only when idOpenPortEachTime is
				// set.
				if (this.idOpenPortEachTime)
				{
					this.ComPort_Open(this.Rs.Port);
				}
				// A program number outside 1..4 matches no case, so readOk stays false and the
				// result is NO_CONNECTION.
				switch (programNumber)
				{
				case 1:
					readOk = this._K1P_ReadProgram_1(this.InstParams[1].Address);
					break;
				case 2:
					readOk = this._K1P_ReadProgram_2(this.InstParams[1].Address);
					break;
				case 3:
					readOk = this._K1P_ReadProgram_3(this.InstParams[1].Address);
					break;
				case 4:
					readOk = this._K1P_ReadProgram_4(this.InstParams[1].Address);
					break;
				}
				if (this.idOpenPortEachTime)
				{
					this.Rs.Close();
				}
				if (!readOk)
				{
					errorFlag = Driver.enID.K1P_WriteProgram_ErrorFlags.NO_CONNECTION;
				}
				else
				{
					switch (programNumber)
					{
					case 1:
						readProgram = this.K1Pprograms.program1;
						break;
					case 2:
						readProgram = this.K1Pprograms.program2;
						break;
					case 3:
						readProgram = this.K1Pprograms.program3;
						break;
					case 4:
						readProgram = this.K1Pprograms.program4;
						break;
					}
					// Comparison order: repetitions first, then the initial set point in tenths,
					// then per segment the set point, time unit and time value.
					if (program.prgRepetition != readProgram.prgRepetition)
					{
						errorFlag = Driver.enID.K1P_WriteProgram_ErrorFlags.CHECK_ERROR;
					}
					else if (checked((int)Math.Round((float)(program.initialSetPoint * 10f)) != (int)Math.Round((float)(readProgram.initialSetPoint * 10f))))
					{
						errorFlag = Driver.enID.K1P_WriteProgram_ErrorFlags.CHECK_ERROR;
					}
					else
					{
						// Any exception in the loop, such as an index past either segment array,
						// ends the comparison and keeps errorFlag as it stood.
						try
						{
							int lastSegment = checked(program.firstNoProgrammedSegment - 1);
							for (segment = 0; segment <= lastSegment; segment = checked(segment + 1))
							{
								if (checked((int)Math.Round((float)(program.prgSegments[segment].segmentSetPoint * 10f)) != (int)Math.Round((float)(readProgram.prgSegments[segment].segmentSetPoint * 10f))))
								{
									errorFlag = Driver.enID.K1P_WriteProgram_ErrorFlags.CHECK_ERROR;
									break;
								}
								// Segments after the end marker are not compared.
								if (checked((int)Math.Round((float)(program.prgSegments[segment].segmentSetPoint * 10f))) == 32767)
								{
									break;
								}
								if (program.prgSegments[segment].segmentTimeEngUnit != readProgram.prgSegments[segment].segmentTimeEngUnit)
								{
									errorFlag = Driver.enID.K1P_WriteProgram_ErrorFlags.CHECK_ERROR;
									break;
								}
								if (checked((int)Math.Round((float)(program.prgSegments[segment].segmentTimeValue * 10f)) != (int)Math.Round((float)(readProgram.prgSegments[segment].segmentTimeValue * 10f))))
								{
									errorFlag = Driver.enID.K1P_WriteProgram_ErrorFlags.CHECK_ERROR;
									break;
								}
							}
						}
						catch (Exception)
						{
						}
						this.comUsed = false;
					}
				}
			}
			// Clears comUsed even though this method did not set it.
			this.comUsed = false;
			result.errorFlag = errorFlag;
			result.segmentNr = segment;
			return result;
		}
		
		/// <summary>
		/// Single-call upload that checks the input like step 1, writes the program and verifies the
		/// result like step 4, holding comUsed throughout.
		/// </summary>
		public Driver.strctr_K1PWriteProgram_FeedBack __________K1P_WriteProgram(int programNumber, Driver.strctr_Program_K1P program, bool jumpCode = false)
		{
			int segment = 0;
			Driver.strctr_Program_K1P readProgram = default(Driver.strctr_Program_K1P);
			Driver.enID.K1P_WriteProgram_ErrorFlags errorFlag = Driver.enID.K1P_WriteProgram_ErrorFlags.NONE;
			Driver.strctr_K1PWriteProgram_FeedBack result = default(Driver.strctr_K1PWriteProgram_FeedBack);
			result.errorFlag = Driver.enID.K1P_WriteProgram_ErrorFlags.NO_CONNECTION;
			// When the line stays busy for 5 s, the method returns NO_CONNECTION without sending
			// anything.
			if (this._ComIsBusy(5000.0, 200.0))
			{
				return result;
			}
			if (jumpCode || this.Is_K1P_programmer(1))
			{
				// comUsed is held from here through validation, the write and the read-back.
				this.comUsed = true;
				bool readOk = this._K1P_ReadStatus(this.InstParams[1].Address);
				if (!readOk)
				{
					errorFlag = Driver.enID.K1P_WriteProgram_ErrorFlags.NO_CONNECTION;
				}
				else if (this.K1PStatus.deviceStatus.deviceStatus != Driver.enID.K1x_DeviceStatus.Operative)
				{
					errorFlag = Driver.enID.K1P_WriteProgram_ErrorFlags.WRONG_PROGRAMMER_STATUS;
				}
				else if (!(this.K1PStatus.deviceStatus.programmerStatus == Driver.enID.K1P_ProgrammerStatus.Idle_BuzzerSilent) & !(this.K1PStatus.deviceStatus.programmerStatus == Driver.enID.K1P_ProgrammerStatus.Idle_PulseBuzzer))
				{
					errorFlag = Driver.enID.K1P_WriteProgram_ErrorFlags.WRONG_PROGRAMMER_STATUS;
				}
				else
				{
					// This validation matches K1P_WriteProgram_S1 check for check, including the
					// default of 8 segments that the option read may replace.
					this.K1PmultiProgramOption.segmentsPerProgram = 8;
					if (programNumber > 1 & program.firstNoProgrammedSegment > 16)
					{
						errorFlag = Driver.enID.K1P_WriteProgram_ErrorFlags.WRONG_SEGMENTS_NUMBER;
					}
					else if (programNumber > 2 & program.firstNoProgrammedSegment > 8)
					{
						errorFlag = Driver.enID.K1P_WriteProgram_ErrorFlags.WRONG_SEGMENTS_NUMBER;
					}
					else
					{
						if (programNumber > 1 | program.firstNoProgrammedSegment > 8)
						{
							Thread.Sleep(500);
							readOk = this._K1P_ReadMultiProgramOption(this.InstParams[1].Address);
							if (!readOk)
							{
								errorFlag = Driver.enID.K1P_WriteProgram_ErrorFlags.NO_CONNECTION;
							}
							else if (!(programNumber == 1) & !this.K1PmultiProgramOption.isMultiprogram)
							{
								errorFlag = Driver.enID.K1P_WriteProgram_ErrorFlags.WRONG_PROGRAM_NUMBER;
							}
							else if (program.firstNoProgrammedSegment > this.K1PmultiProgramOption.segmentsPerProgram)
							{
								errorFlag = Driver.enID.K1P_WriteProgram_ErrorFlags.WRONG_SEGMENTS_NUMBER;
							}
						}
						if (errorFlag == Driver.enID.K1P_WriteProgram_ErrorFlags.NONE)
						{
							Thread.Sleep(500);
							readOk = this._K1P_ReadSetPointLimits(this.InstParams[1].Address);
							if (!readOk)
							{
								errorFlag = Driver.enID.K1P_WriteProgram_ErrorFlags.NO_CONNECTION;
							}
							else if (program.prgRepetition < 0)
							{
								errorFlag = Driver.enID.K1P_WriteProgram_ErrorFlags.WRONG_REPETITIONS_NUMBER;
							}
							else if (program.prgRepetition > 9999 & program.prgRepetition != 32767)
							{
								errorFlag = Driver.enID.K1P_WriteProgram_ErrorFlags.WRONG_REPETITIONS_NUMBER;
							}
							else if (program.initialSetPoint < this.K1PbaseLimits.setPointLowLimit)
							{
								errorFlag = Driver.enID.K1P_WriteProgram_ErrorFlags.WRONG_INITIAL_SET_POINT;
							}
							else if (program.initialSetPoint > this.K1PbaseLimits.setPointHighLimit & checked((int)Math.Round((float)(program.initialSetPoint * 10f))) != 32767)
							{
								errorFlag = Driver.enID.K1P_WriteProgram_ErrorFlags.WRONG_INITIAL_SET_POINT;
							}
							else
							{
								int lastSegment = checked(program.firstNoProgrammedSegment - 1);
								for (segment = 0; segment <= lastSegment; segment = checked(segment + 1))
								{
									if (program.prgSegments[segment].segmentSetPoint < this.K1PbaseLimits.setPointLowLimit)
									{
										errorFlag = Driver.enID.K1P_WriteProgram_ErrorFlags.WRONG_SET_POINT;
										break;
									}
									if (program.prgSegments[segment].segmentSetPoint > this.K1PbaseLimits.setPointHighLimit & checked((int)Math.Round((float)(program.prgSegments[segment].segmentSetPoint * 10f))) != 32767)
									{
										errorFlag = Driver.enID.K1P_WriteProgram_ErrorFlags.WRONG_SET_POINT;
										break;
									}
									if (program.prgSegments[segment].segmentTimeEngUnit < 0 | program.prgSegments[segment].segmentTimeEngUnit > 2)
									{
										errorFlag = Driver.enID.K1P_WriteProgram_ErrorFlags.WRONG_TIME_UNIT;
										break;
									}
									if (program.prgSegments[segment].segmentTimeEngUnit == 2)
									{
										if (program.prgSegments[segment].segmentTimeValue < 0.0 | program.prgSegments[segment].segmentTimeValue > 3000.0)
										{
											errorFlag = Driver.enID.K1P_WriteProgram_ErrorFlags.WRONG_TIME_VALUE;
											break;
										}
									}
									else if (program.prgSegments[segment].segmentTimeValue < 0f | program.prgSegments[segment].segmentTimeValue > 5999f)
									{
										errorFlag = Driver.enID.K1P_WriteProgram_ErrorFlags.WRONG_TIME_VALUE;
										break;
									}
								}
								// The program is written through __K1P_WriteProgram only when
								// every check passed. A write failure reports NO_PROGRAM_WRITING
								// and skips the read-back.
								if (errorFlag == Driver.enID.K1P_WriteProgram_ErrorFlags.NONE && !this.__K1P_WriteProgram(this.InstParams[1].Address, programNumber, program))
								{
									errorFlag = Driver.enID.K1P_WriteProgram_ErrorFlags.NO_PROGRAM_WRITING;
								}
								if (errorFlag == Driver.enID.K1P_WriteProgram_ErrorFlags.NONE)
								{
									// Together these wait 1.5 s between the write and the
									// read-back.
									Thread.Sleep(500);
									Thread.Sleep(1000);
									// The read-back and comparison match K1P_WriteProgram_S4,
									// using the segmentsPerProgram left by the validation above.
									this.K1Pprograms.segmentsPerProgram = this.K1PmultiProgramOption.segmentsPerProgram;
									this.K1Pprograms.program1.prgSegments = new Driver.strctr_Segments_K1P[this.K1PmultiProgramOption.segmentsPerProgram];
									this.K1Pprograms.program2.prgSegments = new Driver.strctr_Segments_K1P[this.K1PmultiProgramOption.segmentsPerProgram];
									this.K1Pprograms.program3.prgSegments = new Driver.strctr_Segments_K1P[this.K1PmultiProgramOption.segmentsPerProgram];
									this.K1Pprograms.program4.prgSegments = new Driver.strctr_Segments_K1P[this.K1PmultiProgramOption.segmentsPerProgram];
									if (this.idOpenPortEachTime)
									{
										this.ComPort_Open(this.Rs.Port);
									}
									switch (programNumber)
									{
									case 1:
										readOk = this._K1P_ReadProgram_1(this.InstParams[1].Address);
										break;
									case 2:
										readOk = this._K1P_ReadProgram_2(this.InstParams[1].Address);
										break;
									case 3:
										readOk = this._K1P_ReadProgram_3(this.InstParams[1].Address);
										break;
									case 4:
										readOk = this._K1P_ReadProgram_4(this.InstParams[1].Address);
										break;
									}
									if (this.idOpenPortEachTime)
									{
										this.Rs.Close();
									}
									if (!readOk)
									{
										errorFlag = Driver.enID.K1P_WriteProgram_ErrorFlags.NO_CONNECTION;
									}
									else
									{
										switch (programNumber)
										{
										case 1:
											readProgram = this.K1Pprograms.program1;
											break;
										case 2:
											readProgram = this.K1Pprograms.program2;
											break;
										case 3:
											readProgram = this.K1Pprograms.program3;
											break;
										case 4:
											readProgram = this.K1Pprograms.program4;
											break;
										}
										if (program.prgRepetition != readProgram.prgRepetition)
										{
											errorFlag = Driver.enID.K1P_WriteProgram_ErrorFlags.CHECK_ERROR;
										}
										else if (checked((int)Math.Round((float)(program.initialSetPoint * 10f)) != (int)Math.Round((float)(readProgram.initialSetPoint * 10f))))
										{
											errorFlag = Driver.enID.K1P_WriteProgram_ErrorFlags.CHECK_ERROR;
										}
										else
										{
											try
											{
												// segment ends as the first mismatching index, or as
												// firstNoProgrammedSegment when all compared
												// segments match.
												int lastProgrammed = checked(program.firstNoProgrammedSegment - 1);
												for (segment = 0; segment <= lastProgrammed; segment = checked(segment + 1))
												{
													if (checked((int)Math.Round((float)(program.prgSegments[segment].segmentSetPoint * 10f)) != (int)Math.Round((float)(readProgram.prgSegments[segment].segmentSetPoint * 10f))))
													{
														errorFlag = Driver.enID.K1P_WriteProgram_ErrorFlags.CHECK_ERROR;
														break;
													}
													if (checked((int)Math.Round((float)(program.prgSegments[segment].segmentSetPoint * 10f))) == 32767)
													{
														break;
													}
													if (program.prgSegments[segment].segmentTimeEngUnit != readProgram.prgSegments[segment].segmentTimeEngUnit)
													{
														errorFlag = Driver.enID.K1P_WriteProgram_ErrorFlags.CHECK_ERROR;
														break;
													}
													if (checked((int)Math.Round((float)(program.prgSegments[segment].segmentTimeValue * 10f)) != (int)Math.Round((float)(readProgram.prgSegments[segment].segmentTimeValue * 10f))))
													{
														errorFlag = Driver.enID.K1P_WriteProgram_ErrorFlags.CHECK_ERROR;
														break;
													}
												}
											}
											catch (Exception)
											{
											}
											this.comUsed = false;
										}
									}
								}
							}
						}
					}
				}
			}
			this.comUsed = false;
			result.errorFlag = errorFlag;
			result.segmentNr = segment;
			return result;
		}
		
		/// <summary>
		/// Returns the cached status unchanged if the line stays busy for 5 s.
		/// </summary>
		public Driver.strctr_Status_K1P K1P_ReadStatus()
		{
			if (this._ComIsBusy(5000.0, 200.0))
			{
				return this.K1PStatus;
			}
			// For any other instrument type, only areRealData is cleared and the rest of the
			// cached status is returned unchanged.
			if (this.Is_K1P_programmer(1))
			{
				this.comUsed = true;
				// The helper's result is not checked. The returned structure is whatever K1PStatus
				// holds after the call.
				this._K1P_ReadStatus(this.InstParams[1].Address);
				this.comUsed = false;
			}
			else
			{
				this.K1PStatus.areRealData = false;
			}
			this.comUsed = false;
			return this.K1PStatus;
		}
		
		/// <summary>
		/// programNumber 0 reads every program the current split allows; 1..4 reads one.
		/// </summary>
		public Driver.strctr_Programs_K1P K1P_ReadPrograms(int programNumber = 0)
		{
			if (this._ComIsBusy(5000.0, 200.0))
			{
				return this.K1Pprograms;
			}
			if (this.Is_K1P_programmer(1))
			{
				this.comUsed = true;
				// programNumber goes to _K1P_ReadPrograms unchanged, so 0 or 1..4 selects what is
				// read there.
				this._K1P_ReadPrograms(this.InstParams[1].Address, programNumber);
				this.comUsed = false;
			}
			else
			{
				this.K1Pprograms.areRealData = false;
			}
			this.comUsed = false;
			return this.K1Pprograms;
		}
		
		/// <summary>
		/// On a busy line this returns the cached option unchanged. For a non-programmer it clears
		/// areRealData; otherwise it reads the option, which fills segmentsPerProgram and
		/// isMultiprogram.
		/// </summary>
		public Driver.strctr_MultiProgramOption_K1P K1P_ReadMultiProgramOption()
		{
			if (this._ComIsBusy(5000.0, 200.0))
			{
				return this.K1PmultiProgramOption;
			}
			if (this.Is_K1P_programmer(1))
			{
				this.comUsed = true;
				this._K1P_ReadMultiProgramOption(this.InstParams[1].Address);
				this.comUsed = false;
			}
			else
			{
				this.K1PmultiProgramOption.areRealData = false;
			}
			return this.K1PmultiProgramOption;
		}
		
		/// <summary>
		/// This makes the same set point limit read that the upload check uses, and returns
		/// K1PbaseLimits whether or not that read succeeded.
		/// </summary>
		public Driver.strctr_BaseLimits_K1P K1P_ReadBaseLimits()
		{
			if (this._ComIsBusy(5000.0, 200.0))
			{
				return this.K1PbaseLimits;
			}
			if (this.Is_K1P_programmer(1))
			{
				this.comUsed = true;
				this._K1P_ReadSetPointLimits(this.InstParams[1].Address);
				this.comUsed = false;
			}
			else
			{
				this.K1PbaseLimits.areRealData = false;
			}
			this.comUsed = false;
			return this.K1PbaseLimits;
		}
		
		/// <summary>
		/// Run is allowed from idle or any hold state; the program number is written only when
		/// starting from idle, so a resumed hold keeps its program. Hold is allowed only from Run;
		/// Idle_BuzzerSilent stops from any state.
		/// </summary>
		public bool K1P_ManageProgram(int programNumber, Driver.enID.K1P_ProgrammerStatus programStatus)
		{
			bool ok = false;
			bool writeProgramNumber = false;
			if (this._ComIsBusy(5000.0, 200.0))
			{
				return false;
			}
			if (this.Is_K1P_programmer(1))
			{
				this.comUsed = true;
				// A failed status read, or a device that is not Operative, returns false before
				// any command is sent.
				ok = this._K1P_ReadStatus(this.InstParams[1].Address);
				if (!ok)
				{
					this.comUsed = false;
					return false;
				}
				if (this.K1PStatus.deviceStatus.deviceStatus != Driver.enID.K1x_DeviceStatus.Operative)
				{
					this.comUsed = false;
					return false;
				}
				// Only three targets are accepted: Run, Idle_BuzzerSilent and
				// Hold_KeyboardModbusCommand. Any other target returns false.
				switch (programStatus)
				{
				case Driver.enID.K1P_ProgrammerStatus.Run:
					if (!(this.K1PStatus.deviceStatus.programmerStatus == Driver.enID.K1P_ProgrammerStatus.Idle_BuzzerSilent) & !(this.K1PStatus.deviceStatus.programmerStatus == Driver.enID.K1P_ProgrammerStatus.Idle_PulseBuzzer) & !(this.K1PStatus.deviceStatus.programmerStatus == Driver.enID.K1P_ProgrammerStatus.Hold_KeyboardModbusCommand) & !(this.K1PStatus.deviceStatus.programmerStatus == Driver.enID.K1P_ProgrammerStatus.Hold_DoorOpeningFromRUN) & !(this.K1PStatus.deviceStatus.programmerStatus == Driver.enID.K1P_ProgrammerStatus.Hold_DoorOpeningFromHOLD))
					{
						this.comUsed = false;
						return false;
					}
					// Example: from Idle_PulseBuzzer a Run passes both checks, so
					// writeProgramNumber becomes true. From Hold_DoorOpeningFromRUN the Run is
					// allowed, but the program number is left as it is.
					if (!(this.K1PStatus.deviceStatus.programmerStatus == Driver.enID.K1P_ProgrammerStatus.Hold_KeyboardModbusCommand) & !(this.K1PStatus.deviceStatus.programmerStatus == Driver.enID.K1P_ProgrammerStatus.Hold_DoorOpeningFromRUN) & !(this.K1PStatus.deviceStatus.programmerStatus == Driver.enID.K1P_ProgrammerStatus.Hold_DoorOpeningFromHOLD))
					{
						writeProgramNumber = true;
					}
					break;
				case Driver.enID.K1P_ProgrammerStatus.Idle_BuzzerSilent:
					break;
				case Driver.enID.K1P_ProgrammerStatus.Hold_KeyboardModbusCommand:
					if (this.K1PStatus.deviceStatus.programmerStatus != Driver.enID.K1P_ProgrammerStatus.Run)
					{
						this.comUsed = false;
						return false;
					}
					break;
				default:
					this.comUsed = false;
					return false;
				}
				// Short pause after the status read before the command is sent.
				Thread.Sleep(100);
				// writeProgramNumber tells the helper whether to send programNumber along with the
				// state change.
				ok = this._K1P_ManageProgram(this.InstParams[1].Address, programNumber, programStatus, writeProgramNumber);
				if (!ok)
				{
					this.comUsed = false;
					return false;
				}
				this.comUsed = false;
			}
			else
			{
				// A non-programmer returns false without having set comUsed.
				return false;
			}
			// The cached status is updated without waiting for the next poll.
			switch (programStatus)
			{
			case Driver.enID.K1P_ProgrammerStatus.Run:
				this.K1PStatus.deviceStatus.programmerStatus = Driver.enID.K1P_ProgrammerStatus.Run;
				break;
			case Driver.enID.K1P_ProgrammerStatus.Idle_BuzzerSilent:
				this.K1PStatus.deviceStatus.programmerStatus = Driver.enID.K1P_ProgrammerStatus.Idle_BuzzerSilent;
				break;
			case Driver.enID.K1P_ProgrammerStatus.Hold_KeyboardModbusCommand:
				this.K1PStatus.deviceStatus.programmerStatus = Driver.enID.K1P_ProgrammerStatus.Hold_KeyboardModbusCommand;
				break;
			}
			this.comUsed = false;
			return true;
		}
		
		/// <summary>
		/// Reads one register of a parameter named in the current plan and stores it through
		/// _StoreValue for slot 1.
		/// </summary>
		private bool _K1x_ReadOneParameter(int sAdd, string parameterName)
		{
			bool sent = false;
			byte[] frame = new byte[6];
			byte[] word = new byte[2];
			if (this.idOpenPortEachTime)
			{
				this.ComPort_Open(this.Rs.Port);
			}
			try
			{
				// The parameter is looked up in slot 1's plan by an exact, case-sensitive name
				// compare. When no entry matches, nothing is sent and the method still returns
				// true.
				Driver.parameter_Structure[] pStructure = this.cSstructure[1].pStructure;
				for (int index = 0; index < pStructure.Length; index++)
				{
					Driver.parameter_Structure parameter = pStructure[index];
					if (Operators.CompareString(parameter.ID, parameterName, false) == 0)
					{
						// The request is laid out as a Modbus read: slave address, the entry's
						// ReadF function code, the register as two bytes, then a count of one
						// register.
						frame[0] = checked((byte)sAdd);
						frame[1] = checked((byte)parameter.ReadF);
						word = this._NumberToByte(parameter.Register);
						frame[2] = word[0];
						frame[3] = word[1];
						frame[4] = 0;
						frame[5] = 1;
						// Sending is tried up to idRetryNumber times. A value of 0 or less means
						// no attempt, so the read fails.
						for (int attempt = 1; attempt <= this.idRetryNumber; attempt++)
						{
							sent = this.Send(7, frame);
							if (sent)
							{
								break;
							}
						}
						if (!sent)
						{
							// The throw leads to the catch, which closes the port when needed and
							// returns false.
							throw new Exception();
						}
						// Reply bytes 3 and 4 carry the register value, which is scaled with the
						// entry's CalcDecimals and then stored for slot 1.
						float value = this.ByteToSingle(this.idReply[3], this.idReply[4], parameter.CalcDecimals);
						this._StoreValue(parameterName, value, parameter.CalcDecimals, 1);
						break;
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
		/// The lookup is by name in RealTimeParam rather than in the plan. It always uses function
		/// 3 and the entry's decimals, and returns the value instead of storing it. It returns 0
		/// when no entry matches or every attempt fails, so a failed read cannot be told apart from
		/// a register that holds 0.
		/// </summary>
		private float _K1x_ReadSP(int sAdd, string parameterName)
		{
			bool sent = false;
			float result = 0f;
			byte[] frame = new byte[6];
			byte[] word = new byte[2];
			if (this.idOpenPortEachTime)
			{
				this.ComPort_Open(this.Rs.Port);
			}
			try
			{
				Driver.strctr_RealTimeParam_K[] realTimeParam = this.RealTimeParam;
				for (int index = 0; index < realTimeParam.Length; index++)
				{
					Driver.strctr_RealTimeParam_K parameter = realTimeParam[index];
					if (Operators.CompareString(parameter.name, parameterName, false) == 0)
					{
						frame[0] = checked((byte)sAdd);
						frame[1] = 3;
						word = this._NumberToByte(parameter.register);
						frame[2] = word[0];
						frame[3] = word[1];
						frame[4] = 0;
						frame[5] = 1;
						for (int attempt = 1; attempt <= this.idRetryNumber; attempt++)
						{
							sent = this.Send(7, frame);
							if (sent)
							{
								break;
							}
						}
						if (!sent)
						{
							throw new Exception();
						}
						result = this.ByteToSingle(this.idReply[3], this.idReply[4], parameter.decimals);
						break;
					}
				}
			}
			catch (Exception)
			{
				if (this.idOpenPortEachTime)
				{
					this.Rs.Close();
				}
				return result;
			}
			if (this.idOpenPortEachTime)
			{
				this.Rs.Close();
			}
			return result;
		}
		
		/// <summary>
		/// After the write, SMART_STS is read back so InstParams shows the new state without
		/// waiting for a poll.
		/// </summary>
		public bool K1x_SMART(bool SMARTactivate)
		{
			bool result = false;
			if (this._ComIsBusy(5000.0, 200.0))
			{
				return false;
			}
			// SMART can be switched on controllers and on programmers alike.
			if (this.Is_K1x_controller(1) | this.Is_K1P_programmer(1))
			{
				this.comUsed = true;
				result = this._K1x_SMART(this.InstParams[1].Address, SMARTactivate);
				Thread.Sleep(100);
				// The SMART_STS read-back runs 100 ms after the write even when the write failed.
				// Its outcome does not change the returned value, which reflects only the write.
				this._K1x_ReadOneParameter(this.InstParams[1].Address, "SMART_STS");
			}
			this.comUsed = false;
			return result;
		}
		
		public bool K1x_WriteOP_SP(float setPointValue, Driver.enID.Set_Point setPointNo)
		{
			bool result = false;
			if (this._ComIsBusy(5000.0, 200.0))
			{
				return false;
			}
			if (this.Is_K1x_controller(1) | this.Is_K1P_programmer(1))
			{
				this.comUsed = true;
				result = this._K1x_WriteOP_SP(this.InstParams[1].Address, setPointValue, setPointNo);
				// A written operating set point is stored at once; other set points, and a failed
				// write, trigger a read-back of SP_OP instead.
				if (result & setPointNo == Driver.enID.Set_Point.SPop)
				{
					this.InstParams[1].SetPoint_Op_String = "";
					this.InstParams[1].SetPoint_Op = setPointValue;
				}
				else
				{
					Thread.Sleep(100);
					// This read finds nothing and sends nothing when SP_OP is not in the plan.
					// With a plan of only MEAS, SP1 and AL1_S, writing SP1 updates no cached
					// value.
					this._K1x_ReadOneParameter(this.InstParams[1].Address, "SP_OP");
				}
			}
			this.comUsed = false;
			return result;
		}
		
		public Driver.strctr_Recipe_K1x K1x_ReadRecipe(Driver.strctr_Recipe_K1x recipe)
		{
			Driver.enID.K1x_Communication_ErrorFlags errorFlag = Driver.enID.K1x_Communication_ErrorFlags.NONE;
			bool readOk = false;
			recipe.errorFlag = Driver.enID.K1x_Communication_ErrorFlags.NO_CONNECTION;
			if (this._ComIsBusy(5000.0, 200.0))
			{
				return recipe;
			}
			if (this.Is_K1x_controller(1))
			{
				this.comUsed = true;
				// recipe arrives as a copy and is filled through ref by the helper; the filled
				// copy is what gets returned.
				readOk = this._K1x_ReadRecipe(this.InstParams[1].Address, ref recipe);
				if (!readOk)
				{
					errorFlag = Driver.enID.K1x_Communication_ErrorFlags.NO_CONNECTION;
				}
			}
			recipe.errorFlag = errorFlag;
			this.comUsed = false;
			return recipe;
		}
		
		/// <summary>
		/// Checks status, writes the recipe, reads it back and compares. errorFlag and
		/// parameterName report the first stage that failed.
		/// </summary>
		public Driver.strctr_K1xWriteRecipe_FeedBack K1x_WriteRecipe(ref Driver.strctr_Recipe_K1x recipe)
		{
			Driver.enID.K1x_Communication_ErrorFlags errorFlag = Driver.enID.K1x_Communication_ErrorFlags.NONE;
			bool ok = false;
			Driver.strctr_K1xWriteRecipe_FeedBack result = default(Driver.strctr_K1xWriteRecipe_FeedBack);
			result.errorFlag = Driver.enID.K1x_Communication_ErrorFlags.NO_CONNECTION;
			if (this._ComIsBusy(5000.0, 200.0))
			{
				return result;
			}
			if (this.Is_K1x_controller(1))
			{
				this.comUsed = true;
				// The controller must answer a status read and report Operative before anything is
				// written.
				ok = this._K1x_ReadStatus(this.InstParams[1].Address);
				if (!ok)
				{
					errorFlag = Driver.enID.K1x_Communication_ErrorFlags.NO_CONNECTION;
				}
				else if (this.K1xStatus.deviceStatus != Driver.enID.K1x_DeviceStatus.Operative)
				{
					errorFlag = Driver.enID.K1x_Communication_ErrorFlags.WRONG_CONTROLLER_STATUS;
				}
				else
				{
					// Pauses of 200 ms separate the status read, the write and the read-back.
					Thread.Sleep(200);
					ok = this._K1x_WriteRecipe(this.InstParams[1].Address, ref recipe);
					if (!ok)
					{
						errorFlag = Driver.enID.K1x_Communication_ErrorFlags.NO_RECIPE_WRITING;
					}
					else
					{
						Thread.Sleep(200);
						// The read-back goes into the caller's recipe through ref, so after this
						// call the caller holds the values read from the device. _K1x_CheckRecipe
						// then judges them.
						ok = this._K1x_ReadRecipe(this.InstParams[1].Address, ref recipe);
						if (!ok)
						{
							errorFlag = Driver.enID.K1x_Communication_ErrorFlags.NO_CONNECTION;
						}
						else if (!this._K1x_CheckRecipe(ref recipe))
						{
							errorFlag = Driver.enID.K1x_Communication_ErrorFlags.CHECK_ERROR;
						}
						else
						{
							this.comUsed = false;
						}
					}
				}
			}
			this.comUsed = false;
			// parameterName is copied from the recipe on every path past the busy check, whatever
			// stage ended the method.
			result.parameterName = recipe.parameterName;
			result.errorFlag = errorFlag;
			return result;
		}
		
		/// <summary>
		/// Only SP1 and SP2 can be read; any other choice, a busy line or a non-controller type
		/// returns 0.
		/// </summary>
		public float K1x_ReadSP(Driver.enID.Set_Point setPointNo)
		{
			string parameterName;
			float result = 0f;
			// Set_Point values other than SP1 and SP2 return 0 before the line is even checked.
			switch (setPointNo)
			{
			case Driver.enID.Set_Point.SP1:
				parameterName = "SP1";
				break;
			case Driver.enID.Set_Point.SP2:
				parameterName = "SP2";
				break;
			default:
				return result;
			}
			if (this._ComIsBusy(5000.0, 200.0))
			{
				return result;
			}
			// Only controllers are read; a programmer in slot 1 gets 0.
			if (this.Is_K1x_controller(1))
			{
				this.comUsed = true;
				// "SP1" or "SP2" must be listed by name in RealTimeParam, or _K1x_ReadSP returns
				// 0.
				result = this._K1x_ReadSP(this.InstParams[1].Address, parameterName);
			}
			this.comUsed = false;
			return result;
		}
	}
}
