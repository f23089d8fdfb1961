/*
 * Each test gets a new instance, so the constructor's order is needed for every test: the ECU link
 * opens, the device gets its one channel, a loopback listener is bound and the client connected,
 * and only then are the static Asap3Shared settings set and its data cleared. Exchange encodes a
 * telegram with Word, Text and Float, passes it through the socket pair into ParseCommand, and
 * returns the reply read back on the client. WordAt and FloatAt pick reply fields out by byte
 * offset. Asap3Shared holds the socket and selection state statically; xUnit runs the tests of one
 * class one after another.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Text;
using Asap3ClassLibrary;
using TalvaLor;
using Xunit;

/// <summary>
/// The ASAP3 telegram server (Asap3ClassLibrary) as ECTASAP3.exe runs it: a client on a TCP socket
/// of this machine sends telegrams, Asap3Shared.ParseCommand answers them from a device whose
/// channel lives in the ECU stand-in's memory. One test a job, then the error paths.
/// </summary>
public class Asap3Tests : IDisposable
{
    /// <summary>
    /// The ECU-side device name used both for the Asap3Device and for direct reads and writes of
    /// the channel's memory.
    /// </summary>
    const string Dev = SyneBex.VirtualDeviceName_InterfacciaParallela;
    const ulong Address = 0x3400;
    readonly SyneBex ecu = new SyneBex("127.0.0.1", false);
    readonly Asap3Device device;
    /// <summary>
    /// Port 0 lets the system choose a free port, read back when the client connects.
    /// </summary>
    readonly TcpListener listener = new TcpListener(IPAddress.Loopback, 0);
    readonly Socket client = new Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp);
    List<string> log = new List<string>();

    public Asap3Tests()
    {
        // The ECU link must be up before the device is built on it.
        Assert.True(ecu.SCO_InitComunicazione("Asap3Tests"));
        device = new Asap3Device("", Dev, ecu);
        // As 013's LoadChannels defines a channel: 2 bytes unsigned, value = raw * 0.5 - 10.
        device.channelsDictionary.Add("RPM", new Asap3Channel("RPM", "rpm", Address, 2, 2, false, false, 0.5, -10, 0, 1, -10, 32757.5f, 0.5f, "0.0"));
        // The value 32757.5 passed to the channel is 65535 * 0.5 - 10, the top of its 2-byte
        // range.
        listener.Start();
        client.Connect(IPAddress.Loopback, ((IPEndPoint)listener.LocalEndpoint).Port);
        // The accepted socket is the server end; ParseCommand sends its replies through this
        // static field.
        Asap3Shared.TCPclient = listener.AcceptSocket();
        Asap3Shared.ASAP3CommunicationMode = Asap3Shared.transport.TCPIP;
        Asap3Shared.SetServerName("ECT", "1.0");
        // Clears state left by an earlier test, such as a selected emulator or registered
        // acquisition values.
        Asap3Shared.ClearAllData();
    }

    public void Dispose()
    {
        // Closes both socket ends and the listener, then the ECU server, so the next instance can
        // open its own.
        client.Close();
        Asap3Shared.TCPclient.Close();
        listener.Stop();
        ecu.SCO_ChiudiServerComunicazione();
    }

    /// <summary>
    /// A big-endian 16-bit word, the byte order of every telegram field.
    /// </summary>
    static byte[] Word(int w) => new[] { (byte)(w >> 8), (byte)w };
    /// <summary>
    /// A length word, then the text padded to an even byte count with a space. The length word
    /// keeps the unpadded count: "RPM" encodes as 0, 3, 'R', 'P', 'M', ' '.
    /// </summary>
    static byte[] Text(string s) => Word(s.Length).Concat(Encoding.UTF8.GetBytes(s.Length % 2 == 1 ? s + " " : s)).ToArray();
    /// <summary>
    /// BitConverter's bytes reversed so the most significant byte is sent first on a little-endian
    /// host.
    /// </summary>
    static byte[] Float(float f) => Enumerable.Reverse(BitConverter.GetBytes(f)).ToArray();
    /// <summary>
    /// Read as signed 16 bits. Codes above 32767 are cast back to ushort by the callers, so 0xFFFF
    /// compares as 65535, not -1.
    /// </summary>
    static int WordAt(byte[] b, int i) => (short)((b[i] << 8) | b[i + 1]);
    static float FloatAt(byte[] b, int i) => BitConverter.ToSingle(b.Skip(i).Take(4).Reverse().ToArray(), 0);

    /// <summary>Sends one telegram from the client; the server parses it; the client reads the reply.</summary>
    byte[] Exchange(int command, bool writeAllowed, params byte[][] fields)
    {
        // The command word followed by the fields.
        var body = Word(command).Concat(fields.SelectMany(f => f)).ToArray();
        // The leading length counts the whole telegram: the body plus the length word and the
        // trailing zero word. A command with no fields gives a 6-byte telegram.
        var telegram = Word(body.Length + 4).Concat(body).Concat(Word(0)).ToArray();
        client.Send(telegram);
        // Receive may return fewer bytes than asked, so the loop reads until the whole telegram
        // has arrived.
        var data = new byte[telegram.Length];
        int got = 0;
        while (got < data.Length) got += Asap3Shared.TCPclient.Receive(data, got, data.Length - got, SocketFlags.None);
        short asapcommand = 0;
        // Parses on the server side and writes the reply to the client. writeAllowed decides
        // whether writing commands are carried out (see the refused SET_PARAMETER below).
        Asap3Shared.ParseCommand(ecu, device, data, ref asapcommand, ref log, writeAllowed, false);
        Assert.Equal(command, asapcommand);
        var reply = new byte[65536];
        // A missing reply fails the test after two seconds instead of blocking.
        client.ReceiveTimeout = 2000;
        int n = client.Receive(reply);
        // The reply's first word is its own length, and the second echoes the command.
        Assert.Equal(n, WordAt(reply, 0));
        Assert.Equal(command, WordAt(reply, 2));
        return reply.Take(n).ToArray();
    }

    int SelectEmulator()
    {
        // Sends a description file name, a binary file name and a zero word. The reply carries
        // status 0 at offset 4 and the emulator's number at offset 6.
        var reply = Exchange(Asap3Shared.SELECT_DESCRIPTION_FILE_AND_BINARY_FILE_COMMAND, true, Text("ENGINE.A2L"), Text("ENGINE.HEX"), Word(0));
        Assert.Equal(0, WordAt(reply, 4));
        return WordAt(reply, 6);
    }

    [Fact]
    public void InitIdentifyAndSelectOpenAnEmulator()
    {
        Assert.Equal(new byte[] { 0, 8, 0, 2, 0, 0, 0, 10 }, Exchange(Asap3Shared.INIT_COMMAND, true));
        // The reply's server text reads "ECT 1.0 ": the name and version joined by a space, padded
        // to 8 bytes.
        var identify = Exchange(Asap3Shared.IDENTIFY_COMAMND, true, Word(0), Text("AUSY"));
        Assert.Equal(512, WordAt(identify, 6));
        Assert.Equal("ECT 1.0 ", Encoding.UTF8.GetString(identify, 10, WordAt(identify, 8)));
        Assert.Equal("AUSY", Asap3Shared.AusyName);
        // Selecting a second time returns the same number, 1, without opening another emulator.
        Assert.Equal(1, SelectEmulator());
        Assert.Equal(1, SelectEmulator());
    }

    [Fact]
    public void OnlineValueIsReadFromTheEcu()
    {
        int lun = SelectEmulator();
        // Raw 300 in the device's byte order reads as 300 * 0.5 - 10 = 140 physical.
        ecu.WriteCAN_numero_versioni(Dev, Address, 300, 2, ecu.DevIDVAR[Dev].LSBMSB);
        // Registers RPM for acquisition on the selected emulator, which the next command reads.
        Exchange(Asap3Shared.PARAMETER_FOR_VALUE_ACQUISITION_COMMAND, true, Word(lun), Word(0), Word(1), Text("RPM"));
        var reply = Exchange(Asap3Shared.GET_ONLINE_VALUE_COMMAND, true);
        // One value is returned, as a float at offset 8.
        Assert.Equal(1, WordAt(reply, 6));
        Assert.Equal(140f, FloatAt(reply, 8));
    }

    [Fact]
    public void SetParameterWritesTheEcuAndGetParameterReadsItBack()
    {
        int lun = SelectEmulator();
        // Physical 50 is written as raw (50 + 10) / 0.5 = 120.
        var ack = Exchange(Asap3Shared.SET_PARAMETER_COMMAND, true, Word(lun), Text("RPM"), Float(50f));
        Assert.Equal(0, WordAt(ack, 4));
        byte[] raw = null;
        // Reads the two bytes back straight from the ECU, not through ASAP3.
        Assert.Equal(2, ecu.SCO_ReadCAN_ArrayBytes_Versioni(true, Dev, Address, ref raw, 2));
        bool ok = false;
        Assert.Equal(120UL, ecu.GeneralReadDataFromBuffer(raw, 2, ecu.DevIDVAR[Dev].LSBMSB, ref ok));
        var reply = Exchange(Asap3Shared.GET_PARAMETER_COMMAND, true, Word(lun), Text("RPM"));
        // The reply gives the channel's -10, 32757.5 and 0.5 from its constructor, then the
        // current value, 50.
        Assert.Equal(new[] { -10f, 32757.5f, 0.5f, 50f }, new[] { FloatAt(reply, 6), FloatAt(reply, 10), FloatAt(reply, 14), FloatAt(reply, 18) });
    }

    [Fact]
    public void ErrorsAnswerWithTheirCodeAndText()
    {
        // 77 is not a known command; the error code sits at offset 4.
        Assert.Equal(22102, (ushort)WordAt(Exchange(77, true), 4));
        // Before any SELECT_DESCRIPTION_FILE there is no emulator.
        Assert.Equal(5, WordAt(Exchange(Asap3Shared.PARAMETER_FOR_VALUE_ACQUISITION_COMMAND, true, Word(1), Word(0), Word(0)), 6));
        int lun = SelectEmulator();
        var missing = Exchange(Asap3Shared.GET_PARAMETER_COMMAND, true, Word(lun), Text("NOSUCH"));
        // An error reply has 0xFFFF at offset 4, the code at 6, and a text whose length is at 8
        // and bytes start at 10.
        Assert.Equal(0xFFFF, (ushort)WordAt(missing, 4));
        Assert.Equal(10, WordAt(missing, 6));
        Assert.Equal("Value name not found", Encoding.UTF8.GetString(missing, 10, WordAt(missing, 8)));
        // Look-up tables: a name the device has not, and a map index no SELECT_LOOK_UP_TABLE gave.
        Assert.Equal(10, WordAt(Exchange(Asap3Shared.SELECT_LOOK_UP_TABLE, true, Word(lun), Text("NOMAP")), 6));
        // Map index 1 was never returned by a SELECT_LOOK_UP_TABLE in this test, giving code 6.
        Assert.Equal(6, WordAt(Exchange(Asap3Shared.GET_LOOK_UP_TABLE, true, Word(1)), 6));
        // Writing needs the caller's authorization.
        var refused = Exchange(Asap3Shared.SET_PARAMETER_COMMAND, false, Word(lun), Text("RPM"), Float(50f));
        // With writeAllowed false the write is answered with code 10001.
        Assert.Equal(10001, WordAt(refused, 6));
    }
}
