/*
 * Tests drive the metadata and signing jobs through FactoryBusiness, using PDFs built on the fly
 * by CrearPdf and a test certificate that the CertificadoEnAlmacen fixture puts into the current
 * user's personal store. xUnit builds that fixture once for the whole class, hands it to the
 * constructor, and calls its Dispose after the last test, which removes the certificate from the
 * store. After signing, each output is reopened with iTextSharp in Verificar, which asserts that
 * every signature verifies before the test checks pages, positions, reasons or timestamps. The
 * timestamp test starts the local TSA stub under mono at the configured TsaUrl and kills it when
 * done.
 */
using Belleria.Business;
using Belleria.Utilities.Entities;
using Belleria.Utilities.Interfaces;
using iTextSharp.text;
using iTextSharp.text.pdf;
using System;
using System.Collections.Generic;
using System.Configuration;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Security.Cryptography.X509Certificates;
using System.Windows.Forms;
using Xunit;

namespace Belleria.Tests
{
    /// <summary>
    /// Certificado de prueba instalado con su clave en el almacén personal mientras duran las pruebas
    /// </summary>
    public sealed class CertificadoEnAlmacen : IDisposable
    {
        /// <summary>
        /// The pfx sits next to the test assembly; its path loads Certificado and also serves
        /// directly as a file-based certificate in several tests.
        /// </summary>
        public readonly string Ruta = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "firma.pfx");
        public readonly X509Certificate2 Certificado;

        public CertificadoEnAlmacen()
        {
            Certificado = new X509Certificate2(Ruta);
            // The external certmgr tool imports the pfx with its key into the My store;
            // WaitForExit makes the import finish before the store Add below and before any test
            // runs.
            Process.Start("certmgr", "-importKey -c -p \"\" My \"" + Ruta + "\"").WaitForExit();
            Almacen(almacen => almacen.Add(Certificado));
        }

        /// <summary>
        /// Runs once after all tests in the class and removes the certificate that the constructor
        /// added.
        /// </summary>
        public void Dispose()
        {
            Almacen(almacen => almacen.Remove(Certificado));
        }

