/*
 * Diagnoses and repairs a set of per-application printers by reading and writing their
 * configuration under HKLM, controlling the print spooler service through net.exe and running the
 * printui.dll commands through rundll32. The caller supplies the application names at
 * construction, and each per-printer method walks those names, maps the one renamed printer, and
 * stops at the first failure it catches. Each Check method returns whether everything it examined
 * passed. The Create, Enable, Copy and Install methods write the expected state back, and some of
 * them restart the spooler afterwards. Nearly every outcome, good or bad, is appended to the
 * shared logText buffer for the caller to display.
 */
using System;
using Microsoft.Win32;
using System.Diagnostics;
using System.Collections.Specialized;
using System.Drawing.Printing;
using System.IO;

namespace PrinterFixer
{
    /// <summary>
    /// Checks and repairs per-application capture printers, appending every outcome to logText.
    /// Each printer is looked up under its application name, except "PlanPlus for Windows", whose
    /// printer is "QuadeLin PlanPlus for Windows".
    /// </summary>
    public class PrinterUtil
    {

        /// <summary>
        /// Running report that every method appends to, mostly as lines ending in
        /// Environment.NewLine; no method here resets it, so one instance accumulates the whole
        /// session's output.
        /// </summary>
        public string logText="";

        /// <summary>
        /// Each entry is both the application name and the printer and subkey name, except the
        /// single name that every loop below remaps before use.
        /// </summary>
        private StringCollection fInstalledApps;
        private StringCollection fInstalledPrinters;
        /// <summary>
        /// Parent key holding one subkey per printer; methods append a backslash and the printer
        /// name to reach that printer's values.
        /// </summary>
        private String fSpoolRegistryPath = @"SYSTEM\CurrentControlSet\Control\Print\Printers";
        /// <summary>
        /// Appended to Environment.SystemDirectory, so it points at the print processor folder
        /// below the system directory.
        /// </summary>
        private String fAgilPrtSystemPath = @"\spool\prtprocs\w32x86\AgilPrt.dll";
        /// <summary>
        /// Appended to the Common Program Files folder to locate the copy source used by
        /// CopyAgilPrt.
        /// </summary>
        private String fAgilPrtDriverPath = @"\Garviria\GoBinder\Drivers\AgilPrt.dll";
        /// <summary>
        /// INF used by InstallPrinter for every printer but one, resolved under Common Program
        /// Files.
        /// </summary>
        private String fGBDrvInfPath = @"\Garviria\GoBinder\Drivers\GBDrv.INF";
        /// <summary>
        /// INF used by InstallPrinter for the one printer named "Backpack Capture", resolved under
        /// Program Files instead.
        /// </summary>
        private String fBPDrvInfPath = @"\Blackboard\Backpack\Drivers\GBDrv.INF";
        /// <summary>
        /// Ports key under HKLM; a port exists here as a named value, not as a subkey.
        /// </summary>
        private String fGarviriaCapturePortKey = @"SOFTWARE\Microsoft\Windows NT\CurrentVersion\Ports";
        /// <summary>
        /// Same path as fSpoolRegistryPath, used only by the two methods that read or write each
        /// printer's Attributes value.
        /// </summary>
        private String fKeepPrintedDocumentsKey = @"SYSTEM\CurrentControlSet\Control\Print\Printers";


        /// <summary>
        /// Holds the two collections as given; the loops read fInstalledApps on every call, so the
        /// caller's current contents are used at call time.
        /// </summary>
        public PrinterUtil( StringCollection fApps, StringCollection fPrinters )
        {
            fInstalledApps = fApps;
            fInstalledPrinters = fPrinters;
        }

