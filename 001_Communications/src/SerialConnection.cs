/*
 * Grants or refuses component licences for the serial types through the standard LicenseProvider
 * mechanism. GetLicense picks a path by usage mode. At runtime it reads a saved key from the
 * licence context, then falls back to checks for a web request or a matching interactive domain.
 * At design time it asks HasValidLicense and records an empty saved key, and that empty key is
 * what later unlocks the runtime path. Granted licences are RuntimeLicense objects, KeyMatches
 * tests a header against a mask pattern, and LicenseRegistry holds a static table of type-to-key
 * entries.
 */
using System;
using System.Reflection;
using System.Web;
using System.Windows.Forms;
using Microsoft.Win32;
using System.ComponentModel;
using Solrimex.Communications;

/// <summary>
/// One row of the licence table: the component type plus a key string and a value string.
/// </summary>
struct LicenseEntry
{
    internal Type LicensedType;
    internal string LicenseKey;
    internal string LicenseValue;
    internal LicenseEntry(Type licensedType, string licenseKey, string licenseValue)
    {
        LicensedType = licensedType;
        LicenseKey = licenseKey;
        LicenseValue = licenseValue;
    }
}

class LicenseRegistry
{
    /// <summary>
    /// Both entries name SerialConnection with the same key and differ only in value, so a lookup
    /// by type or key alone yields two rows.
    /// </summary>
    internal static LicenseEntry[] Entries = {
           new LicenseEntry(typeof(SerialConnection),
               "LICENSEE_NAME_PLACEHOLDER",
               "LICENSE_VALUE_PLACEHOLDER_1"),
           new LicenseEntry(typeof(SerialConnection),
               "LICENSEE_NAME_PLACEHOLDER",
               "LICENSE_VALUE_PLACEHOLDER_2")
    };
}

#region Serial licence management classes.
/// <summary>
/// Licence object returned on every granting path of GetLicense; it holds no resources, so Dispose
/// is empty, and its key is a fixed string whatever the caller.
/// </summary>
class RuntimeLicense : License
{
    public override void Dispose()
    {
        
    }

    public override string LicenseKey
    {
        get { return "LICENSE_KEY_PLACEHOLDER"; }
    }
}

/// <summary>
/// License provider for the serial components. Licences are granted from
/// saved keys, when hosted in a web context, or on known developer machines.
/// </summary>
partial class RegistryLicenseProvider : LicenseProvider
{
    /// <summary>
    /// Opens or creates the registry key for the given type.
    /// </summary>
    private RegistryKey GetKey(string type)
    {
        try
        {
            // CreateSubKey opens each level if it exists and creates it otherwise, so the chain
            // also succeeds on first use.
            return Microsoft.Win32.Registry
                .LocalMachine.CreateSubKey("Software")
                .CreateSubKey("Solrimex")
                .CreateSubKey("Basic")
                .CreateSubKey(type);
        }
        catch (Exception e)
        {
            // A failure with a wrapped cause is rethrown as a SystemException carrying the inner
            // message and exception; any other failure is rethrown as it is.
            if (e.InnerException != null)
                throw new SystemException(e.InnerException.Message, e.InnerException);
            else
                throw e;
        }
    }


    /// <summary>
    /// This is our internal method for checking the running app context to
    /// sense what application type we are running.
    /// </summary>
    private bool IsInHTTPContext()
    {
        if (HttpContext.Current != null)
            return true;
        else
            return false;            
    }
		
    private bool IsInInteractiveDebugContext()
    {
        // True only for an interactive session whose domain name equals one of the two listed
        // names exactly, with case-sensitive comparison.
        if (SystemInformation.UserInteractive &&
            (SystemInformation.UserDomainName == "DEVDOMAIN" ||
            SystemInformation.UserDomainName == "BUILDDOMAIN"))
            return true;
        return false;
    }

    /// <summary>
    /// Compares a header against a mask of the same length, character by character: '#' accepts any
    /// character, '@' must equal a check digit derived from the header, and any other mask
    /// character must appear literally. Null on either side or a length mismatch fails at once.
    /// </summary>
    private static bool KeyMatches(string header, String password)
    {
        if (password == null || header == null)
            return false;
        if (header.Length != password.Length)
            return false;
        for (int i = 0; i < password.Length; i++)
        {
            char maskChar = password[i];
            char expected;
            if (maskChar == '#')
            {
                expected = header[i];
            }
            else if (maskChar == '@')
            {
                // The check digit folds, base-9 style modulo 5535151, the header characters at
                // every position whose mask is '#' or a digit, and it is recomputed for each '@'.
                // Example: mask "#@" with a header starting '7' gives checksum 7; at i=1, (7 %
                // 533) % 10 = 7, so header "77" matches.
                long checksum = 0;
                for (int j = 0; j < password.Length; j++)
                {
                    char current = password[j];
                    if (current == '#' || (current >= '0' && current <= '9'))
                        checksum = (checksum * 9 + header[j] - '0') % 5535151;
                }
                // The modulus depends on where the '@' sits in the mask, so two '@' positions can
                // require different digits.
                switch (i % 4)
                {
                    case 0:
                        expected = (char)((checksum % 129) % 10 + '0');
                        break;
                    case 1:
                        expected = (char)((checksum % 533) % 10 + '0');
                        break;
                    case 2:
                        expected = (char)((checksum % 653) % 10 + '0');
                        break;
                    default:                                
                        expected = (char)((checksum % 513) % 10 + '0');
                        break;
                }
            }
            else
            {
                expected = maskChar;
            }
            if (header[i] != expected)
                return false;
        }
        return true;
    }
    /// <summary>
    /// Override this method to retrieve a license for the instance.
    /// </summary>
    /// <param name="context">A LicenseContext filled out with the requested information.</param>
    public override License GetLicense(
        LicenseContext context, Type type, object instance, bool allowExceptions)
    {
        string key;

        // Runtime path: a saved key is looked up first without an assembly, then, outside a web
        // request, against the entry assembly.
        if (context.UsageMode == LicenseUsageMode.Runtime)
        {
            // Obtain any valid license keys.
            key = context.GetSavedLicenseKey(type, null); 
            if (key == null && !IsInHTTPContext())
            {
                key = context.GetSavedLicenseKey(type,
                    Assembly.GetEntryAssembly());
            }

            // An empty saved key is the marker written by the branches below and grants a licence
            // without further checks; a null key falls through.
            if (key == "")
                return new RuntimeLicense();

            if (IsInHTTPContext() && HasValidLicense(true, type))
            {
                // A grant inside a web request is recorded as an empty saved key, while the
                // interactive-domain grant below records nothing.
                context.SetSavedLicenseKey(type, "");
                return new RuntimeLicense();
            }
            if (IsInInteractiveDebugContext() && HasValidLicense(true, type))
            {
                return new RuntimeLicense();
            }
        }
        else
        {
            if (HasValidLicense(true, type))
            {
                context.SetSavedLicenseKey(type, "");
                return new RuntimeLicense();
            }
            // At design time the empty key is saved whether or not HasValidLicense succeeded.
            context.SetSavedLicenseKey(type, "");
        }

        // Every path that did not return a licence ends here, and the result is null once
        // HandleMissingLicense returns.
        HandleMissingLicense(type, instance, allowExceptions);

        return null;
    }
}
#endregion
