/*
 * Reads HMI status over Modbus TCP, taking host, port and register ranges from CyvaRex.Variables.
 * Each call opens its own connection, reads once and disconnects in a finally block even when the
 * read throws.
 */
using System;
using System.Net.Sockets;
using EasyModbus;

namespace BravoNor
{
  class HMI
  {
    public String strIOModuleIP = "203.0.113.254";
    public int intIOModulePort = 502;

    public static int[] GetAlarm()
      {
      int[] intReturn;

      ModbusClient modbusClient = new ModbusClient(CyvaRex.Variables.strHMIIP, CyvaRex.Variables.intHMIPort);
      modbusClient.Connect();
      try
        {
        int[] registers = modbusClient.ReadHoldingRegisters(CyvaRex.Variables.intHMIRegStart, CyvaRex.Variables.intHMIRegQty);
        // Each pass overwrites the shared field, so afterwards it holds only the last register
        // read.
        for (int i = 0; i < registers.Length; i++)
          {
          CyvaRex.Variables.intHoldingRegister = registers[i];
          }
        intReturn = registers;
        }
      finally
        {
        modbusClient.Disconnect();
        }

      return intReturn;
      }
    public static int GetProcessState()
      {
      int intReturn = 0;
      int intCounter = CyvaRex.Variables.intHMIProcessStateRegQty - 1;
      String strResult = "";
      ModbusClient modbusClient = new ModbusClient(CyvaRex.Variables.strHMIIP, CyvaRex.Variables.intHMIPort);
      modbusClient.Connect();
      try
        {
        bool[] registers = modbusClient.ReadCoils(CyvaRex.Variables.intHMIProcessStateRegStart, CyvaRex.Variables.intHMIProcessStateRegQty);
        // Coils are walked from the highest index down so the first coil becomes the least
        // significant bit; coils [true, false, true, true] build "1101", which converts to 13.
        while (intCounter > -1)
          {
          if (registers[intCounter])
            {
            strResult += "1";
            }
          else
            {
            strResult += "0";
            }

          intCounter--;
          }
        intReturn = Convert.ToInt32(strResult, 2);
        }
      finally
        {
        modbusClient.Disconnect();
        }

      return intReturn;
      }
    }
  }
