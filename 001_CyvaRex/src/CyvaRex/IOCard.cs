using System;
using System.IO.Ports;

namespace CyvaRex
{
    /// <summary>
    /// The IO card behind ViewImageForm's `mb`: a Modbus RTU master on a serial port, talking to
    /// unit 1. The 8 outputs are coils 0..7, the 8 inputs are discrete inputs 0..7; bit n of a
    /// value is point n. Answers are read synchronously, as the port raises no events under Mono.
    /// </summary>
    public class IOCard
    {
        private const byte Unit = 1;
        private SerialPort port;

        public bool Connected
        {
            get { return port != null && port.IsOpen; }
        }

        /// <summary>Opens portName at baudRate (8N1), closing the port it had open before.</summary>
        public void Connect(string portName, int baudRate)
        {
            if (port != null)
                port.Close();
            port = new SerialPort(portName, baudRate, Parity.None, 8, StopBits.One);
            port.ReadTimeout = 300;
            port.WriteTimeout = 300;
            port.Open();
        }

        /// <summary>
        /// Writes the low 8 bits of value to the 8 output coils (function 15). While no card is
        /// connected nothing is sent: the remote commands and the pulse timer write regardless.
        /// </summary>
        public void WriteCoils(short value)
        {
            if (!Connected)
                return;
            Request(new byte[] { Unit, 15, 0, 0, 0, 8, 1, (byte)value }, 8);
        }

        /// <summary>Reads the 8 discrete inputs (function 2) as one value.</summary>
        public short ReadInputs()
        {
            if (!Connected)
                throw new InvalidOperationException("The IO card is not connected.");
            return Request(new byte[] { Unit, 2, 0, 0, 0, 8 }, 6)[3];
        }

        private byte[] Request(byte[] pdu, int answerLength)
        {
            byte[] frame = new byte[pdu.Length + 2];
            Array.Copy(pdu, frame, pdu.Length);
            int crc = Crc16(pdu, pdu.Length);
            frame[pdu.Length] = (byte)crc;
            frame[pdu.Length + 1] = (byte)(crc >> 8);

            port.DiscardInBuffer();
            port.Write(frame, 0, frame.Length);

            // A read that finds the line silent throws TimeoutException.
            byte[] answer = new byte[answerLength];
            int n = 0;
            while (n < answerLength)
            {
                n += port.Read(answer, n, answerLength - n);
                if (n == 5 && (answer[1] & 0x80) != 0)
                    answerLength = 5;
            }
            if (Crc16(answer, answerLength - 2) != (answer[answerLength - 2] | answer[answerLength - 1] << 8))
                throw new System.IO.IOException("IO card answer has a bad CRC.");
            if (answer[0] != Unit || (answer[1] & 0x7F) != pdu[1])
                throw new System.IO.IOException("IO card answered another request.");
            if ((answer[1] & 0x80) != 0)
                throw new System.IO.IOException("IO card exception " + answer[2] + " on function " + pdu[1] + ".");
            return answer;
        }

        // CRC-16/MODBUS: init 0xFFFF, reflected polynomial 0xA001, low byte sent first.
        private static int Crc16(byte[] data, int length)
        {
            int crc = 0xFFFF;
            for (int i = 0; i < length; i++)
            {
                crc ^= data[i];
                for (int b = 0; b < 8; b++)
                    crc = (crc & 1) != 0 ? (crc >> 1) ^ 0xA001 : crc >> 1;
            }
            return crc;
        }
    }
}
