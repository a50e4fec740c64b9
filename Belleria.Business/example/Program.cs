using Belleria.Business;
using Belleria.Utilities.Entities;
using System;
using System.Collections;
using System.IO;
using System.Windows.Forms;

namespace Belleria.Example
{
    /// <summary>
    /// Ejemplo de consola que hace la parte del programa de firma, solo a través de FactoryBusiness
    /// </summary>
    public static class Program
    {
        /// <summary>
        /// Lista los certificados, muestra los metadatos de un pdf o lo firma según los argumentos
        /// </summary>
        /// <param name="args">listar | metadatos fichero.pdf | firmar entrada.pdf salida.pdf certificado razón contacto ubicación x y páginas sello [Clave=Valor ...]</param>
        /// <returns>0 si todo ha ido bien</returns>
        public static int Main(string[] args)
        {
            switch (args.Length > 0 ? args[0] : "")
            {
                case "listar":
                    foreach (DigitalCertificate certificado in FactoryBusiness.GetDigitalCertificateBusiness().GetAllDigitalCertificates())
                        Console.WriteLine(certificado.SerialNumber + "\t" + certificado.Name);
                    return 0;
                case "metadatos":
                    bool firmado;
                    MetaData leidos = FactoryBusiness.GetPdfFileBusiness().GetMetadata(args[1], out firmado);
                    foreach (DictionaryEntry entrada in leidos.Info)
                        Console.WriteLine(entrada.Key + ": " + entrada.Value);
                    Console.WriteLine("Firmado: " + (firmado ? "sí" : "no"));
                    return 0;
                case "firmar":
                    // El certificado es un fichero .pfx si existe, si no el número de serie en el almacén personal.
                    DigitalCertificate elegido = File.Exists(args[3]) ? new DigitalCertificate(args[3]) : new DigitalCertificate(args[3], "");
                    MetaData metadatos = new MetaData();
                    for (int i = 11; i < args.Length; i++)
                        metadatos.Info[args[i].Split('=')[0]] = args[i].Substring(args[i].IndexOf('=') + 1);
                    TextBox textBoxDebug = new TextBox();
                    textBoxDebug.Multiline = true;
                    bool correcto = FactoryBusiness.GetPdfFileBusiness().Sign(args[1], args[2], elegido, new DigitalSign(args[4], args[5], args[6], args[9] != "invisible"), metadatos, textBoxDebug, int.Parse(args[7]), int.Parse(args[8]), args[9], args[10] == "si");
                    Console.Write(textBoxDebug.Text);
                    return correcto ? 0 : 1;
                default:
                    Console.WriteLine("Uso: listar | metadatos fichero.pdf | firmar entrada.pdf salida.pdf certificado razón contacto ubicación x y páginas|invisible sello(si|no) [Clave=Valor ...]");
                    return 2;
            }
        }
    }
}
