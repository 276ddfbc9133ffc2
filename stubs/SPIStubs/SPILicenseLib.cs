// Stand-in for the maker's SPILicenseLib, which is not available: only the members this project
// calls. There is no licence or update server here, so the version check always refuses; the XML
// signing is real (an enveloped XML-DSig signature made with the given RSA key pair).
using System;
using System.Security.Cryptography;
using System.Security.Cryptography.Xml;
using System.Xml;
using SPIStdBaseLib;

namespace SPILicenseLib
{
    public sealed class SPILicense : IDisposable
    {
        private readonly SPIBase _Spi;

        public SPILicense(SPIBase spi)
        {
            _Spi = spi;
        }

        // Asks the update server for the latest version. No such server can be reached from this
        // stand-in, so the call always fails with an SPIException; updateAvailable is left False.
        public string ReportOnLatestVersion(ref bool updateAvailable, string version)
        {
            updateAvailable = false;
            throw new SPIException(_Spi, null, 0,
                "The update server is not available, so the latest version cannot be checked (this version: " + version + ").",
                SPIBase.EventSeverity.Error, SPIBase.EventCategory.GENERIC);
        }

        public void Dispose()
        {
        }
    }

    public static class SPICrypto
    {
        public sealed class Signing
        {
            // Returns the document with an enveloped RSA-SHA256 signature (and the public key in
            // KeyInfo) appended to its root element. rsaKeyPairXml is RSA.ToXmlString(True).
            public string SignXmlDocument(string xml, string rsaKeyPairXml)
            {
                if (xml == null) throw new ArgumentNullException(nameof(xml));
                if (string.IsNullOrEmpty(rsaKeyPairXml)) throw new ArgumentNullException(nameof(rsaKeyPairXml));
                var doc = new XmlDocument { PreserveWhitespace = true };
                doc.LoadXml(xml);
                using (var rsa = new RSACryptoServiceProvider())
                {
                    rsa.PersistKeyInCsp = false;
                    rsa.FromXmlString(rsaKeyPairXml);
                    var signed = new SignedXml(doc) { SigningKey = rsa };
                    signed.SignedInfo.SignatureMethod = SignedXml.XmlDsigRSASHA256Url;
                    var reference = new Reference("") { DigestMethod = SignedXml.XmlDsigSHA256Url };
                    reference.AddTransform(new XmlDsigEnvelopedSignatureTransform());
                    signed.AddReference(reference);
                    var keyInfo = new KeyInfo();
                    keyInfo.AddClause(new RSAKeyValue(rsa));
                    signed.KeyInfo = keyInfo;
                    signed.ComputeSignature();
                    doc.DocumentElement.AppendChild(doc.ImportNode(signed.GetXml(), true));
                }
                return doc.OuterXml;
            }
        }
    }
}