        public bool CheckKeepPrintedDocuments()
        {
            // Starts true and stays true only while every printer has the bit set, so any printer
            // with the bit clear or with an Attributes of zero makes the result false; an empty
            // application list returns true.
            bool exceptionOccurred = true;
            //let's loop through the printers we found and check for every thwing we need
            foreach ( String app in fInstalledApps)
            {
                String printerKey = app;
                // The only name whose printer differs from its application; the same mapping is
                // repeated in each per-printer loop.
                if ( app == "PlanPlus for Windows" )
                    printerKey = "QuadeLin PlanPlus for Windows";

                try
                {
                    String registryKey = fKeepPrintedDocumentsKey + @"\" + printerKey;
                    // OpenSubKey returns null for a missing printer key, so rk.GetValue then
                    // throws and the catch reports the printer and ends the check with false.
                    using ( RegistryKey rk = Registry.LocalMachine.OpenSubKey(registryKey) )
                    {
                        // A missing Attributes value comes back as null, which Convert.ToUInt32
                        // turns into 0 and reports as absent; a DWORD that reads back as a
                        // negative int throws OverflowException into the catch.
                        uint attributes = Convert.ToUInt32(rk.GetValue("Attributes"));
                        if ( attributes != 0 )
                        {
                            uint mask = 256;
                            // Bit 256 (0x100) is the bit this code treats as Keep Printed
                            // Documents: Attributes 576 (0x240) gives 576 & 256 = 0 and is logged
                            // as disabled, while 832 (0x340) gives 256 and is logged as enabled.
                            if ((attributes & mask) != 0)
                                logText += "Keep Printed Documents is enabled for the printer: " + printerKey + Environment.NewLine;
                            else
                            {
                                exceptionOccurred = false;
                                logText += "Keep Printed Documents is disabled for the printer: " + printerKey + Environment.NewLine;
                            }
                        }
                        else
                        {
                            exceptionOccurred = false;
                            logText += "The registry key for printer attributes does NOT exist: " + printerKey + Environment.NewLine;
                            logText += "    " + registryKey + @"\" + printerKey + Environment.NewLine;
                        }
                    }
                }
                catch ( Exception ex )
                {
                    logText += "Exception checking for 'Keep Printed Documents' attribute: " + printerKey + Environment.NewLine;
                    logText += "    " + ex.Message + Environment.NewLine;
                    // One failing printer ends the whole check, so printers after it are never
                    // examined or logged.
                    return false;
                }

            }
            return exceptionOccurred;
        }

        public bool CheckGarviriaCapturePort()
        {
            bool retValue = false;
            try
            {
                // If the Ports key itself is missing, rk is null and GetValue throws into the
                // catch, which returns false.
                using ( RegistryKey rk = Registry.LocalMachine.OpenSubKey(fGarviriaCapturePortKey) )
                {
                    // Only the value's presence is tested; its data, which
                    // CreateCapturePortRegistryKey writes as an empty string, is never read.
                    if ( rk.GetValue("Garviria Capture Port") != null )
                    {
                        retValue = true;
                        logText += "HKLM\\...\\CurrentVersion\\Ports = \"Garviria Capture Port\"" + Environment.NewLine;
                    }
                    else
                    {
                        retValue = false;
                        logText += "The Garviria Capture Port does NOT exist." + Environment.NewLine;
                    }
                }
            }
            catch ( Exception ex )
            {
                logText += "Exception when checking the registry for the Garviria Capture Port." + Environment.NewLine;
                logText += "    " + ex.Message + Environment.NewLine;
                return false;
            }

            return retValue;
        }

        public bool CheckAgilPrtVersion()
        {
            bool retValue = false;
            try
            {
                String destFile = Environment.SystemDirectory + fAgilPrtSystemPath;
                // A missing DLL is logged and returns false rather than throwing.
                if ( File.Exists(destFile) )
                {
                    FileVersionInfo fi = FileVersionInfo.GetVersionInfo(destFile);
                    logText += Environment.NewLine + "The version of AgilPrt is " + fi.FileVersion + Environment.NewLine;
                    // FileVersion is compared as one exact string, so any other text, whether
                    // older or newer, is logged as needing the newer version and returns false.
                    if ( fi.FileVersion == "2.1.0 Build 700" )
                    {
                        logText += "    This is the correct version." + Environment.NewLine;
                        retValue = true;
                    }
                    else
                    {
                        logText += "    There is a newer version available." + Environment.NewLine;
                        retValue = false;
                    }

                }
                else
                {
                    logText += "Garviria Capture Port (AgilPrt.dll) doesn't exist." + Environment.NewLine;
                    retValue = false;
                }
            }
            catch ( Exception ex )
            {
                logText += " Exception checking the driver version: " + ex.Message + Environment.NewLine;
                return false;
            }
            return retValue;
        }

