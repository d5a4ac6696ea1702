using System;
using System.ComponentModel;
using System.Globalization;
using System.Windows.Forms;
using Microsoft.Win32;

partial class RegistryLicenseProvider
{
    /// <summary>
    /// Length of the trial, in days from the first use on this machine.
    /// </summary>
    private const int TrialDays = 15;
    private const string FirstUseValue = "FirstUse";

    /// <summary>
    /// True when the type's registry key holds, under an entry's licensee name, a text that
    /// KeyMatches that entry's licence value.
    /// </summary>
    private bool HasValidLicense(bool checkRegistry, Type type)
    {
        if (!checkRegistry)
            return false;
        using (RegistryKey key = GetKey(type.Name))
        {
            foreach (LicenseEntry entry in LicenseRegistry.Entries)
            {
                if (entry.LicensedType == type &&
                    KeyMatches(key.GetValue(entry.LicenseKey) as string, entry.LicenseValue))
                    return true;
            }
        }
        return false;
    }

    /// <summary>
    /// Runs the trial: records the first use, shows the trial notice with the days left and lets
    /// the caller go on only when the user continues while days remain. Anything else throws, so
    /// a refused trial stops the caller whatever allowExceptions says.
    /// </summary>
    private void HandleMissingLicense(Type type, object instance, bool allowExceptions)
    {
        int daysLeft;
        using (RegistryKey key = GetKey(type.Name))
        {
            string firstUse = key.GetValue(FirstUseValue) as string;
            if (firstUse == null)
            {
                firstUse = DateTime.Today.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture);
                key.SetValue(FirstUseValue, firstUse);
            }
            int used = (DateTime.Today - DateTime.ParseExact(firstUse, "yyyy-MM-dd", CultureInfo.InvariantCulture)).Days;
            // A first use in the future means the clock was turned back: the trial counts as over.
            daysLeft = used < 0 ? 0 : Math.Max(0, TrialDays - used);
        }

        DialogResult answer;
        using (TrialNoticeForm notice = new TrialNoticeForm(type.Name, daysLeft))
            answer = notice.ShowDialog();

        if (answer != DialogResult.OK || daysLeft == 0)
            throw new LicenseException(type, instance, daysLeft == 0
                ? "The trial period of " + type.Name + " is over."
                : "No licence for " + type.Name + ".");
    }
}
