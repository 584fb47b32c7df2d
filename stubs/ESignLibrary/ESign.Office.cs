// Stand-in for the outside library ESignLibrary (ESignLibrary.ESign, its Office members), which
// can't be had here. SignOfficeDocument adds an Office Open XML (OPC) digital signature to an
// .xlsx/.docx in place: the origin part, an XML-DSig signature part whose package Object holds a
// Manifest with the SHA-256 digest of every part (relationship parts through the OPC
// RelationshipTransform) and the signing time, and their relationships. It is written through
// System.IO.Packaging and SignedXml, since Mono has no PackageDigitalSignatureManager.Sign.
using System;
using System.Collections.Generic;
using System.IO;
using System.IO.Packaging;
using System.Linq;
using System.Security.Cryptography;
using System.Security.Cryptography.X509Certificates;
using System.Security.Cryptography.Xml;
using System.Xml;

namespace ESignLibrary
{
    public static partial class ESign
    {
        const string OriginRel = "http://schemas.openxmlformats.org/package/2006/relationships/digital-signature/origin";
        const string SignatureRel = "http://schemas.openxmlformats.org/package/2006/relationships/digital-signature/signature";
        const string RelsType = "application/vnd.openxmlformats-package.relationships+xml";
        const string Mdssi = "http://schemas.openxmlformats.org/package/2006/digital-signature";

        public static bool SignOfficeDocument(string path, X509Certificate2 cert)
        {
            // Mono writes the core properties part anew whenever it saves a package; saving once
            // first makes the bytes digested below the ones it writes again at the end.
            Package.Open(path, FileMode.Open, FileAccess.ReadWrite).Close();
            using (Package pkg = Package.Open(path, FileMode.Open, FileAccess.ReadWrite))
            {
                XmlDocument doc = new XmlDocument();
                XmlElement manifest = doc.CreateElement("Manifest", SignedXml.XmlDsigNamespaceUrl);
                foreach (PackagePart part in pkg.GetParts().ToList())
                {
                    if (part.ContentType == RelsType || part.ContentType.StartsWith("application/vnd.openxmlformats-package.digital-signature")) continue;
                    using (Stream s = part.GetStream(FileMode.Open, FileAccess.Read))
                        AddReference(manifest, part.Uri + "?ContentType=" + part.ContentType, s, null);
                    AddRelsReference(manifest, PackUriHelper.GetRelationshipPartUri(part.Uri), part.GetRelationships());
                }
                AddRelsReference(manifest, PackUriHelper.GetRelationshipPartUri(new Uri("/", UriKind.Relative)), pkg.GetRelationships());

                // SignatureTime, as OPC asks for, signed with the Manifest inside the package Object.
                XmlElement props = doc.CreateElement("SignatureProperties", SignedXml.XmlDsigNamespaceUrl);
                XmlElement prop = (XmlElement)props.AppendChild(doc.CreateElement("SignatureProperty", SignedXml.XmlDsigNamespaceUrl));
                prop.SetAttribute("Id", "idSignatureTime");
                prop.SetAttribute("Target", "#idPackageSignature");
                XmlElement time = (XmlElement)prop.AppendChild(doc.CreateElement("mdssi", "SignatureTime", Mdssi));
                time.AppendChild(doc.CreateElement("mdssi", "Format", Mdssi)).InnerText = "YYYY-MM-DDThh:mm:ssTZD";
                time.AppendChild(doc.CreateElement("mdssi", "Value", Mdssi)).InnerText = DateTime.UtcNow.ToString("yyyy-MM-ddTHH:mm:ssZ");
                XmlElement holder = doc.CreateElement("holder");
                holder.AppendChild(manifest);
                holder.AppendChild(props);

                SignedXml sx = new SignedXml(doc) { SigningKey = cert.GetRSAPrivateKey() };
                sx.Signature.Id = "idPackageSignature";
                sx.SignedInfo.SignatureMethod = SignedXml.XmlDsigRSASHA256Url;
                sx.AddObject(new DataObject { Id = "idPackageObject", Data = holder.ChildNodes });
                Reference r = new Reference("#idPackageObject") { Type = "http://www.w3.org/2000/09/xmldsig#Object", DigestMethod = SignedXml.XmlDsigSHA256Url };
                r.AddTransform(new XmlDsigC14NTransform());
                sx.AddReference(r);
                sx.KeyInfo.AddClause(new KeyInfoX509Data(cert));
                sx.ComputeSignature();

                PackageRelationship o = pkg.GetRelationshipsByType(OriginRel).FirstOrDefault();
                PackagePart origin;
                if (o == null)
                {
                    Uri ou = new Uri("/_xmlsignatures/origin.sigs", UriKind.Relative);
                    origin = pkg.CreatePart(ou, "application/vnd.openxmlformats-package.digital-signature-origin");
                    pkg.CreateRelationship(ou, TargetMode.Internal, OriginRel);
                }
                else origin = pkg.GetPart(PackUriHelper.ResolvePartUri(o.SourceUri, o.TargetUri));
                int n = 1;
                while (pkg.PartExists(new Uri("/_xmlsignatures/sig" + n + ".xml", UriKind.Relative))) n++;
                Uri su = new Uri("/_xmlsignatures/sig" + n + ".xml", UriKind.Relative);
                PackagePart sig = pkg.CreatePart(su, "application/vnd.openxmlformats-package.digital-signature-xmlsignature+xml");
                origin.CreateRelationship(su, TargetMode.Internal, SignatureRel);
                XmlDocument outDoc = new XmlDocument { PreserveWhitespace = true };
                outDoc.AppendChild(outDoc.ImportNode(sx.GetXml(), true));
                using (Stream s = sig.GetStream(FileMode.Create, FileAccess.Write)) outDoc.Save(s);
            }
            return true;
        }

