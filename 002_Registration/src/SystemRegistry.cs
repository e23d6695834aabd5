/*
 * Keeps trial state under HKCU\SOFTWARE\AppName: GeneralSettings_2 holds the first run date,
 * GeneralSettings_3 the last run date, GeneralSettings_1 the run count, and GeneralSettings and
 * User the registration. CheckRegforProgramKey creates that key, and CheckEvaluationInfo stores
 * AppName, which the other methods need in order to open it. CheckDateAgainstCurrentDate compares
 * the clock with the stored dates to set Discrepancy and DaysRun. ShowonStartup and
 * DoNotShowonStartup add or remove a per-user Run entry.
 */
using System;
using System.Linq;
using Microsoft.Win32;

namespace Registration
{
    public class SystemRegistry
    {
        public static string RegistrationKey;
        public static int NumberofRuns;
        public static DateTime FirstRunDate;
        public static DateTime LastRunDate;
        public static int DaysRun;
        public static bool TrialReset = false;
        /// <summary>
        /// Taken once when the type is first used, so it does not advance while the program runs.
        /// </summary>
        public static DateTime CurrentDate = Microsoft.VisualBasic.DateAndTime.Now;
        public static int DaysBeforeRegNeeded = 30;
        static string AppName;
        /// <summary>
        /// Set by a clock rollback or an unreadable run count; nothing here clears it.
        /// </summary>
        public static bool Discrepancy = false;

        public SystemRegistry()
        {
        }

        public static void CheckEvaluationInfo(string ApplicationName)
        {
            AppName = ApplicationName;


            // Must read and compare the stored dates before the last run date is overwritten. In
            // the opposite order, the clock would be compared with itself.
            CheckDateAgainstCurrentDate();
            InputLastRunDate();
        }

        //Show Program on Windows Startup
        public static void ShowonStartup(string StartupPath )
        {
            try
            {                
                RegistryKey startupReg = Registry.CurrentUser.OpenSubKey("SOFTWARE\\Microsoft\\Windows\\CurrentVersion\\Run\\", true);
                // Produces a quoted path to the executable followed by the hidesplash argument.
                string StartupCMD = "\"" + StartupPath + "\\" + Registration.My.MyProject.Application.Info.AssemblyName + ".exe\" hidesplash";
                // Uses the product name as the value name, so DoNotShowonStartup can remove the
                // same entry. Failures are ignored.
                startupReg.SetValue(Registration.My.MyProject.Application.Info.ProductName, StartupCMD);
            }
            catch (Exception e)
            {
            }
        }

        //Do not show program on Windows Startup
        public static void DoNotShowonStartup()
        {
            try
            {
                RegistryKey startupReg = Registry.CurrentUser.OpenSubKey("SOFTWARE\\Microsoft\\Windows\\CurrentVersion\\Run\\", true);
                startupReg.DeleteValue(Registration.My.MyProject.Application.Info.ProductName);
            }
            catch (Exception e)
            {
            }
        }

        //Check Current Date against Registry date to see if the system time has been tampered with.
        public static void CheckDateAgainstCurrentDate()
        {
            GetDateFromRegistry();
            GetLastRunDate();                                            
           
            //see if the system time has been changed however.            
            int Year = 0;
            // Counts each year as 365 days. If the last run was day 360 of the previous year and
            // today is day 5, totaldate is 5 + 365 = 370, which is not below 360, so no
            // discrepancy is flagged.
            if (CurrentDate.Year > LastRunDate.Year)
                Year = 365 * (CurrentDate.Year - LastRunDate.Year);                
            int totaldate = CurrentDate.DayOfYear + Year;

            if (totaldate < LastRunDate.DayOfYear)
            {                
                Discrepancy = true;                
            }

            // Year keeps its earlier value when the years are equal.
            if (CurrentDate.Year > FirstRunDate.Year)
                Year = 365 * (CurrentDate.Year - FirstRunDate.Year);
            totaldate = CurrentDate.DayOfYear + Year;
            // For a first run on day 100 and today day 130 of the same year, DaysRun is 130 - 100
            // + 1 = 31.
            DaysRun = totaldate - FirstRunDate.DayOfYear + 1;            
        }

        //Get Last Date that Program was Run
        public static void GetLastRunDate()
        {
            RegistryKey LastRunReg = Registry.CurrentUser.OpenSubKey("SOFTWARE\\" + AppName, true);            
            if (LastRunReg.GetValue("GeneralSettings_3") != null)
            {
                String LastRunDateString = Convert.ToString(LastRunReg.GetValue("GeneralSettings_3"));
                // When parsing fails, LastRunDate becomes DateTime.MinValue.
                DateTime.TryParse(LastRunDateString, out LastRunDate);                
            }
            else
            {
                // A missing value is written with today's date and used as the last run date.
                InputLastRunDate();
                LastRunDate = CurrentDate;
            }
        }