        /// <summary>
        /// Opens the current user's personal store read-write, runs the given action on it, then
        /// closes the store.
        /// </summary>
        private static void Almacen(Action<X509Store> accion)
        {
            X509Store almacen = new X509Store(StoreName.My, StoreLocation.CurrentUser);
            almacen.Open(OpenFlags.ReadWrite);
            accion(almacen);
            almacen.Close();
        }
    }

    /// <summary>
    /// Trabajos de Belleria a través de FactoryBusiness, como los llama el ejemplo
    /// </summary>
    public class PdfFileTests : IClassFixture<CertificadoEnAlmacen>
    {
        private readonly CertificadoEnAlmacen _almacen;
        /// <summary>
        /// xUnit creates a new instance of the class for each test, so this box starts empty every
        /// time; it gathers only that test's Sign messages, which serve as the assertion message.
        /// </summary>
        private readonly TextBox _textBoxDebug = new TextBox { Multiline = true };
        private readonly IPdfFile _pdfFile = FactoryBusiness.GetPdfFileBusiness();

        public PdfFileTests(CertificadoEnAlmacen almacen)
        {
            _almacen = almacen;
        }

        [Fact]
        public void ListaLosCertificadosDelUsuario()
        {
            // Single fails unless the fixture's serial number appears exactly once among the
            // listed certificates.
            DigitalCertificate certificado = FactoryBusiness.GetDigitalCertificateBusiness().GetAllDigitalCertificates()
                .Single(c => c.SerialNumber == _almacen.Certificado.SerialNumber);
            Assert.Equal("Ana Ruiz", certificado.Name);
        }

        [Fact]
        public void LeeLosMetadatosYSiEstaFirmado()
        {
            bool firmado;
            MetaData metaData = _pdfFile.GetMetadata(CrearPdf(1), out firmado);
            // CrearPdf sets exactly these five values; Producer is filled in by iTextSharp, so the
            // test only checks that it is present.
            Assert.Equal(new[] { "Ana", "Contrato", "Prueba", "firma", "Belleria" },
                new[] { metaData.Author, metaData.Title, metaData.Subject, metaData.Keywords, metaData.Creator });
            Assert.NotNull(metaData.Producer);
            Assert.False(firmado);
        }

        [Fact]
        public void FirmaVisibleEnDosPaginasConCertificadoDelAlmacen()
        {
            // GetTempFileName creates an empty file, and Sign overwrites it with the signed
            // output.
            string salida = Path.GetTempFileName();
            MetaData metaData = new MetaData();
            metaData.Title = "Firmado";
            // The certificate is found in the store by serial number; the space in "1, 3" is
            // trimmed by Sign, which gives one visible signature each on pages 1 and 3.
            Assert.True(_pdfFile.Sign(CrearPdf(3), salida, new DigitalCertificate(_almacen.Certificado.SerialNumber, "Ana"),
                new DigitalSign("Conforme", "ana@example.com", "Madrid", true), metaData, _textBoxDebug, 100, 200, "1, 3", false), _textBoxDebug.Text);

            AcroFields campos = Verificar(salida);
            IList<string> firmas = campos.GetSignatureNames();
            // The first value of each field position is read as the page, so the signatures must
            // appear in signing order, 1 then 3.
            Assert.Equal(new[] { 1f, 3f }, firmas.Select(nombre => campos.GetFieldPositions(nombre)[0]));
            // The next two values are the lower-left corner, which must equal the posicionX and
            // posicionY passed in.
            Assert.Equal(new[] { 100f, 200f }, campos.GetFieldPositions(firmas[0]).Skip(1).Take(2));
            Assert.Equal("Conforme", campos.VerifySignature(firmas[0]).Reason);
            bool firmado;
            // The Title passed in the metadata must reach the output's Info, and the output must
            // now be reported as signed.
            Assert.Equal("Firmado", _pdfFile.GetMetadata(salida, out firmado).Title);
            Assert.True(firmado);
        }

        [Fact]
        public void FirmaInvisibleConCertificadoDeFichero()
        {
            string salida = Path.GetTempFileName();
            // The signature is invisible, so Sign ignores "1,2" and adds exactly one signature.
            Assert.True(_pdfFile.Sign(CrearPdf(2), salida, new DigitalCertificate(_almacen.Ruta),
                new DigitalSign("Conforme", "ana@example.com", "Madrid", false), new MetaData(), _textBoxDebug, 100, 200, "1,2", false), _textBoxDebug.Text);
            Assert.Single(Verificar(salida).GetSignatureNames());
        }

        [Fact]
        public void UnFicheroQueNoExisteDaFalsoYUnMensaje()
        {
            // The input file does not exist, so Sign catches the failure, logs an "Error al
            // firmar" line and returns false.
            Assert.False(_pdfFile.Sign("no-existe.pdf", Path.GetTempFileName(), new DigitalCertificate(_almacen.Ruta),
                new DigitalSign("Conforme", "", "", false), new MetaData(), _textBoxDebug, 0, 0, "", false));
            Assert.Contains("Error", _textBoxDebug.Text);
        }

        [Fact]
        public void FirmaConSelloDeTiempoDelServidorConfigurado()
        {
            // The stub listens on the same TsaUrl setting that Sign reads when TimeStamping is
            // true.
            ProcessStartInfo inicio = new ProcessStartInfo("mono", "TsaServer.exe " + ConfigurationManager.AppSettings["TsaUrl"]);
            inicio.WorkingDirectory = AppDomain.CurrentDomain.BaseDirectory;
            inicio.UseShellExecute = false;
            inicio.RedirectStandardOutput = true;
            using (Process servidor = Process.Start(inicio))
            {
                try
                {
                    // Blocks until the stub prints its listening line, so the server is accepting
                    // requests before Sign calls it.
                    servidor.StandardOutput.ReadLine();
                    string salida = Path.GetTempFileName();
                    Assert.True(_pdfFile.Sign(CrearPdf(1), salida, new DigitalCertificate(_almacen.Ruta),
                        new DigitalSign("Conforme", "", "", false), new MetaData(), _textBoxDebug, 0, 0, "", true), _textBoxDebug.Text);
                    AcroFields campos = Verificar(salida);
                    PdfPkcs7 firma = campos.VerifySignature(campos.GetSignatureNames().Single());
                    // A timestamp from within the last five minutes must come from this run;
                    // VerifyTimestampImprint checks that the token covers this signature.
                    Assert.True(firma.TimeStampDate > DateTime.Now.AddMinutes(-5));
                    Assert.True(firma.VerifyTimestampImprint());
                }
                finally
                {
                    // The stub loops forever, so it is killed in finally even when an assertion
                    // fails.
                    servidor.Kill();
                }
            }
        }

        /// <summary>
        /// Crea un pdf con el número de páginas dado y metadatos conocidos
        /// </summary>
        private static string CrearPdf(int paginas)
        {
            string ruta = Path.GetTempFileName();
            Document documento = new Document();
            // Metadata is added to the document before Open.
            PdfWriter.GetInstance(documento, new FileStream(ruta, FileMode.Create));
            documento.AddAuthor("Ana");
            documento.AddTitle("Contrato");
            documento.AddSubject("Prueba");
            documento.AddKeywords("firma");
            documento.AddCreator("Belleria");
            documento.Open();
            // Each pass calls NewPage and then adds a paragraph, so CrearPdf(3) yields three pages
            // labeled 1 to 3.
            for (int pagina = 1; pagina <= paginas; pagina++)
            {
                documento.NewPage();
                documento.Add(new Paragraph("Página " + pagina));
            }
            documento.Close();
            return ruta;
        }

        /// <summary>
        /// Comprueba que cada firma del pdf es válida y devuelve sus campos
        /// </summary>
        private static AcroFields Verificar(string ruta)
        {
            AcroFields campos = new PdfReader(ruta).AcroFields;
            foreach (string nombre in campos.GetSignatureNames())
                Assert.True(campos.VerifySignature(nombre).Verify(), nombre);
            return campos;
        }
    }
}
