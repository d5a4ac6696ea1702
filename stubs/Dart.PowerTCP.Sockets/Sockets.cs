// Stand-in for Dart PowerTCP Sockets, a commercial library that no registry serves. Written from
// the gateway's calls alone (002_TCPSerial/src/modSockets.vb): real TCP over System.Net.Sockets,
// with only the members the gateway uses.
using System;
using System.ComponentModel;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading;

namespace Dart.PowerTCP.Sockets
{
	/// <summary>
	/// Bytes that were received or sent; Count of them are in Buffer.
	/// </summary>
	public class Segment
	{
		public Segment(byte[] buffer, int count)
		{
			Buffer = buffer;
			Count = count;
		}

		public byte[] Buffer { get; private set; }
		public int Count { get; private set; }
	}

	public class SegmentEventArgs : EventArgs
	{
		public SegmentEventArgs(Segment segment, Exception exception)
		{
			Segment = segment;
			Exception = exception;
		}

		public Segment Segment { get; private set; }
		public Exception Exception { get; private set; }
	}

	public class ConnectionEventArgs : EventArgs
	{
		public ConnectionEventArgs(Tcp tcp)
		{
			Tcp = tcp;
		}

		public Tcp Tcp { get; private set; }
	}

	public delegate void SegmentEventHandler(object sender, SegmentEventArgs e);
	public delegate void ConnectionEventHandler(object sender, ConnectionEventArgs e);

	/// <summary>
	/// One TCP connection, made with Connect or accepted by a Server. With AutoReceive on, what
	/// arrives is raised through EndReceive; a remote close arrives as a segment of 0 bytes.
	/// Events go, in order, through the synchronization context of the thread that created the
	/// connection or started its server (a form's thread), else straight from the socket's thread;
	/// only a Close made on that thread tells ConnectedChanged before it returns.
	/// </summary>
	public class Tcp : Component
	{
		// Latin-1 keeps each byte as the one character of the same code, both ways.
		private static readonly Encoding Bytes = Encoding.GetEncoding(28591);
		private readonly object sync = new object();
		private Socket socket;
		private IPEndPoint remoteEndPoint;
		private bool autoReceive;
		private readonly SynchronizationContext context;

		public event SegmentEventHandler EndReceive;
		public event SegmentEventHandler EndSend;
		public event SegmentEventHandler Trace;
		public event EventHandler ConnectedChanged;

		public Tcp()
		{
			ConnectTimeout = 30000;
			context = SynchronizationContext.Current;
		}

		internal Tcp(Socket accepted, SynchronizationContext serverContext) : this()
		{
			context = serverContext;
			socket = accepted;
			remoteEndPoint = (IPEndPoint)accepted.RemoteEndPoint;
		}

		/// <summary>
		/// Milliseconds Connect waits before it gives up.
		/// </summary>
		public int ConnectTimeout { get; set; }

		public bool Connected { get { return socket != null; } }

		public IPEndPoint RemoteEndPoint { get { return remoteEndPoint; } }

		public bool AutoReceive
		{
			get { return autoReceive; }
			set
			{
				bool start = value && !autoReceive;
				autoReceive = value;
				Socket current = socket;
				if (start && current != null)
					StartReceiving(current);
			}
		}

		public void Connect(string host, int port)
		{
			Close();
			Socket attempt = new Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp);
			try
			{
				IAsyncResult result = attempt.BeginConnect(host, port, null, null);
				if (!result.AsyncWaitHandle.WaitOne(ConnectTimeout))
					throw new SocketException((int)SocketError.TimedOut);
				attempt.EndConnect(result);
			}
			catch (Exception e)
			{
				attempt.Close();
				OnTrace(e);
				throw;
			}
			remoteEndPoint = (IPEndPoint)attempt.RemoteEndPoint;
			socket = attempt;
			if (autoReceive)
				StartReceiving(attempt);
			OnConnectedChanged();
		}

		public void Send(string text)
		{
			byte[] buffer = Bytes.GetBytes(text);
			try
			{
				CurrentSocket().Send(buffer);
			}
			catch (Exception e)
			{
				OnTrace(e);
				throw;
			}
		}

