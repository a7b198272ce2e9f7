// Stand-in for the MQTT client library that 001 names (namespace M2Mqtt), which no registry
// serves here: an MqttClient with only the members that 001 calls (its constructor, Connect,
// Publish), speaking MQTT 3.1.1 over TCP to a broker on port 1883 (Debian's mosquitto).
using System;
using System.IO;
using System.Net.Sockets;
using System.Text;
using M2Mqtt.Messages;

namespace M2Mqtt
{
    public class MqttClient
    {
        private readonly string brokerHostName;
        private readonly object sync = new object();
        private TcpClient tcp;
        private NetworkStream stream;
        private ushort nextMessageId = 1;

        public MqttClient(string brokerHostName)
        {
            this.brokerHostName = brokerHostName;
        }

        /// <summary>
        /// Opens the session (clean session, no keep-alive) and returns the broker's CONNACK code
        /// (0 = accepted).
        /// </summary>
        public byte Connect(string clientId)
        {
            tcp = new TcpClient(brokerHostName, 1883);
            stream = tcp.GetStream();
            MemoryStream body = new MemoryStream();
            MqttPacket.WriteString(body, "MQTT");
            body.WriteByte(4);      // protocol level 3.1.1
            body.WriteByte(0x02);   // clean session
            body.WriteByte(0);      // keep-alive 0: off
            body.WriteByte(0);
            MqttPacket.WriteString(body, clientId);
            MqttPacket.Write(stream, 0x10, body.ToArray());
            byte[] ack = MqttPacket.Expect(stream, 0x20);
            return ack[1];
        }

        /// <summary>
        /// Publishes message on topic with QoS 0, 1 (PUBACK) or 2 (PUBREC, PUBREL, PUBCOMP) and
        /// returns the message id (0 for QoS 0).
        /// </summary>
        public ushort Publish(string topic, byte[] message, byte qosLevel, bool retain)
        {
            lock (sync)
            {
                ushort id = 0;
                MemoryStream body = new MemoryStream();
                MqttPacket.WriteString(body, topic);
                if (qosLevel > 0)
                {
                    id = nextMessageId++;
                    if (nextMessageId == 0) nextMessageId = 1;
                    body.WriteByte((byte)(id >> 8));
                    body.WriteByte((byte)id);
                }
                body.Write(message, 0, message.Length);
                MqttPacket.Write(stream, (byte)(0x30 | (qosLevel << 1) | (retain ? 1 : 0)), body.ToArray());

                byte[] idBytes = { (byte)(id >> 8), (byte)id };
                if (qosLevel == 1)
                    MqttPacket.Expect(stream, 0x40);
                else if (qosLevel == 2)
                {
                    MqttPacket.Expect(stream, 0x50);
                    MqttPacket.Write(stream, 0x62, idBytes);
                    MqttPacket.Expect(stream, 0x70);
                }
                return id;
            }
        }
    }
}

namespace M2Mqtt.Messages
{
    /// <summary>MQTT control packets: fixed header, remaining length, body.</summary>
    internal static class MqttPacket
    {
        public static void WriteString(Stream s, string text)
        {
            byte[] b = Encoding.UTF8.GetBytes(text);
            s.WriteByte((byte)(b.Length >> 8));
            s.WriteByte((byte)b.Length);
            s.Write(b, 0, b.Length);
        }

        public static void Write(Stream s, byte header, byte[] body)
        {
            MemoryStream packet = new MemoryStream();
            packet.WriteByte(header);
            int length = body.Length;
            do
            {
                byte digit = (byte)(length % 128);
                length /= 128;
                packet.WriteByte(length > 0 ? (byte)(digit | 0x80) : digit);
            } while (length > 0);
            packet.Write(body, 0, body.Length);
            packet.WriteTo(s);
            s.Flush();
        }

        /// <summary>Reads one packet and returns its body; throws unless its type is type.</summary>
        public static byte[] Expect(Stream s, byte type)
        {
            int header = s.ReadByte();
            int length = 0, shift = 0, digit;
            do
            {
                digit = s.ReadByte();
                if (digit < 0) throw new IOException("Connection closed by the broker");
                length |= (digit & 0x7F) << shift;
                shift += 7;
            } while ((digit & 0x80) != 0);
            byte[] body = new byte[length];
            for (int read = 0; read < length; )
            {
                int n = s.Read(body, read, length - read);
                if (n <= 0) throw new IOException("Connection closed by the broker");
                read += n;
            }
            if ((header & 0xF0) != type)
                throw new IOException("Unexpected MQTT packet 0x" + header.ToString("X2"));
            return body;
        }
    }
}
