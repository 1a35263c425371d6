using System;
using System.Diagnostics;
using System.IO;
using System.Runtime.InteropServices;
using System.Threading;
using MelsaZo;
using Xunit;

// The tests mostly wait on the driver's 3 s poll timer, so the test classes run side by side.
[assembly: CollectionBehavior(MaxParallelThreads = 8)]

namespace MelsaZoTests
{
	/// <summary>
	/// Serial ports for the tests: COMn is a link in bin/.../ports named by MELSAZO_COMn (set once,
	/// before any port is opened), pointing at the device the test gives it.
	/// </summary>
	internal static class Ports
	{
		private static readonly string Folder = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ports");
		private static int lastPort = 10;

		[DllImport("libc")]
		private static extern int symlink(string target, string link);

		static Ports()
		{
			Directory.CreateDirectory(Folder);
			for (int n = 11; n < 100; n++)
				Environment.SetEnvironmentVariable("MELSAZO_COM" + n, LinkOf(n));
		}

		public static string LinkOf(int port)
		{
			return Path.Combine(Folder, "COM" + port);
		}

		/// <summary>A new port number whose COM name leads to device (to nothing when null).</summary>
		public static int Link(string device)
		{
			int port = Interlocked.Increment(ref lastPort);
			File.Delete(LinkOf(port));
			if (device != null)
				Assert.Equal(0, symlink(device, LinkOf(port)));
			return port;
		}

		/// <summary>A driver on the port, with short time-outs.</summary>
		public static Driver NewDriver(int port)
		{
			return new Driver { ComPort_PortNumber = port, Communication_Timeout = 300 };
		}

		/// <summary>
		/// Gives the driver its instrument type and parameters, which it takes on at the next poll
		/// tick, lets one tick run, and stops polling.
		/// </summary>
		public static void Install(Driver driver, string type, params Driver.parameter_Structure[] parameters)
		{
			driver.SetParameters(new Driver.instrument_Structure { Name = "T", Type = type, Under = -200f, Over = 1200f, parameterArray = parameters });
			Ticks ticks = new Ticks(driver);
			ticks.Wait();
			ticks.Stop();
		}

		public static Driver.parameter_Structure P(string id, int register, int decimals = 0)
		{
			return new Driver.parameter_Structure { ID = id, ReadF = 3, Register = register, Decimals = decimals };
		}
	}

	/// <summary>Runs the driver's poll timer and waits for the end of each cycle.</summary>
	internal sealed class Ticks
	{
		private readonly SemaphoreSlim ended = new SemaphoreSlim(0);
		private readonly Driver driver;
		public bool Started;

		public Ticks(Driver driver)
		{
			this.driver = driver;
			driver.AsyncReading += (start, end) =>
			{
				Started |= start;
				if (end)
					ended.Release();
			};
			driver.AsyncReading_Enable = true;
		}

		public void Wait()
		{
			Assert.True(ended.Wait(10000), "no poll cycle ended");
		}

		/// <summary>Waits until the cycle has let go of the line.</summary>
		public void Idle()
		{
			while (driver.comUsed)
				Thread.Sleep(10);
			Thread.Sleep(50);
		}

		/// <summary>Waits until the cycle has let go of the line, then stops polling.</summary>
		public void Stop()
		{
			Idle();
			driver.AsyncReading_Enable = false;
		}
	}

	/// <summary>The instrument stand-in (stubs/Instrument) started with the given registers.</summary>
	internal sealed class StandIn : IDisposable
	{
		private readonly Process process;
		public readonly int Port;

		public StandIn(params string[] registers)
		{
			string exe = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Instrument.exe");
			process = Process.Start(new ProcessStartInfo("mono", "\"" + exe + "\" " + string.Join(" ", registers))
			{
				UseShellExecute = false,
				RedirectStandardOutput = true
			});
			string device = process.StandardOutput.ReadLine();
			Assert.StartsWith("/dev/", device);
			Port = Ports.Link(device);
		}

		public Driver NewDriver()
		{
			return Ports.NewDriver(Port);
		}

		public void Dispose()
		{
			process.Kill();
			process.WaitForExit();
			process.Dispose();
			File.Delete(Ports.LinkOf(Port));
		}
	}
}
