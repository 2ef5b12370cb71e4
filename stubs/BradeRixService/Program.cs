// Stand-in for the BradeRix order service (sign-in and billing service), for local runs and tests:
// mono BradeRixService.exe <address, e.g. http://127.0.0.1:8080/BradeRixService.asmx> [data file]
// Runs until killed (Ctrl+C or kill <pid>).
using System;
using System.Threading;

namespace BradeRix.StandIn
{
    static class Program
    {
        static void Main(string[] args)
        {
            string address = args.Length > 0 ? args[0] : "http://127.0.0.1:8080/BradeRixService.asmx";
            BradeRixService.Start(address, args.Length > 1 ? args[1] : null);
            Console.WriteLine("BradeRixService stand-in listening on " + address);
            Thread.Sleep(Timeout.Infinite);
        }
    }
}