		/// <summary>
		/// Sends in the background; EndSend tells how it ended.
		/// </summary>
		public void BeginSend(byte[] buffer)
		{
			CurrentSocket().BeginSend(buffer, 0, buffer.Length, SocketFlags.None, delegate (IAsyncResult result)
			{
				Exception error = null;
				try
				{
					((Socket)result.AsyncState).EndSend(result);
				}
				catch (Exception e)
				{
					error = e;
					OnTrace(e);
				}
				Raise(() => EndSend, new SegmentEventArgs(new Segment(buffer, buffer.Length), error));
			}, socket);
		}

		public void Close()
		{
			Socket closing;
			lock (sync)
			{
				closing = socket;
				socket = null;
			}
			if (closing == null)
				return;
			closing.Close();
			OnConnectedChanged(true);
		}

		protected override void Dispose(bool disposing)
		{
			Close();
			base.Dispose(disposing);
		}

		private Socket CurrentSocket()
		{
			Socket current = socket;
			if (current == null)
				throw new InvalidOperationException("Not connected.");
			return current;
		}

		private void StartReceiving(Socket current)
		{
			Thread receiver = new Thread(delegate ()
			{
				int count;
				do
				{
					byte[] buffer = new byte[4096];
					Exception error = null;
					try
					{
						count = current.Receive(buffer);
					}
					catch (Exception e)
					{
						count = 0;
						error = e;
					}
					// A socket closed here has already said so through ConnectedChanged.
					if (socket != current)
						return;
					if (error != null)
						OnTrace(error);
					Raise(() => EndReceive, new SegmentEventArgs(new Segment(buffer, count), error));
				} while (count > 0);
			});
			receiver.IsBackground = true;
			receiver.Start();
		}

		private void OnConnectedChanged(bool closedHere = false)
		{
			Action tell = delegate
			{
				EventHandler handler = ConnectedChanged;
				if (handler != null)
					handler(this, EventArgs.Empty);
			};
			if (closedHere && SynchronizationContext.Current == context)
				tell();
			else
				Post(context, tell);
		}

		private void OnTrace(Exception e)
		{
			Raise(() => Trace, new SegmentEventArgs(null, e));
		}

		private void Raise(Func<SegmentEventHandler> handlerOf, SegmentEventArgs e)
		{
			Post(context, delegate
			{
				SegmentEventHandler handler = handlerOf();
				if (handler != null)
					handler(this, e);
			});
		}

		/// <summary>
		/// Runs the action through the context, or at once without one. Once the context's thread
		/// is gone, nothing is left to tell.
		/// </summary>
		internal static void Post(SynchronizationContext target, Action action)
		{
			if (target == null)
			{
				action();
				return;
			}
			try
			{
				target.Post(delegate { action(); }, null);
			}
			catch (Exception)
			{
			}
		}
	}

	/// <summary>
	/// Accepts TCP connections on a port and raises Connection for each one, through the
	/// synchronization context of the thread that called Listen.
	/// </summary>
	public class Server : Component
	{
		private TcpListener listener;

		public event ConnectionEventHandler Connection;

		/// <summary>
		/// Listens on every local address.
		/// </summary>
		public void Listen(int port)
		{
			Listen(IPAddress.Any, port);
		}

		public void Listen(string address, int port)
		{
			Listen(IPAddress.Parse(address), port);
		}

		/// <summary>
		/// Stops listening; connections already accepted stay open.
		/// </summary>
		public void Abort()
		{
			TcpListener stopping = listener;
			listener = null;
			if (stopping != null)
				stopping.Stop();
		}

		protected override void Dispose(bool disposing)
		{
			Abort();
			base.Dispose(disposing);
		}

		private void Listen(IPAddress address, int port)
		{
			Abort();
			// An invalid port throws ArgumentOutOfRangeException here.
			TcpListener started = new TcpListener(new IPEndPoint(address, port));
			started.Start();
			listener = started;
			SynchronizationContext context = SynchronizationContext.Current;
			Thread acceptor = new Thread(delegate ()
			{
				while (listener == started)
				{
					Socket accepted;
					try
					{
						accepted = started.AcceptSocket();
					}
					catch (Exception)
					{
						return;
					}
					Tcp.Post(context, delegate
					{
						ConnectionEventHandler handler = Connection;
						if (handler != null)
							handler(this, new ConnectionEventArgs(new Tcp(accepted, context)));
					});
				}
			});
			acceptor.IsBackground = true;
			acceptor.Start();
		}
	}
}
