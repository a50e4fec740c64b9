// Stand-in de un servidor de sellos de tiempo RFC 3161, solo para pruebas en esta máquina: escucha en la
// dirección local que se le da, crea al arrancar su propia clave y su certificado de sellado, y responde
// cada petición con una respuesta de sello de tiempo real generada por BouncyCastle.
using Org.BouncyCastle.Asn1.X509;
using Org.BouncyCastle.Crypto;
using Org.BouncyCastle.Crypto.Generators;
using Org.BouncyCastle.Crypto.Operators;
using Org.BouncyCastle.Math;
using Org.BouncyCastle.Security;
using Org.BouncyCastle.Tsp;
using Org.BouncyCastle.Utilities.Collections;
using Org.BouncyCastle.X509;
using System;
using System.IO;
using System.Net;

namespace Belleria.Stubs.TsaServer
{
    /// <summary>
    /// Servidor de sellos de tiempo de pruebas
    /// </summary>
    public static class Program
    {
        /// <summary>
        /// Arranca el servidor en la dirección dada (por defecto http://127.0.0.1:8321/) y atiende peticiones hasta que se cierra
        /// </summary>
        /// <param name="args">Prefijo HTTP local donde escuchar</param>
        public static void Main(string[] args)
        {
            string prefijo = args.Length > 0 ? args[0] : "http://127.0.0.1:8321/";
            RsaKeyPairGenerator generadorClaves = new RsaKeyPairGenerator();
            generadorClaves.Init(new KeyGenerationParameters(new SecureRandom(), 2048));
            AsymmetricCipherKeyPair claves = generadorClaves.GenerateKeyPair();

            X509Name nombre = new X509Name("CN=Sellos de tiempo de pruebas");
            X509V3CertificateGenerator generadorCertificado = new X509V3CertificateGenerator();
            generadorCertificado.SetSerialNumber(BigInteger.One);
            generadorCertificado.SetIssuerDN(nombre);
            generadorCertificado.SetSubjectDN(nombre);
            generadorCertificado.SetNotBefore(DateTime.UtcNow.AddDays(-1));
            generadorCertificado.SetNotAfter(DateTime.UtcNow.AddYears(1));
            generadorCertificado.SetPublicKey(claves.Public);
            generadorCertificado.AddExtension(X509Extensions.ExtendedKeyUsage, true, new ExtendedKeyUsage(KeyPurposeID.id_kp_timeStamping));
            X509Certificate certificado = generadorCertificado.Generate(new Asn1SignatureFactory("SHA256WithRSA", claves.Private));

            TimeStampTokenGenerator generadorSellos = new TimeStampTokenGenerator(claves.Private, certificado, TspAlgorithms.Sha256, "1.3.6.1.4.1.0.1");
            generadorSellos.SetCertificates(CollectionUtilities.CreateStore(new[] { certificado }));
            TimeStampResponseGenerator generadorRespuestas = new TimeStampResponseGenerator(generadorSellos, TspAlgorithms.Allowed);

            HttpListener servidor = new HttpListener();
            servidor.Prefixes.Add(prefijo);
            servidor.Start();
            Console.WriteLine("Escuchando en " + prefijo);
            for (long serie = 1; ; serie++)
            {
                HttpListenerContext contexto = servidor.GetContext();
                MemoryStream peticion = new MemoryStream();
                contexto.Request.InputStream.CopyTo(peticion);
                TimeStampResponse respuesta = generadorRespuestas.Generate(new TimeStampRequest(peticion.ToArray()), BigInteger.ValueOf(serie), DateTime.UtcNow);
                byte[] datos = respuesta.GetEncoded();
                contexto.Response.ContentType = "application/timestamp-reply";
                contexto.Response.OutputStream.Write(datos, 0, datos.Length);
                contexto.Response.Close();
            }
        }
    }
}
