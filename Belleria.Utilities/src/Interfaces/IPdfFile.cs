using System;
using System.Utilities.Interfaces;
using Belleria.Utilities.Entities;
using System.Windows.Forms;

namespace Belleria.Utilities.Interfaces
{
    /// <summary>
    /// Enumeraciones de las posiciones de la firma
    /// </summary>
    [Flags]
    public enum PositionEnum
    {
        /// <summary>
        /// Members take the default values 0 to 3, so TopLeft is 0 and BottomRight equals TopRight
        /// | BottomLeft.
        /// </summary>
        TopLeft,TopRight,BottomLeft,BottomRight
    }

    /// <summary>
    /// Interfaz de gestion de pdf 
    /// </summary>
    public interface IPdfFile : IFluentInterface
    {
        /// <summary>
        /// Metodo que retorna metadatos en una lista a partir de su fichero, si esta firmado o no mediante parametro
        /// </summary>
        /// <param name="systemFilePath">Fichero del pdf</param>
        /// <param name="isSigned">Si esta firmado o no</param>
        /// <returns>Metadatos del fichero.</returns>
        MetaData GetMetadata(string systemFilePath, out bool isSigned);

        /// <summary>
        /// Metodo que firma el pdf segun parametros
        /// </summary>
        /// <param name="inputFile">Fichero original</param>
        /// <param name="outputFile">Fichero salida</param>
        /// <param name="digitalCertificate">Certificado digital</param>
        /// <param name="digitalSign">Firma digital visible o no con los datos</param>
        /// <param name="metadata">Metadatos del pdf</param>
        /// <param name="textBoxDebug">Cadena de texto con información</param>
        /// <param name="posicionX">Posición en el eje x de la firma</param>
        /// <param name="posicionY">Posición en el eje y de la firma</param>
        /// <param name="paginas">Cadena con las paginas donde deseamos la firma</param>
        /// <param name="TimeStamping">Boleano indicando si se usa Time Stamping</param>
        /// <returns>Boleano indicando estado de firmar el pdf</returns>
        bool Sign(string inputFile,
         string outputFile,
         DigitalCertificate digitalCertificate,
         DigitalSign digitalSign,
         MetaData metadata,
         TextBox textBoxDebug, int posicionX, int posicionY, string paginas, bool TimeStamping);
        
    }
}