        //Input Last Date That Program was Run
        public static void InputLastRunDate()
        {
            try
            {
                // Errors such as a missing key are ignored.
                InputDateintoRegistry(CurrentDate, "GeneralSettings_3");
            }
            catch (Exception e)
            {
            }
        }

        //Get Date from Registry
        public static void GetDateFromRegistry()
        {
            RegistryKey FirstRunReg = Registry.CurrentUser.OpenSubKey("SOFTWARE\\" + AppName, true);

            //if this is the first time running the software
            if (FirstRunReg.GetValue("GeneralSettings_2") == null)
                InputDateintoRegistry(CurrentDate, "GeneralSettings_2");

            String Firstrundate = Convert.ToString(FirstRunReg.GetValue("GeneralSettings_2"));
            // Both the write and this parse use the current culture's date format.
            DateTime.TryParse(Firstrundate, out FirstRunDate);            
        }

        //Input Date into Registry
        public static void InputDateintoRegistry(DateTime SelectedDate, string Key)
        {
            RegistryKey ProgramReg = Registry.CurrentUser.OpenSubKey("SOFTWARE\\" + AppName, true);
            ProgramReg.SetValue(Key, SelectedDate.ToString());
            ProgramReg.Close();
        }

        //Check and Create if not there, the software.
        public static void CheckRegforProgramKey(object program)
        {
            // Returns null when the key does not exist.
            RegistryKey ProgramReg = Registry.CurrentUser.OpenSubKey("SOFTWARE\\" + program , true);

            //if this is the first time running.
            if (ProgramReg == null)
            {
                RegistryKey ProgramRegold = Registry.CurrentUser.OpenSubKey("SOFTWARE\\", true);
                // Creates HKCU\SOFTWARE\program so that later OpenSubKey calls on it succeed.
                ProgramRegold.CreateSubKey(Convert.ToString(program));
            }
        }

        //Register Key in the Registry
        public static void RegisterKey(string Regcode, string UserName)
        {            
            try
            {                
                RegistryKey ProgramReg = Registry.CurrentUser.OpenSubKey("SOFTWARE\\" + AppName, true);
                ProgramReg.SetValue("GeneralSettings", Regcode);
                ProgramReg.SetValue("User", UserName);
                ProgramReg.Close();
                // Also saves the application's settings after the registry write.
                Registration.My.MySettingsProperty.Settings.Save();
            }
            catch(Exception e)
            {
            }
        }

        //Delete Key
        public static void DeleteKey(string Key)
        {            
            try
            {                
                RegistryKey ProgramReg = Registry.CurrentUser.OpenSubKey("SOFTWARE\\" + AppName, true);
                // DeleteValue throws on an absent value, and the catch turns that into a no-op.
                ProgramReg.DeleteValue(Key);                
            }
            catch (Exception e)
            {
            }
        }

        //Input Number of Runs
        public static void InputNumberofRuns(bool Reset = false, int Runs = 0)
        {
            // Reset sets the count before the increment, so Reset:true stores 1. Without Reset,
            // the in-memory count is incremented, so a loaded 4 is stored as 5.
            if (Reset)
                NumberofRuns = Runs;

            NumberofRuns++;
            try
            {
                RegistryKey ProgramReg = Registry.CurrentUser.OpenSubKey("SOFTWARE\\" + AppName, true);
                string NumberofRuns1 = Convert.ToString(NumberofRuns);
                ProgramReg.SetValue("GeneralSettings_1", NumberofRuns1);
                ProgramReg.Close();
            }
            catch(Exception e)
            {
            }
        }

        //Check Number of Runs
        public static void CheckNumberofRuns()
        {            
            try
            {                
                RegistryKey ProgramReg = Registry.CurrentUser.OpenSubKey("SOFTWARE\\" + AppName, true);
                // A missing value counts as the first run.
                if (ProgramReg.GetValue("GeneralSettings_1") != null)
                    NumberofRuns = Convert.ToInt32(ProgramReg.GetValue("GeneralSettings_1"));
                else
                {
                    NumberofRuns = 1;
                }
            }
            catch(Exception e)
            {
                // A missing key or a non-numeric value lands here.
                Discrepancy = true;
            }
        }

        //Reset Trial 
        public static void ResetTrial()
        {
            // Clears the registration, restarts both dates at CurrentDate and sets the run count
            // back to 1.
            DeleteKey("User");
            DeleteKey("GeneralSettings");
            InputDateintoRegistry(CurrentDate, "GeneralSettings_2");
            InputLastRunDate();
            InputNumberofRuns(Reset:true);
            TrialReset = true;
        }

    }
}
