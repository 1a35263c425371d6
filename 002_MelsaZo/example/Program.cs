// Example: a controller driven through MelsaZo.Driver. It opens the port, sets the parameters to
// poll (MEAS, SP1 and the status of alarm 1), enables polling, prints the values read, then writes
// SP1 and reads it back.
//   mono Example.exe [COM port number, default 1] [new SP1, default 55.5]
using System;
using System.Globalization;
using System.Threading;
using MelsaZo;

namespace MelsaZoExample
{
	internal static class Program
	{
		private static int Main(string[] args)
		{
			// The port number comes from the first argument, defaulting to 1; int.Parse throws on
			// text that is not a number.
			int port = args.Length > 0 ? int.Parse(args[0]) : 1;
			// InvariantCulture makes "55.5" parse the same way whatever the machine's locale.
			float newSetPoint = args.Length > 1 ? float.Parse(args[1], CultureInfo.InvariantCulture) : 55.5f;
			Driver driver = new Driver();
			driver.Communication_OpenPortEachTime = false;
			if (!driver.ComPort_Open(port, Driver.enID.baudRate.Baud_9600, 8, Driver.enID.dataParity.Parity_None, Driver.enID.dataStopBit.StopBit_1))
			{
				Console.WriteLine("Cannot open COM" + port);
				return 1;
			}
			driver.SetParameters(new Driver.instrument_Structure
			{
				Name = "Oven",
				Type = "K1X CONTROLLER",
				Under = -200f,
				Over = 1200f,
				parameterArray = new[]
				{
					new Driver.parameter_Structure { ID = "MEAS", ReadF = 3, Register = 1, Decimals = 1 },
					new Driver.parameter_Structure { ID = "SP1", ReadF = 3, Register = 2, Decimals = 1 },
					new Driver.parameter_Structure { ID = "AL1_S", ReadF = 3, Register = 3, Decimals = 0 }
				}
			});
			// K1x_ReadSP finds set points only by name in RealTimeParam, so SP1 must be listed
			// here for the final read-back to return anything but 0.
			driver.RealTimeParam = new[] { new Driver.strctr_RealTimeParam_K { name = "SP1", register = 2, decimals = 1, writeFunction = 6 } };
			ManualResetEvent polled = new ManualResetEvent(false);
			// The handler signals only when the second argument is true, and the main thread waits
			// on it below for up to 10 s.
			driver.AsyncReading += (start, end) => { if (end) polled.Set(); };
			driver.ErrorViewer += e => Console.WriteLine("Error: " + e.ErrorType);
			driver.AsyncReading_Enable = true;
			if (!polled.WaitOne(10000))
			{
				Console.WriteLine("No poll cycle ran");
				return 1;
			}
			// Slot 1 is the instrument that every driver command acts on.
			Driver.parametri values = driver.InstParams[1];
			Console.WriteLine("MEAS  {0} {1}", values.Meas, values.Meas_String);
			Console.WriteLine("SP1   {0} {1}", values.SetPoint_1, values.SetPoint_1_String);
			Console.WriteLine("AL1   {0} {1}", values.Alarm_1_Status ? "on" : "off", values.Alarm_1_Status_String);
			// For SP1, K1x_WriteOP_SP stores no value; it tries to read SP_OP back, which this
			// plan does not list.
			bool written = driver.K1x_WriteOP_SP(newSetPoint, Driver.enID.Set_Point.SP1);
			Console.WriteLine("SP1 <- {0}: {1}", newSetPoint, written ? "written" : "not written");
			Console.WriteLine("SP1 read back: {0}", driver.K1x_ReadSP(Driver.enID.Set_Point.SP1));
			driver.AsyncReading_Enable = false;
			driver.ComPort_Close();
			// The exit code is 0 only when the set point write succeeded.
			return written ? 0 : 1;
		}
	}
}
