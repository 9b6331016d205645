// Stand-in for the CTI Data Connector client program (CDC.exe, the product that 002_CDCTerminate starts, quits and
// kills): it runs until it is ended.
using System;
using System.Threading;

namespace CDC
{
    static class Program
    {
        static void Main()
        {
            Console.WriteLine("CDC stand-in running");
            Thread.Sleep(Timeout.Infinite);
        }
    }
}
