/*
 * Reads a PDF's Info dictionary into MetaData and reports whether the file has any signature
 * field. Sign loads the certificate from its pfx file or from the personal store by serial number,
 * builds a SHA-256 signer with a one-certificate chain, and adds a TSA client only when
 * TimeStamping is set. It then signs the document in memory once per requested page, or once
 * invisibly, feeding each pass's output into the next. Progress and errors go to textBoxDebug, and
 * any exception during signing turns into a false result.
 */
using Belleria.Utilities.Entities;
using Belleria.Utilities.Interfaces;
using iTextSharp.text;
using iTextSharp.text.pdf;
using iTextSharp.text.pdf.security;
using Org.BouncyCastle.Security;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Configuration;
using System.IO;
using System.Security.Cryptography.X509Certificates;
using System.Windows.Forms;

namespace Fd.Data
{
    /// <summary>
    /// Lectura de metadatos y firma de ficheros pdf
    /// </summary>
    public class PdfFileData : Belleria.Utilities.Interfaces.IPdfFile
    {
        /// <summary>
        /// Ancho y alto del rectángulo de la firma visible
        /// </summary>
        private const int AnchoFirma = 200, AltoFirma = 50;

        MetaData IPdfFile.GetMetadata(string systemFilePath, out bool isSigned)
        {
            // Failures to open the file are not caught here; the reader is closed in finally on
            // every other path.
            PdfReader reader = new PdfReader(systemFilePath);
            try
            {
                MetaData metaData = new MetaData();
                foreach (KeyValuePair<string, string> entrada in reader.Info)
                    metaData.Info[entrada.Key] = entrada.Value;
                // Any signature field, even one with a bad signature, counts as signed.
                isSigned = reader.AcroFields.GetSignatureNames().Count > 0;
                return metaData;
            }
            finally
            {
                reader.Close();
            }
        }

        bool IPdfFile.Sign(string inputFile, string outputFile, DigitalCertificate digitalCertificate, DigitalSign digitalSign, MetaData metadata, TextBox textBoxDebug, int posicionX, int posicionY, string paginas, bool TimeStamping)
        {
            try
            {
                Escribir(textBoxDebug, "Cargando el certificado...");
                // Stored means the certificate was given as a file path; otherwise it is looked up
                // by serial number and must exist in the store.
                X509Certificate2 certificado = digitalCertificate.Stored ? new X509Certificate2(digitalCertificate.SystemFilePath) : BuscarCertificado(digitalCertificate.SerialNumber);
                X509Certificate2Signature firma = new X509Certificate2Signature(certificado, "SHA-256");
                // The chain holds only the signing certificate, converted to the BouncyCastle type
                // iTextSharp expects.
                Org.BouncyCastle.X509.X509Certificate[] cadena = { DotNetUtilities.FromX509Certificate(certificado) };
                ITsaClient tsa = TimeStamping ? new TsaClientBouncyCastle(ConfigurationManager.AppSettings["TsaUrl"]) : null;

                // Una firma por página, cada una añadida tras la anterior para que las previas sigan siendo válidas.
                List<int> paginasFirma = new List<int>();
                // A visible sign turns "1, 3" into [1, 3], and an empty or non-numeric entry makes
                // int.Parse throw into the catch below. An invisible sign uses a single 0 as its
                // marker and ignores paginas.
                if (digitalSign.Visible)
                    foreach (string pagina in paginas.Split(','))
                        paginasFirma.Add(int.Parse(pagina.Trim()));
                else
                    paginasFirma.Add(0);

                byte[] documento = File.ReadAllBytes(inputFile);
                foreach (int pagina in paginasFirma)
                {
                    Escribir(textBoxDebug, pagina == 0 ? "Firmando de forma invisible..." : "Firmando la página " + pagina + "...");
                    MemoryStream salida = new MemoryStream();
                    // Append mode, the last argument, keeps earlier revisions untouched, so each
                    // earlier signature stays valid; the null temp file keeps the work in the
                    // MemoryStream.
                    PdfStamper stamper = PdfStamper.CreateSignature(new PdfReader(documento), salida, '\0', null, true);
                    // Info entries are written again on every pass, so the final revision carries
                    // them.
                    foreach (DictionaryEntry entrada in metadata.Info)
                        stamper.MoreInfo[(string)entrada.Key] = (string)entrada.Value;
                    PdfSignatureAppearance apariencia = stamper.SignatureAppearance;
                    apariencia.Reason = digitalSign.Reason;
                    apariencia.Contact = digitalSign.Contact;
                    apariencia.Location = digitalSign.Location;
                    if (pagina != 0)
                        apariencia.SetVisibleSignature(new iTextSharp.text.Rectangle(posicionX, posicionY, posicionX + AnchoFirma, posicionY + AltoFirma), pagina, null);
                    // The estimated size of 0 leaves the space reservation to iTextSharp; no CRL
                    // or OCSP data is embedded, and the token is added only when tsa is not null.
                    MakeSignature.SignDetached(apariencia, firma, cadena, null, null, tsa, 0, CryptoStandard.Cms);
                    // Each pass's output becomes the input of the next page's signature.
                    documento = salida.ToArray();
                }
                // The output is written only after every pass has succeeded.
                File.WriteAllBytes(outputFile, documento);
                Escribir(textBoxDebug, "Documento firmado: " + outputFile);
                return true;
            }
            catch (Exception ex)
            {
                // Any failure, including a certificate not found, bad page text or a TSA error, is
                // reported here and returned as false.
                Escribir(textBoxDebug, "Error al firmar: " + ex.Message);
                return false;
            }
        }

        /// <summary>
        /// Busca el certificado por su número de serie en el almacén personal del usuario actual
        /// </summary>
        /// <param name="serialNumber">Número de serie del certificado</param>
        /// <returns>Certificado encontrado</returns>
        private static X509Certificate2 BuscarCertificado(string serialNumber)
        {
            X509Store almacen = new X509Store(StoreName.My, StoreLocation.CurrentUser);
            almacen.Open(OpenFlags.ReadOnly);
            try
            {
                // validOnly is false, so certificates are matched regardless of validity; when
                // several match, the first one wins.
                X509Certificate2Collection encontrados = almacen.Certificates.Find(X509FindType.FindBySerialNumber, serialNumber, false);
                if (encontrados.Count == 0)
                    throw new ArgumentException("No se ha encontrado el certificado con número de serie " + serialNumber);
                return encontrados[0];
            }
            finally
            {
                almacen.Close();
            }
        }

        /// <summary>
        /// Añade una línea de texto a la caja de depuración
        /// </summary>
        private static void Escribir(TextBox textBoxDebug, string linea)
        {
            // Appends instead of replacing, so every step of a run stays visible in order.
            textBoxDebug.Text += linea + Environment.NewLine;
        }
    }
}
