/*
 * Tests SystemRegistry on the current user's registry: evaluation days counted from a stored
 * first-run date, a stored last-run date later than today flagged as a discrepancy, the run
 * counter read back after a reset, and a startup entry added and then removed.
 */
using System;
using Microsoft.Win32;
using Registration;
using Xunit;

// Keys are opened anew for each read or write, with the library's own spelling of their path:
// Mono's registry keeps a separate cache for each open key.
public class SystemRegistryTests
{
    private const string App = "SystemRegistryTest";

    private static void SetStored(string name, DateTime date)
    {
        using (RegistryKey key = Registry.CurrentUser.OpenSubKey("SOFTWARE\\" + App, true))
            key.SetValue(name, date.ToString());
    }

    [Fact]
    public void EvaluationCountsDaysFromTheFirstRunAndSeesAClockSetBack()
    {
        Registry.CurrentUser.CreateSubKey("SOFTWARE").Close(); // as Windows always has it
        SystemRegistry.CheckRegforProgramKey(App);
        SystemRegistry.Discrepancy = false;
        SystemRegistry.CurrentDate = new DateTime(2026, 1, 5);
        // Ten days separate 26 December and 5 January, yet 11 is expected, so DaysRun counts both
        // the first-run day and today.
        SetStored("GeneralSettings_2", new DateTime(2025, 12, 26));
        SetStored("GeneralSettings_3", new DateTime(2026, 1, 4));

        SystemRegistry.CheckEvaluationInfo(App);
        Assert.Equal(11, SystemRegistry.DaysRun);
        Assert.False(SystemRegistry.Discrepancy);

        // A last-run date of 1 February falls after the current date of 5 January, as it would
        // when the clock has been set back.
        SetStored("GeneralSettings_3", new DateTime(2026, 2, 1));
        SystemRegistry.CheckEvaluationInfo(App);
        Assert.True(SystemRegistry.Discrepancy);
        SystemRegistry.Discrepancy = false;

        SystemRegistry.InputNumberofRuns(Reset: true);
        SystemRegistry.InputNumberofRuns();
        // Zeroed so that the expected 2 can only come from the count InputNumberofRuns stored in
        // the registry.
        SystemRegistry.NumberofRuns = 0;
        SystemRegistry.CheckNumberofRuns();
        Assert.Equal(2, SystemRegistry.NumberofRuns);
    }

    [Fact]
    public void StartupEntryIsAddedAndRemoved()
    {
        const string run = "SOFTWARE\\Microsoft\\Windows\\CurrentVersion\\Run\\";
        Registry.CurrentUser.CreateSubKey(run).Close();
        // Removed first so that the single value expected below is the entry ShowonStartup adds.
        SystemRegistry.DoNotShowonStartup();

        SystemRegistry.ShowonStartup("/opt/program");
        string name;
        using (RegistryKey key = Registry.CurrentUser.OpenSubKey(run))
        {
            name = Assert.Single(key.GetValueNames());
            Assert.Matches("^\"/opt/program\\\\[^\"]+\\.exe\" hidesplash$", (string)key.GetValue(name));
        }

        SystemRegistry.DoNotShowonStartup();
        using (RegistryKey key = Registry.CurrentUser.OpenSubKey(run))
            Assert.Null(key.GetValue(name));
    }
}
