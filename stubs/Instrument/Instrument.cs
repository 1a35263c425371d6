// Stand-in for a temperature controller or programmer on a serial line (a Modbus RTU slave),
// used so that the MelsaZo driver, its tests and its example run here without the instrument.
// It opens a pseudo-terminal, prints the path of its device on the first line of its output,
// and answers functions 3 (read), 6 and 16 (write) on a table of 16-bit registers. Frames with a
// wrong CRC or for another address get no reply.
//
//   mono Instrument.exe [address=N] [REGISTER=VALUE ...] [FILE ...]
//
// A FILE holds more REGISTER=VALUE lines (blank lines and lines starting with # are skipped).
// Writing 2 (Run) to register 630 while idle starts the program selected in 631 at segment 1
// (632) from its initial set point (633); writing 0 or 1 (Idle) clears the segment.
using System;
using System.Collections.Generic;
using System.IO;
using System.Runtime.InteropServices;

namespace Instrument
{
	/// <summary>Pseudo-terminal through libc, raw mode, and the Modbus CRC.</summary>
	public static class Pty
	{
		[DllImport("libc")] private static extern int posix_openpt(int flags);
		[DllImport("libc")] private static extern int grantpt(int fd);
		[DllImport("libc")] private static extern int unlockpt(int fd);
		[DllImport("libc")] private static extern IntPtr ptsname(int fd);
		[DllImport("libc")] private static extern int open(string path, int flags);
		[DllImport("libc")] private static extern IntPtr read(int fd, [Out] byte[] buffer, IntPtr count);
		[DllImport("libc")] private static extern IntPtr write(int fd, byte[] buffer, IntPtr count);
		[DllImport("libc")] private static extern int poll(ref PollFd fds, UIntPtr count, int timeout);
		[DllImport("libc")] private static extern int tcgetattr(int fd, [Out] byte[] termios);
		[DllImport("libc")] private static extern void cfmakeraw([In, Out] byte[] termios);
		[DllImport("libc")] private static extern int tcsetattr(int fd, int when, byte[] termios);

		private struct PollFd { public int fd; public short events; public short revents; }

		private const int O_RDWR = 2, O_NOCTTY = 256, POLLIN = 1;

		/// <summary>
		/// Opens a new pseudo-terminal and returns its master side. The slave side is opened too
		/// and kept open, so the line stays up while a driver opens and closes it.
		/// </summary>
		public static int Open(out string slavePath)
		{
			int master = posix_openpt(O_RDWR | O_NOCTTY);
			if (master < 0 || grantpt(master) != 0 || unlockpt(master) != 0)
				throw new IOException("cannot open a pseudo-terminal");
			slavePath = Marshal.PtrToStringAnsi(ptsname(master));
			int slave = open(slavePath, O_RDWR | O_NOCTTY);
			if (slave < 0)
				throw new IOException("cannot open " + slavePath);
			MakeRaw(master);
			MakeRaw(slave);
			return master;
		}

		private static void MakeRaw(int fd)
		{
			byte[] termios = new byte[256];
			tcgetattr(fd, termios);
			cfmakeraw(termios);
			tcsetattr(fd, 0, termios);
		}

		/// <summary>Bytes that arrive within waitMs, or null when the line stays silent.</summary>
		public static byte[] Read(int fd, int waitMs)
		{
			PollFd p = new PollFd { fd = fd, events = POLLIN };
			if (poll(ref p, (UIntPtr)1, waitMs) <= 0)
				return null;
			byte[] buffer = new byte[512];
			int n = (int)read(fd, buffer, (IntPtr)buffer.Length);
			if (n <= 0)
				return null;
			Array.Resize(ref buffer, n);
			return buffer;
		}

		public static void Write(int fd, byte[] data)
		{
			write(fd, data, (IntPtr)data.Length);
		}