        public bool CheckPrinterDriverRegistryValue()
        {
            bool retValue = true;
            //let's loop through the printers we found and check for every thwing we need
            foreach ( String app in fInstalledApps )
            {
                String printerKey = app;
                if ( app == "PlanPlus for Windows" )
                    printerKey = "QuadeLin PlanPlus for Windows";

                try
                {
                    using ( RegistryKey rk = Registry.LocalMachine.OpenSubKey(fSpoolRegistryPath + @"\" + printerKey) )
                    {
                        // GetValue returns null when "Printer Driver" is absent and ToString on
                        // null throws, so an absent value and an absent key both end in the catch.
                        String driverValue = rk.GetValue("Printer Driver").ToString();
                        // The comparison is exact and case-sensitive. A mismatch does not stop the
                        // loop, so every printer's driver value is still written to the log.
                        if ( driverValue != "GoBinder" )
                            retValue = false;

                        logText += "HKLM\\...\\" + printerKey + "\\Printer Driver = \"" + driverValue + "\"" + Environment.NewLine;
                    }
                }
                catch ( Exception )
                {
                    logText += "The " + printerKey + " registry key for \"Printer Driver\" could not be found." + Environment.NewLine;
                    return false;
                }

            }
            return retValue;
        }

        public bool CheckSpoolDirectoryRegistryValue()
        {
            bool spoolPathExists = true;
            bool retValue = true;
            // This expected value is built the same way in CreateSpoolDirectory and
            // CreateSpoolRegistryKey; the test below is an exact string comparison, so a
            // difference in case or a trailing backslash counts as incorrect.
            String spoolPath = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) + @"\Garviria\Spool";
            //let's loop through the printers we found and check for every thing we need
            foreach ( String app in fInstalledApps )
            {
                bool valid = true;
                String printerKey = app;
                if ( app == "PlanPlus for Windows" )
                    printerKey = "QuadeLin PlanPlus for Windows";
                try
                {
                    using ( RegistryKey rk = Registry.LocalMachine.OpenSubKey(fSpoolRegistryPath + @"\" + printerKey) )
                    {
                        String driverValue = rk.GetValue("SpoolDirectory").ToString();
                        if ( driverValue != spoolPath )
                        {
                            logText += "    The value for " + printerKey + " SpoolDirectory is incorrect." + Environment.NewLine;
                            valid = false;
                        }
                        else
                        {
                            logText += "HKLM\\...\\" + printerKey + "\\SpoolDirectory = \"" + driverValue + "\"" + Environment.NewLine;
                            // The folder's existence is tested only for printers whose value
                            // matches, and a missing folder is tracked separately from a wrong
                            // value.
                            if ( System.IO.Directory.Exists(driverValue) )
                                logText += "    The directory already exists on the file system." + Environment.NewLine;
                            else
                            {
                                spoolPathExists = false;
                                logText += "    The directory does NOT exist on the file system." + Environment.NewLine;
                                logText += "    " + driverValue + Environment.NewLine;
                            }
                        }
                    }

                }
                catch ( Exception )
                {
                    // The return below leaves the loop at once, so this flag has no further effect
                    // on that path.
                    valid = false;
                    logText += "The " + printerKey + " registry key for \"SpoolDirectory\" could not be found." + Environment.NewLine;
                    return false;
                }
                if ( valid == false )
                    retValue = false;
            }

            // True needs both conditions: a correct value for every printer and an existing folder
            // for each one checked.
            if ( retValue == false )
                return false;

            if ( spoolPathExists == false )
                return false;

            return true;
        }

        public bool CheckIfPrinterIsValid()
        {
            bool retValue = true;
            // The try covers the whole loop, so an exception for one printer abandons the
            // remaining printers and returns false.
            try
            {
                //let's loop through the printers we found and check for every thing we need
                foreach ( String app in fInstalledApps )
                {
                    String printerKey = app;
                    if ( app == "PlanPlus for Windows" )
                        printerKey = "QuadeLin PlanPlus for Windows";

                    // A new PrintDocument for each name, so one printer's settings never carry
                    // over into the next check.
                    PrintDocument pd = new PrintDocument();
                    // Mono's printing throws for a name that no print queue holds, after keeping the
                    // name, so IsValid then reads false as on Windows.
                    try { pd.PrinterSettings.PrinterName = printerKey; }
                    catch ( NullReferenceException ) { }
                    // IsValid reads false when no installed print queue has this name, and every
                    // invalid printer is logged before the method returns.
                    if ( pd.PrinterSettings.IsValid )
                        logText += "Windows reports that the printer is valid: \"" + printerKey + "\"" + Environment.NewLine;
                    else
                    {
                        logText += "Windows reports the printer is INVALID: \"" + printerKey + "\"" + Environment.NewLine;
                        retValue = false;
                    }
                }

            }
            catch ( Exception ex )
            {
                logText += "Exception when calling PrinterSettings.IsValid." + Environment.NewLine;
                logText += "    " + ex.Message + Environment.NewLine;
                return false;
            }

            return retValue;
        }

        public bool EnableKeepPrintedDocuments()
        {
            //let's loop through the printers we found and check for every thing we need
            foreach ( String app in fInstalledApps )
            {
                String printerKey = app;
                if ( app == "PlanPlus for Windows" )
                    printerKey = "QuadeLin PlanPlus for Windows";

                try
                {
                    String registryKey = fKeepPrintedDocumentsKey + @"\" + printerKey;
                    // The key is opened writable, which needs write access to HKLM; a denial or a
                    // missing key surfaces in the catch.
                    using ( RegistryKey rk = Registry.LocalMachine.OpenSubKey(registryKey, true) )
                    {
                        uint attributes = Convert.ToUInt32(rk.GetValue("Attributes"));

                        uint mask = 256;
                        // Only printers with the bit clear are written, so printers that already
                        // have it set cause neither a write nor a restart; for example, 576 | 256
                        // gives 832.
                        if ( (attributes & mask) == 0 )
                        {
                            uint newValue = attributes | mask;
                            // The value is stored as a signed DWORD. Attributes above int.MaxValue
                            // make Convert.ToInt32 throw, and the catch reports it.
                            rk.SetValue("Attributes", Convert.ToInt32(newValue));
                            logText += "Enabled 'Keep Printed Documents' for the printer: " + printerKey + Environment.NewLine;
                            // The spooler restarts once for each printer changed, so two changed
                            // printers mean two full stop-and-start cycles.
                            RestartPrintSpooler();
                        }
                    }
                }
                catch ( Exception ex )
                {
                    logText += "Exception setting the 'Keep Printed Documents' attribute: " + printerKey + Environment.NewLine;
                    logText += "    " + ex.Message + Environment.NewLine;
                    return false;
                }
            }

            return true;
        }

        /// <summary>
        /// Stops and restarts the service with net.exe. STOP is waited on until it exits, which is
        /// when the service has stopped; after START it pauses about a second rather than waiting,
        /// so the service may still be starting on return. Always returns true.
        /// </summary>
        public bool RestartPrintSpooler()
        {
            // Process.Start returns the net.exe process, not the service, so the HasExited and
            // WaitForExit calls track the command.
            Process p = Process.Start("net.exe", " STOP \"Print Spooler\"");
            if ( !p.HasExited )
            {
                p.Refresh();
                p.WaitForExit();
            }
            // A further second's pause before START is sent.
            System.Threading.Thread.Sleep(1000);

            p = Process.Start("net.exe", " START \"Print Spooler\"");
            if ( !p.HasExited )
            {
                p.Refresh();
                // This pause happens only if net.exe is still running at this point; if it has
                // already exited, the method returns without waiting.
                System.Threading.Thread.Sleep(1000);
            }

            return true;
        }

        public bool CreateCapturePortRegistryKey()
        {
            //Garviria Capture Port
            try
            {
                // Opened writable. A missing Ports key gives a null rk, and SetValue then throws
                // into the catch.
                using ( RegistryKey rk = Registry.LocalMachine.OpenSubKey(fGarviriaCapturePortKey, true) )
                {
                    // The value's presence is what CheckGarviriaCapturePort looks for.
                    rk.SetValue("Garviria Capture Port", "");
                }
                logText += "Set the registry value for the Garviria Capture Port" + Environment.NewLine;

            }
            catch ( Exception ex )
            {
                String error = "The registry key for \"Garviria Capture Port\" could not be created." + Environment.NewLine;
                error += "\t" + ex.Message;
                logText += error + Environment.NewLine;
                return false;
            }

            // Reached only after a successful write; the failure path returns before any restart.
            RestartPrintSpooler();

            return true;
        }

        public bool CopyAgilPrt()
        {
            // The spooler is stopped first because it holds the print processor DLL open, and
            // overwriting the file while loaded would fail. net.exe exits once it has stopped.
            Process p = Process.Start("net.exe", " STOP \"Print Spooler\"");
            if ( !p.HasExited )
            {
                p.Refresh();
                p.WaitForExit();
            }
            // Records whether the copy succeeded, so the spooler is started again on every path
            // before the result is returned.
            bool copied = false;

            //copy the file
            String srcFile = Environment.GetFolderPath(Environment.SpecialFolder.CommonProgramFiles) + fAgilPrtDriverPath;
            // A missing source skips the copy and is logged with a request to reinstall, which
            // leaves copied false.
            if ( File.Exists(srcFile) )
            {
                String destFile = Environment.SystemDirectory + fAgilPrtSystemPath;
                try
                {
                    // Overwrite is allowed, so whatever file is at the destination is replaced.
                    File.Copy(srcFile, destFile, true);
                    copied = true;
                }
                catch ( Exception ex )
                {
                    String error = "Unable to copy the latest version of the Garviria Printer Port (AgilPrt.dll)" + Environment.NewLine;
                    logText += error;
                    logText += "  Exception: " + ex.Message + Environment.NewLine;
                }
            }
            else
                logText += "The file AgilPrt.dll does not exist in the Drivers directory for the installed product. Please reinstall." + Environment.NewLine;

            // START is sent whether or not the copy succeeded. Unlike RestartPrintSpooler, there
            // is no extra one-second pause between STOP and START.
            p = Process.Start("net.exe", " START \"Print Spooler\"");
            if ( !p.HasExited )
            {
                p.Refresh();
                System.Threading.Thread.Sleep(1000);
            }

            // A failed copy or a missing source was logged above, and returns false.
            if ( !copied )
                return false;
            logText += "Fixed the Garviria Printer Port (AgilPrt.dll)" + Environment.NewLine;

            return true;
        }

        public bool InstallPrinter()
        {

            foreach ( String app in fInstalledApps )
            {

                String printerKey = app;
                if ( app == "PlanPlus for Windows" )
                    printerKey = "QuadeLin PlanPlus for Windows";

                PrintDocument pd = new PrintDocument();
                // The validity test uses the application name, while the reinstall below uses the
                // mapped printer name; for the remapped application these are two different names.
                try { pd.PrinterSettings.PrinterName = app; }
                catch ( NullReferenceException ) { }
                if ( !pd.PrinterSettings.IsValid )
                {

                    //uninstall any printers with the same name
                    PrinterSettings.StringCollection printers = PrinterSettings.InstalledPrinters;
                    // Deletion runs only when the name is not a valid printer, and before the
                    // reinstall, so leftover printers that match the application name are removed
                    // first.
                    foreach ( String printer in printers )
                    {
                        // This is a substring match that is culture-sensitive: for an application
                        // named X, printers named "X" or "X (Copy 1)" are all deleted.
                        if ( printer.IndexOf(app) >= 0 )
                        {
                            // /dl deletes the named local printer through printui.dll, and each
                            // deletion is waited on before the next begins.
                            String args = " printui.dll,PrintUIEntry /dl /n \"" + printer + "\"";
                            Console.WriteLine(args);
                            Process p = Process.Start("rundll32.exe", args);
                            p.WaitForExit();
                            logText += "Uninstalled the printer " + printer + Environment.NewLine;
                        }
                    }

                    // /if installs a printer from an INF: /b gives its name, /f the INF path, /r
                    // the port and /m the driver model. The port and model match the values the
                    // Check methods expect.
                    String parms = " printui.dll,PrintUIEntry /if /b \"" + printerKey + "\" /f \"";

                    // Only this printer name takes its INF from Program Files; every other printer
                    // uses the one under Common Program Files.
                    if ( printerKey == "Backpack Capture" )
                        parms += Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles) + fBPDrvInfPath;
                    else
                        parms += Environment.GetFolderPath(Environment.SpecialFolder.CommonProgramFiles) + fGBDrvInfPath;

                    parms += "\" /r \"Garviria Capture Port\" /m \"GoBinder\"";
                    Console.WriteLine(parms);
                    Process p1 = Process.Start("rundll32.exe", parms);
                    p1.WaitForExit();
                    logText += "Re-installed the " + printerKey + " Printer." + Environment.NewLine;
                }
            }

            // Returns true unconditionally, because the exit codes of the rundll32 calls are not
            // inspected; the log records that the commands ran, not that they succeeded.
            return true;
        }

        public bool CreateSpoolDirectory()
        {
            String spoolPath = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) + @"\Garviria\Spool";
            try
            {
                // CreateDirectory also creates missing parent folders and does nothing when the
                // folder already exists, so calling this again is harmless.
                Directory.CreateDirectory(spoolPath);
            }
            catch ( Exception ex )
            {
                String error = "Unable to create the spool directory: " + spoolPath + Environment.NewLine;
                error += ex.Message;
                logText += error + Environment.NewLine;
                return false;
            }
            logText += "Created the spool directory." + Environment.NewLine;

            return true;
        }

        public bool CreateSpoolRegistryKey()
        {
            String spoolPath = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) + @"\Garviria\Spool";

            foreach ( String app in fInstalledApps )
            {
                String printerKey = app;
                if ( app == "PlanPlus for Windows" )
                    printerKey = "QuadeLin PlanPlus for Windows";

                try
                {
                    // Values are written printer by printer. The first key that cannot be opened
                    // or written stops the loop, and printers already written keep their new
                    // value.
                    using ( RegistryKey rk = Registry.LocalMachine.OpenSubKey(fSpoolRegistryPath + @"\" + printerKey, true) )
                    {
                        rk.SetValue("SpoolDirectory", spoolPath);
                    }
                    logText += "Set the registry value for the " + printerKey + " SpoolDirectory to \"" + spoolPath + "\"" + Environment.NewLine;

                }
                catch ( Exception ex )
                {
                    String error = "The " + printerKey + " registry key for \"SpoolDirectory\" could not be created." + Environment.NewLine;
                    error += "\t" + ex.Message;
                    logText += error + Environment.NewLine;
                    return false;
                }

            }

            return true;
        }

        public bool CreatePrinterDriverRegistryKey()
        {
            bool retValue = true;
            //let's loop through the printers we found and check for every thwing we need

            try
            {
                foreach ( String app in fInstalledApps )
                {
                    String printerKey = app;
                    if ( app == "PlanPlus for Windows" )
                        printerKey = "QuadeLin PlanPlus for Windows";

                    // The try wraps the whole loop, so the first printer that fails stops the
                    // rest; earlier writes are kept even though the result is false.
                    using ( RegistryKey rk = Registry.LocalMachine.OpenSubKey(fSpoolRegistryPath + "\\" + printerKey, true) )
                    {
                        rk.SetValue("Printer Driver", "GoBinder");
                    }
                    logText += "Set the registry value for " + printerKey + " \"Printer Driver\"." + Environment.NewLine;

                }
            }
            catch ( Exception ex )
            {
                retValue = false;
                String error = "The registry key for \"Printer Driver\" could not be created." + Environment.NewLine;
                error += "    " + ex.Message + Environment.NewLine;
                logText += error;
                return false;
            }

            return retValue;
        }

        public void CleanupPrinterRegistry()
        {
            try
            {
                // Every printer subkey under the spool key is compared against the installed
                // printer names, and subkeys that match no installed printer are deleted.
                using ( RegistryKey rk = Registry.LocalMachine.OpenSubKey(fSpoolRegistryPath, true) )
                {
                    String[] registryPrinters = rk.GetSubKeyNames();
                    foreach ( String rrPrinter in registryPrinters )
                    {
                        bool exists = false;
                        // PrinterSettings.InstalledPrinters is enumerated afresh for each registry
                        // subkey, so the cost grows with subkeys times printers.
                        foreach ( String iPrinter in PrinterSettings.InstalledPrinters )
                        {
                            // Registry key names are case-insensitive (Mono's come back in lower
                            // case), so the comparison ignores case.
                            if ( String.Compare(iPrinter, rrPrinter, true) == 0 )
                            {
                                exists = true;
                                break;
                            }
                        }
                        // DeleteSubKeyTree removes the subkey together with all its children,
                        // which is the whole stored configuration for that name.
                        if ( exists == false )
                            rk.DeleteSubKeyTree(rrPrinter);
                    }
                }
            }
            catch ( Exception ex )
            {
                // Only the message is logged, with no trailing newline, and nothing is returned. A
                // failure partway through leaves earlier deletions in place and the rest untried.
                logText += ex.Message;
            }
        }

        /// <summary>
        /// Reports whether CleanupPrinterRegistry would delete anything, using the same
        /// case-insensitive match without writing; callers can run it first to decide whether
        /// cleanup is needed.
        /// </summary>
        public bool IsRegCleanupNeeded()
        {
            // Opened read-only, with no catch, so a missing key or an access failure propagates to
            // the caller instead of reaching logText.
            using ( RegistryKey rk = Registry.LocalMachine.OpenSubKey(fSpoolRegistryPath) )
            {
                String[] registryPrinters = rk.GetSubKeyNames();
                foreach ( String rrPrinter in registryPrinters )
                {
                    bool exists = false;
                    foreach ( String iPrinter in PrinterSettings.InstalledPrinters )
                    {
                        if ( String.Compare(iPrinter, rrPrinter, true) == 0 )
                        {
                            exists = true;
                            break;
                        }
                    }
                    if ( exists == false )
                        return true;
                }
            }
            return false;
        }
    }
}
