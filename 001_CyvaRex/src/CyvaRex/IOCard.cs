using System;

namespace CyvaRex
{
    public class IOCard
    {
        public void WriteCoils(short value) { throw new NotImplementedException(); }
    }
}