        public static bool isSignedExcel(string path)
        {
            using (Package pkg = Package.Open(path, FileMode.Open, FileAccess.Read))
                foreach (PackageRelationship o in pkg.GetRelationshipsByType(OriginRel))
                {
                    Uri ou = PackUriHelper.ResolvePartUri(o.SourceUri, o.TargetUri);
                    if (pkg.PartExists(ou) && pkg.GetPart(ou).GetRelationshipsByType(SignatureRel).Any()) return true;
                }
            return false;
        }

        // A Manifest Reference: URI, optional transforms, SHA-256 digest of the data.
        static void AddReference(XmlElement manifest, string uri, Stream data, XmlElement transforms)
        {
            XmlDocument doc = manifest.OwnerDocument;
            XmlElement r = (XmlElement)manifest.AppendChild(doc.CreateElement("Reference", SignedXml.XmlDsigNamespaceUrl));
            r.SetAttribute("URI", uri);
            if (transforms != null) r.AppendChild(transforms);
            ((XmlElement)r.AppendChild(doc.CreateElement("DigestMethod", SignedXml.XmlDsigNamespaceUrl))).SetAttribute("Algorithm", SignedXml.XmlDsigSHA256Url);
            using (SHA256 sha = SHA256.Create())
                r.AppendChild(doc.CreateElement("DigestValue", SignedXml.XmlDsigNamespaceUrl)).InnerText = Convert.ToBase64String(sha.ComputeHash(data));
        }

        // A relationship part is signed as the OPC RelationshipTransform gives it: the chosen
        // relationships (all but the signature origin) sorted by Id, TargetMode written out, then
        // canonical XML.
        static void AddRelsReference(XmlElement manifest, Uri relsUri, PackageRelationshipCollection rels)
        {
            List<PackageRelationship> chosen = rels.Where(x => x.RelationshipType != OriginRel).OrderBy(x => x.Id, StringComparer.Ordinal).ToList();
            if (chosen.Count == 0) return;
            XmlDocument doc = manifest.OwnerDocument;
            XmlElement transforms = doc.CreateElement("Transforms", SignedXml.XmlDsigNamespaceUrl);
            XmlElement tr = (XmlElement)transforms.AppendChild(doc.CreateElement("Transform", SignedXml.XmlDsigNamespaceUrl));
            tr.SetAttribute("Algorithm", "http://schemas.openxmlformats.org/package/2006/RelationshipTransform");
            ((XmlElement)transforms.AppendChild(doc.CreateElement("Transform", SignedXml.XmlDsigNamespaceUrl))).SetAttribute("Algorithm", SignedXml.XmlDsigC14NTransformUrl);

            XmlDocument t = new XmlDocument();
            string ns = "http://schemas.openxmlformats.org/package/2006/relationships";
            XmlElement root = (XmlElement)t.AppendChild(t.CreateElement("Relationships", ns));
            foreach (PackageRelationship x in chosen)
            {
                ((XmlElement)tr.AppendChild(doc.CreateElement("mdssi", "RelationshipReference", Mdssi))).SetAttribute("SourceId", x.Id);
                XmlElement e = (XmlElement)root.AppendChild(t.CreateElement("Relationship", ns));
                e.SetAttribute("Id", x.Id);
                e.SetAttribute("Target", x.TargetUri.OriginalString);
                e.SetAttribute("TargetMode", x.TargetMode.ToString());
                e.SetAttribute("Type", x.RelationshipType);
            }
            XmlDsigC14NTransform c14n = new XmlDsigC14NTransform();
            c14n.LoadInput(t);
            AddReference(manifest, relsUri + "?ContentType=" + RelsType, (Stream)c14n.GetOutput(typeof(Stream)), transforms);
        }
    }
}
