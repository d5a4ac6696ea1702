using System;
using System.ComponentModel;
using System.IO;
using System.Runtime.InteropServices;
using System.Threading;

namespace Solrimex.Communications
{
	/// <summary>
	/// A serial port connection. It opens the port named in Options as a path, so real ports and
	/// pseudo-terminals both work, through the serial functions of Mono's native helper.
	/// </summary>
	[LicenseProvider(typeof(RegistryLicenseProvider))]
	public class SerialConnection : Connection
	{
		[DllImport("MonoPosixHelper", SetLastError = true)]
		static extern int open_serial(string portName);
		[DllImport("MonoPosixHelper")]
		static extern int close_serial(int fd);
		[DllImport("MonoPosixHelper", SetLastError = true)]
		static extern int read_serial(int fd, byte[] buffer, int offset, int count);
		[DllImport("MonoPosixHelper", SetLastError = true)]
		static extern int write_serial(int fd, byte[] buffer, int offset, int count, int timeout);
		[DllImport("MonoPosixHelper")]
		static extern bool poll_serial(int fd, out int error, int timeout);
		[DllImport("MonoPosixHelper")]
		static extern int get_bytes_in_buffer(int fd, bool input);
		[DllImport("MonoPosixHelper")]
		static extern int discard_buffer(int fd, bool inputBuffer);
		[DllImport("MonoPosixHelper")]
		static extern bool set_attributes(int fd, int baudRate, Parity parity, int dataBits, int stopBits, int handshake);
		[DllImport("MonoPosixHelper")]
		static extern int set_signal(int fd, int signal, bool value);

		private const int SignalDtr = 8, SignalRts = 16;

		private volatile int fd = -1;
		private int peeked = -1;
		private SerialOptions options = SerialOptions.FromString("COM1@115200-none-8-1/dtr/rts/cts-rts");
		private int readTimeOut = 1000, writeTimeOut = 1000;
		// The one watcher of the current open; Close takes it under the lock that each call of
		// DataAvailable holds, so no handler runs once Close has begun.
		private Thread watcher;
		private readonly object watching = new object();

		/// <summary>
		/// Raised from a background thread while the port is open, whenever input is waiting.
		/// </summary>
		public event EventHandler DataAvailable;

		public SerialConnection()
		{
			// During a trial the provider grants no licence object; it throws when it refuses.
			License license;
			LicenseManager.IsValid(typeof(SerialConnection), this, out license);
			if (license != null)
				license.Dispose();
		}

		[Category("Behavior")]
		public SerialOptions Options
		{
			get { return options; }
			set { options = value; }
		}

		public override IntPtr Handle { get { return new IntPtr(fd); } }

		public override bool IsOpen { get { return fd >= 0; } }

		public override int ReadTimeOut
		{
			get { return readTimeOut; }
			set { readTimeOut = value; }
		}

		public override int WriteTimeOut
		{
			get { return writeTimeOut; }
			set { writeTimeOut = value; }
		}

		public override void Open()
		{
			if (IsOpen)
				throw new InvalidOperationException("The port is already open.");
			options.CheckValid();
			int handle = open_serial(options.PortName);
			if (handle < 0)
				throw new IOException("Cannot open " + options.PortName + " (error " + Marshal.GetLastWin32Error() + ").");
			int handshake = (options.FlowControlXonXoff ? 1 : 0) | (options.FlowControlCtsRts ? 2 : 0);
			int stopBits = options.StopBits == CommStopBits.Two ? 2 : options.StopBits == CommStopBits.OnePointFive ? 3 : 1;
			if (!set_attributes(handle, options.BaudRate, options.Parity, options.DataBits, stopBits, handshake))
			{
				close_serial(handle);
				throw new IOException("Cannot set the options " + options + ".");
			}
			// A pseudo-terminal has no modem lines, so a refused signal is not an error.
			set_signal(handle, SignalDtr, options.EnableDtr);
			set_signal(handle, SignalRts, options.EnableRts);
			peeked = -1;
			fd = handle;
			watcher = new Thread(Watch);
			watcher.IsBackground = true;
			watcher.Start(handle);
		}

		/// <summary>
		/// Opens the port and, when discardBuffers is set, drops what was left waiting in it.
		/// </summary>
		public void Open(bool discardBuffers)
		{
			Open();
			if (discardBuffers)
				Flush(true);
		}

		public override void Close()
		{
			Thread stopped;
			lock (watching)
			{
				int handle = fd;
				fd = -1;
				stopped = watcher;
				watcher = null;
				if (handle >= 0)
					close_serial(handle);
			}
			if (stopped != null && stopped != Thread.CurrentThread)
				stopped.Join();
		}

		public override int Available
		{
			get
			{
				if (!IsOpen)
					return 0;
				return Math.Max(0, get_bytes_in_buffer(fd, true)) + (peeked >= 0 ? 1 : 0);
			}
		}

		/// <summary>
		/// Waits up to ReadTimeOut milliseconds for the first byte, then reads what is there, up to
		/// count bytes. Returns 0 when nothing came.
		/// </summary>
		public override int Read(byte[] buffer, int offset, int count)
		{
			CheckOpen();
			int got = 0;
			if (peeked >= 0 && count > 0)
			{
				buffer[offset] = (byte)peeked;
				peeked = -1;
				got = 1;
			}
			int error;
			if (got < count && poll_serial(fd, out error, got > 0 ? 0 : readTimeOut))
				got += Math.Max(0, read_serial(fd, buffer, offset + got, count - got));
			return got;
		}

		public override int Peek()
		{
			if (peeked < 0)
			{
				byte[] one = new byte[1];
				if (Read(one, 0, 1) == 1)
					peeked = one[0];
			}
			return peeked;
		}

		public override int Write(byte[] buffer, int offset, int count)
		{
			CheckOpen();
			if (write_serial(fd, buffer, offset, count, writeTimeOut) < 0)
				throw new IOException("Cannot write to " + options.PortName + " (error " + Marshal.GetLastWin32Error() + ").");
			return count;
		}

		/// <summary>
		/// Writes go out before Write returns, so only discarding has work to do.
		/// </summary>
		public override void Flush(bool discard)
		{
			CheckOpen();
			if (discard)
			{
				discard_buffer(fd, true);
				discard_buffer(fd, false);
				peeked = -1;
			}
		}

		protected override void Dispose(bool disposing)
		{
			Close();
			base.Dispose(disposing);
		}

		private void CheckOpen()
		{
			if (!IsOpen)
				throw new InvalidOperationException("The port is not open.");
		}

		private void Watch(object state)
		{
			int handle = (int)state;
			// A quick Close and Open can give the same handle back, so the watcher looks for itself.
			while (watcher == Thread.CurrentThread)
			{
				int error;
				bool ready = poll_serial(handle, out error, WaitMethod == WaitMethod.Epsilon ? 1 : 200);
				EventHandler handler = DataAvailable;
				lock (watching)
				{
					if (ready && watcher == Thread.CurrentThread && handler != null && Available > 0)
						handler(this, EventArgs.Empty);
					else if (ready || error != 0)
						Thread.Sleep(10);
				}
			}
		}
	}
}
