/*
 * Tests SerialConnection over a null modem: socat joins two pseudo-terminals and one connection is
 * opened on each end, shared by every test. Tests that change WaitMethod or ReadTimeOut set them
 * back for the tests after them.
 */
using System;
using System.ComponentModel;
using System.Diagnostics;
using System.IO;
using System.Text;
using System.Threading;
using NUnit.Framework;
using Solrimex.Communications;

/// <summary>
/// A SerialConnection on each end of a socat pseudo-terminal pair; every one is created behind
/// the trial notice, answered by User.
/// </summary>
public class SerialConnectionTests
{
	private string folder;
	private Process socat;
	private SerialConnection near, far;

	[OneTimeSetUp]
	public void StartNullModem()
	{
		// User must run first: creating a SerialConnection can show the modal trial notice, which
		// waits for a button to be clicked.
		User.Start();
		folder = Path.Combine(Path.GetTempPath(), "serial-" + Guid.NewGuid().ToString("N"));
		Directory.CreateDirectory(folder);
		socat = Process.Start("socat", "pty,raw,echo=0,link=" + folder + "/A pty,raw,echo=0,link=" + folder + "/B");
		// socat makes the links in the background, so this waits up to 50 × 100 ms = 5 s for link
		// B.
		for (int i = 0; i < 50 && !File.Exists(folder + "/B"); i++)
			Thread.Sleep(100);
		near = Open(folder + "/A");
		far = Open(folder + "/B");
	}

	[OneTimeTearDown]
	public void StopNullModem()
	{
		near.Dispose();
		far.Dispose();
		socat.Kill();
		Directory.Delete(folder, true);
	}

	private static SerialConnection Open(string port)
	{
		SerialConnection connection = new SerialConnection();
		connection.Options = SerialOptions.FromString(port + "@9600-none-8-1/dtr/rts");
		connection.Open();
		return connection;
	}

	[Test]
	public void WritesAndReadsBytes()
	{
		byte[] sent = { 1, 2, 250, 10, 13 };
		Assert.AreEqual(sent.Length, near.Write(sent, 0, sent.Length));
		byte[] got = new byte[16];
		int count = 0;
		// Read returns 0 once ReadTimeOut passes with nothing, which ends the loop; otherwise
		// chunks add up until all 5 bytes are in.
		while (count < sent.Length && far.Read(got, count, got.Length - count) is int n && n > 0)
			count += n;
		CollectionAssert.AreEqual(sent, new ArraySegment<byte>(got, 0, count));
	}

	[Test]
	public void RaisesDataAvailableWithAvailableAndPeek()
	{
		int available = 0, peeked = 0;
		ManualResetEvent raised = new ManualResetEvent(false);
		// The handler runs on far's watcher thread; the 50 ms pause lets all three bytes arrive,
		// and Flush(true) drops them and the peeked byte so no further event follows.
		EventHandler handler = delegate
		{
			Thread.Sleep(50);
			available = far.Available;
			peeked = far.Peek();
			far.Flush(true);
			raised.Set();
		};
		far.DataAvailable += handler;
		near.Write("xyz");
		bool seen = raised.WaitOne(5000);
		far.DataAvailable -= handler;
		Assert.IsTrue(seen);
		Assert.AreEqual(3, available);
		Assert.AreEqual('x', peeked);
	}

	[Test]
	public void ClosedAndOpenedAgainRaisesDataAvailableOncePerInput()
	{
		// Event polls 200 ms at a time; Open(true) starts a new watcher and empties both buffers.
		far.WaitMethod = WaitMethod.Event;
		far.Close();
		far.Open(true);
		int raised = 0;
		EventHandler handler = delegate
		{
			Interlocked.Increment(ref raised);
			Thread.Sleep(100);
			// Reading the input inside the handler leaves nothing for the next poll, so "ping"
			// raises exactly one event.
			far.Read(new byte[16], 0, 16);
		};
		far.DataAvailable += handler;
		near.Write("ping");
		Thread.Sleep(1000);
		far.DataAvailable -= handler;
		far.WaitMethod = WaitMethod.Epsilon;
		Assert.AreEqual(1, raised);
	}

	[Test]
	public void ReadsLinesAndUntilAMatch()
	{
		near.Write("first\r\nsecond\nATZ OK tail ERROR");
		Thread.Sleep(200);
		Assert.AreEqual("first", far.ReadLine());
		Assert.AreEqual("second", far.ReadLine());
		bool found = false;
		// ReadUntil returns text through the match and sets found; the next call's index 1 means
		// "ERROR", the second pattern, ended its text.
		Assert.AreEqual("ATZ OK", far.ReadUntil(100, "OK", ref found));
		Assert.IsTrue(found);
		int index = 0;
		Assert.AreEqual(" tail ERROR", far.ReadUntil(100, new[] { "OK", "ERROR" }, ref index));
		Assert.AreEqual(1, index);
		// With ReadTimeOut 0 and no input left, ReadLine gives an empty string at once.
		far.ReadTimeOut = 0;
		Assert.AreEqual("", far.ReadLine());
		far.ReadTimeOut = 1000;
	}

	[Test]
	public void TrialNoticeLetsTheUserGoOnOrRefuse()
	{
		int before = User.NoticesSeen;
		using (new SerialConnection())
			Assert.AreEqual(before + 1, User.NoticesSeen);
		// Answering "Buy" makes the constructor throw LicenseException; finally puts back
		// "Continue" so later connections can be made.
		User.Answer = "Buy";
		try
		{
			Assert.Throws<LicenseException>(() => new SerialConnection());
		}
		finally
		{
			User.Answer = "Continue";
		}
	}
}
