using System;
using System.Reflection;

namespace CDCTerminate
{
    class Program
    {
        static void Main(string[] args)
        {
            // The assembly version is printed only in the start banner.
            var assembly = Assembly.GetExecutingAssembly();
            string sVersion = assembly.GetName().Version.ToString();

            string cmdArg = ""; // default if nothing passed from command, restart CDC
            if (args.Length >= 1) {
                cmdArg = args[0];
            }

            // No argument, or an empty one, means "/restart". Other values are lowercased, so
            // switches match without regard to case.
            if (String.IsNullOrEmpty(cmdArg)) {
                cmdArg = "/restart";
            } else {
                cmdArg = cmdArg.ToLower();
            }

            Console.WriteLine("CDCTerminate " + sVersion + " " + cmdArg + " started...");

            if (cmdArg == "/start")
            {
                DoForTerminate.doStartCDCifNotRunning();
            } // if "/start" for CN

            if (cmdArg == "/restartocti")
            {
                DoForTerminate.doKillOCTIifNecAndWait(1000); // wait x ms if OCTI was running)

                DoForTerminate.doStartCDCOCTI();
            } // if "/restartocti" for NetComposer and cmd line

            // Switches are tested by exact string comparison. An unknown switch prints the banner
            // and does nothing else.
            if (cmdArg == "/restart")
            {

                //  NOT waiting for CDC to really close, because CDC waits for "open" dialog to close during start, 
                //  and the cmd line we started CDCTerminate gets equal blocked by CDC -> we abort already after we send the command
                //  because else we might delete the OCTI registry settings already after closing, but BEFORE CDC has read them to restart!

                DoForTerminate.doKillOCTIifNecAndWait(1000); // wait x ms if OCTI was running
                
                // Quit gets 3000 ms. If the client is still present afterwards, the kill with a
                // 1000 ms wait follows.
                DoForTerminate.doStopCDCandWait(3000); // wait 3sec
                DoForTerminate.doKillCDCandWait(1000); // wait 1sec

                DoForTerminate.doSyncOCTIRegValuesWithCDC();

                DoForTerminate.doStartCDCifNotRunning();

            } // if "/restart" for NetComposer and cmd line

            if (cmdArg == "/stop")
            {
                DoForTerminate.doKillOCTIifNecAndWait(1000); // wait x ms if OCTI was running

                DoForTerminate.doStopCDCandWait(3000); // wait 3sec
                DoForTerminate.doKillCDCandWait(1000); // wait 1sec

                DoForTerminate.doSyncOCTIRegValuesWithCDC(); // copy back registry for later restart
            } // if "/stop" for CN

            // Runs the same steps as "/stop".
            if (cmdArg == "/chkstop")
            {
                DoForTerminate.doKillOCTIifNecAndWait(1000); // wait x ms if OCTI was running

                DoForTerminate.doStopCDCandWait(3000); // wait 3sec
                DoForTerminate.doKillCDCandWait(1000); // wait 1sec

                DoForTerminate.doSyncOCTIRegValuesWithCDC(); // copy back registry for later restart
            } // if "/chkstop" for CN

            if (cmdArg == "/wizz")
            {
                DoForTerminate.doKillOCTIifNecAndWait(1000); // wait x ms if OCTI was running

                DoForTerminate.doStopCDCandWait(3000); // wait 3sec
                DoForTerminate.doKillCDCandWait(1000); // wait 1sec

                DoForTerminate.doSyncOCTIRegValuesWithCDC(); // copy back registry for later restart
                // Sets the launch path before starting the wizard, so the path is already in place
                // when the wizard starts.
                DoForTerminate.doSetCdcForRestartFromWizz();
                DoForTerminate.doStartCDCWizz();
            } // if "/wizz" for CN

            if (cmdArg == "/syncoctireg")
            {
                DoForTerminate.doSyncOCTIRegValuesWithCDC(); // copy back registry for later restart
            } // if "/syncoctireg" for CN

            if (cmdArg == "/octicfg")
            {
                DoForTerminate.doKillOCTIifNecAndWait(1000); // wait x ms if OCTI was running

                DoForTerminate.doStopCDCandWait(3000); // wait 3sec if CDC was running
                DoForTerminate.doKillCDCandWait(1000); // wait 1sec if CDC was running

                // The settings are moved back before the configuration tool opens. doStartOCTIcfg
                // blocks until the tool is closed.
                DoForTerminate.doSyncOCTIRegValuesWithCDC();
                DoForTerminate.doStartOCTIcfg();

                // restart CDC if it was running before
                DoForTerminate.doStartCDCifNotRunning();
            } // if "/octicfg" for CN

        } // Main
    }
}
