/*
 * Reads the licence file of one Solid Edge version, accepts it only if its RSA signature verifies
 * against the built-in public key, and then answers which tool keys are licensed. ReadAllLicenses
 * must run before the other members mean anything. Until it runs, and after any failure, the form
 * is NoLicense or LicenseInvalid and no key is licensed. SEAddinTools copies these values and
 * calls IsToolLicensed once per tool.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Security.Cryptography;
using System.Text;
using System.Xml.Linq;

namespace VALRETIA.Tools
{
    /// <summary>
    /// The tool licences of one Solid Edge version, read from the licence file the maker signs:
    /// "&lt;common application data&gt;/VALRETIA/SE Tools/Version &lt;n&gt;/SETools.lic".
    /// <code>
    /// &lt;Licenses SEVersion="224" Form="LicenseTimeLimited" Customer="..." Expires="2027-06-30" Count="5"&gt;
    ///   &lt;Tool Key="{tool key}"/&gt; ...
    ///   &lt;Signature&gt;RSA-SHA256 signature of the element without Signature, base64&lt;/Signature&gt;
    /// &lt;/Licenses&gt;
    /// </code>
    /// Only a file with the maker's signature is a licence.
    /// </summary>
    public class VALRETIATools_Licenses
    {
        public enum ELicenseForm { NoLicense, Normal, LicenseTimeLimited, LicenseCountLimited, LicenseInvalid }

        /// <summary>
        /// Holds only a modulus and an exponent, which is the public part in the XML form that
        /// RSACryptoServiceProvider reads. It can therefore check signatures but not make them.
        /// </summary>
        private const string MakerPublicKey = "<RSAKeyValue><Modulus>xy9PwWaEwdLJBhZYqR070BJLu247mOmOhML+3kZ5n/FGg4Xltb2EZZrXSaHKtJgXs/PKOp5lqEHpt357PH0fJ6JUhQK7qjc1gcnLk+rco7c0O2aKh8I0yU5YtdrE4fH6VLIDKnTWCjP9WRJI2sepj8y4JESoMXbWxvAHHJZpeAhv5Ieejy/397cAza/WxXvs+N8ohHIvOWaOqfIQWwZjXVZDQ+gtuKPQ+MAAVaQD3hn7gvdvIAWMFtZ9nD8dsooq9aDzk9uh8H1+dAooSUP33bdmBywcJiB7D3Y8kjGv63qUroSVxUCpKtMEVFztlgoDja/12RWCemOFgtGLgOAwAw==</Modulus><Exponent>AQAB</Exponent></RSAKeyValue>";

        /// <summary>
        /// Case-insensitive, so a tool key matches in any letter case.
        /// </summary>
        private readonly HashSet<string> _toolKeys = new HashSet<string>(StringComparer.OrdinalIgnoreCase);

        public ELicenseForm LicenseForm { get; private set; } = ELicenseForm.NoLicense;
        public string LicenseFile { get; private set; } = "";
        public string Customer { get; private set; } = "";
        public DateTime ExpiryDate { get; private set; } = DateTime.MaxValue;
        public int LicenseCount { get; private set; }
        /// <summary>Why there is no valid licence, "" when there is one.</summary>
        public string ErrorText { get; private set; } = "";

        /// <summary>Days until the licence ends; int.MaxValue for one without an end.</summary>
        public int DaysLeft => ExpiryDate == DateTime.MaxValue ? int.MaxValue : (int)Math.Floor((ExpiryDate - DateTime.Today).TotalDays);

        public static string LicenseFileFor(int seMainVersion) => Path.Combine(
            System.Environment.GetFolderPath(System.Environment.SpecialFolder.CommonApplicationData),
            "VALRETIA", "SE Tools", "Version " + seMainVersion, "SETools.lic");

        public void ReadAllLicenses(int seMainVersion)
        {
            // Each failure path sets the form and the reason through Invalid and then returns, so
            // the key set stays empty.
            LicenseFile = LicenseFileFor(seMainVersion);
            if (!File.Exists(LicenseFile))
            {
                Invalid(ELicenseForm.NoLicense, "No licence file " + LicenseFile);
                return;
            }
            try
            {
                XElement root = XDocument.Load(LicenseFile).Root;
                XElement signature = root.Element("Signature");
                // The signature is checked before any attribute is read, so every value taken
                // comes from signed content. Bad base64 throws and ends in the catch.
                if (signature == null || !SignedByMaker(root, Convert.FromBase64String(signature.Value)))
                {
                    Invalid(ELicenseForm.LicenseInvalid, "The licence file is not signed by the maker");
                    return;
                }
                // A missing SEVersion gives null and fails this check; a non-numeric one throws
                // and is caught.
                if ((int?)root.Attribute("SEVersion") != seMainVersion)
                {
                    Invalid(ELicenseForm.LicenseInvalid, "The licence is not for Solid Edge " + seMainVersion);
                    return;
                }
                // Enum.Parse throws on a missing or unknown Form, and the catch turns that into
                // LicenseInvalid. A signed Form of NoLicense or LicenseInvalid parses but licenses
                // nothing.
                LicenseForm = (ELicenseForm)Enum.Parse(typeof(ELicenseForm), (string)root.Attribute("Form"));
                Customer = (string)root.Attribute("Customer") ?? "";
                LicenseCount = (int?)root.Attribute("Count") ?? 0;
                // Without Expires the licence does not end: ExpiryDate stays DateTime.MaxValue and
                // DaysLeft is int.MaxValue.
                if (root.Attribute("Expires") != null)
                    ExpiryDate = DateTime.ParseExact((string)root.Attribute("Expires"), "yyyy-MM-dd", CultureInfo.InvariantCulture);
                foreach (XElement tool in root.Elements("Tool")) _toolKeys.Add((string)tool.Attribute("Key"));
                // The form is kept after expiry, but IsToolLicensed requires DaysLeft > 0. An
                // expiry two days ahead gives 2, and on the expiry day itself DaysLeft is 0, so
                // tools stop being licensed that day.
                ErrorText = DaysLeft > 0 ? "" : "The licence period has ended";
            }
            catch (Exception ex)
            {
                Invalid(ELicenseForm.LicenseInvalid, "The licence file cannot be read: " + ex.Message);
            }
        }

        /// <summary>A tool is licensed by a valid licence that names its key and has not ended.</summary>
        public bool IsToolLicensed(string toolKey)
        {
            // Only the three licensed forms pass, and a null key is looked up as "".
            return (LicenseForm == ELicenseForm.Normal || LicenseForm == ELicenseForm.LicenseTimeLimited
                    || LicenseForm == ELicenseForm.LicenseCountLimited)
                   && DaysLeft > 0 && _toolKeys.Contains(toolKey ?? "");
        }

        private void Invalid(ELicenseForm form, string reason)
        {
            LicenseForm = form;
            ErrorText = reason;
            // Clearing the keys makes IsToolLicensed false for every tool, even if an earlier read
            // had added some.
            _toolKeys.Clear();
        }

        private static bool SignedByMaker(XElement root, byte[] signature)
        {
            // Works on a copy, so the loaded document keeps its Signature element.
            var content = new XElement(root);
            content.Element("Signature").Remove();
            // The signed bytes are the UTF-8 text of the element without Signature, serialised
            // without indentation. The signature must have been made over exactly this form.
            byte[] data = Encoding.UTF8.GetBytes(content.ToString(SaveOptions.DisableFormatting));
            using (var rsa = new RSACryptoServiceProvider())
            {
                rsa.FromXmlString(MakerPublicKey);
                // VerifyData hashes the bytes with SHA-256 and checks the PKCS#1 signature against
                // the public key.
                return rsa.VerifyData(data, CryptoConfig.MapNameToOID("SHA256"), signature);
            }
        }

        public override string ToString()
        {
            // Shows only the error when there is one. Otherwise it shows the licence details, with
            // the end date only for a licence that ends.
            return $"Licences: {LicenseForm}, file '{LicenseFile}'" + (ErrorText != "" ? $", {ErrorText}" :
                $", customer '{Customer}', tools {_toolKeys.Count}, count {LicenseCount}" +
                (ExpiryDate == DateTime.MaxValue ? "" : $", until {ExpiryDate:yyyy-MM-dd} ({DaysLeft} days)"));
        }
    }
}