		/// <summary>Modbus CRC-16 (start 0xFFFF, polynomial 0xA001) of the first count bytes.</summary>
		public static int Crc(IList<byte> data, int count)
		{
			int crc = 0xFFFF;
			for (int i = 0; i < count; i++)
			{
				crc ^= data[i];
				for (int bit = 0; bit < 8; bit++)
					crc = (crc & 1) != 0 ? (crc >> 1) ^ 0xA001 : crc >> 1;
			}
			return crc;
		}

		/// <summary>Returns data with its CRC appended, low byte first.</summary>
		public static byte[] WithCrc(IList<byte> data)
		{
			List<byte> frame = new List<byte>(data);
			int crc = Crc(data, data.Count);
			frame.Add((byte)crc);
			frame.Add((byte)(crc >> 8));
			return frame.ToArray();
		}
	}

	public static class Program
	{
		private static readonly ushort[] registers = new ushort[65536];
		private static int address = 1;

		public static int Main(string[] args)
		{
			foreach (string arg in args)
				foreach (string line in File.Exists(arg) ? File.ReadAllLines(arg) : new[] { arg })
					if (line.Trim().Length > 0 && !line.TrimStart().StartsWith("#"))
						Set(line);
			string path;
			int master = Pty.Open(out path);
			Console.WriteLine(path);
			Console.Out.Flush();
			List<byte> received = new List<byte>();
			while (true)
			{
				// A silent gap ends any partial frame, as on a real line.
				byte[] chunk = Pty.Read(master, 50);
				if (chunk == null)
				{
					received.Clear();
					continue;
				}
				received.AddRange(chunk);
				int length;
				while (received.Count >= (length = received.Count >= 7 && received[1] == 16 ? 9 + received[6] : 8))
				{
					byte[] reply = Answer(received.GetRange(0, length));
					received.RemoveRange(0, length);
					if (reply != null)
						Pty.Write(master, reply);
				}
			}
		}

		private static void Set(string entry)
		{
			string[] parts = entry.Split('=');
			if (parts.Length != 2)
				throw new ArgumentException("expected REGISTER=VALUE or address=N: " + entry);
			int value = int.Parse(parts[1].Trim());
			if (parts[0].Trim() == "address")
				address = value;
			else
				registers[int.Parse(parts[0].Trim())] = (ushort)value;
		}

		private static byte[] Answer(List<byte> frame)
		{
			int n = frame.Count;
			if (Pty.Crc(frame, n - 2) != (frame[n - 2] | frame[n - 1] << 8) || frame[0] != address)
				return null;
			int function = frame[1];
			int first = frame[2] << 8 | frame[3];
			int word = frame[4] << 8 | frame[5];
			List<byte> reply = new List<byte> { frame[0], frame[1] };
			switch (function)
			{
			case 3:
				if (word < 1 || word > 125 || first + word > registers.Length)
					return Pty.WithCrc(new[] { frame[0], (byte)(function | 0x80), (byte)2 });
				reply.Add((byte)(2 * word));
				for (int i = 0; i < word; i++)
				{
					reply.Add((byte)(registers[first + i] >> 8));
					reply.Add((byte)registers[first + i]);
				}
				break;
			case 6:
				Store(first, word);
				reply = frame.GetRange(0, 6);
				break;
			case 16:
				for (int i = 0; i < word && first + i < registers.Length; i++)
					Store(first + i, frame[7 + 2 * i] << 8 | frame[8 + 2 * i]);
				reply = frame.GetRange(0, 6);
				break;
			default:
				return Pty.WithCrc(new[] { frame[0], (byte)(function | 0x80), (byte)1 });
			}
			return Pty.WithCrc(reply);
		}

		private static void Store(int register, int value)
		{
			// Programmer status 630: 0, 1 idle; 2 run; 3 hold. A run from idle starts the program
			// selected in 631 from its initial set point (program n starts at 1000 + (n - 1) x 100).
			if (register == 630 && value == 2 && registers[630] <= 1)
			{
				registers[632] = 1;
				registers[633] = registers[(1000 + (registers[631] - 1) * 100) & 0xFFFF];
			}
			else if (register == 630 && value <= 1)
			{
				registers[632] = 0;
			}
			registers[register] = (ushort)value;
		}
	}
}
