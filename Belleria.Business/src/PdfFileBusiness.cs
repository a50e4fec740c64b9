/*
 * Reads PDF metadata and signs PDFs by forwarding every argument unchanged to the object returned
 * by Fd.Data.FactoryData.GetPdfFileData; the signed flag comes back through the out parameter.
 */
using Belleria.Utilities.Entities;
using Belleria.Utilities.Interfaces;

namespace Belleria.Business
{
    public class PdfFileBusiness : Belleria.Utilities.Interfaces.IPdfFile
    {

        MetaData IPdfFile.GetMetadata(string systemFilePath, out bool isSigned)
        {
            return Fd.Data.FactoryData.GetPdfFileData().GetMetadata(systemFilePath, out isSigned);
        }

        bool IPdfFile.Sign
        (
            string inputFile,
            string outputFile,
            Belleria.Utilities.Entities.DigitalCertificate digitalCertificate,
            Belleria.Utilities.Entities.DigitalSign digitalSign,
            Belleria.Utilities.Entities.MetaData metadata,
            System.Windows.Forms.TextBox textBoxDebug,
            int posicionX,
            int posicionY,
            string paginas,
            bool TimeStamping
        )
        {
            // Returns the data layer's result as is; the debug text box, position, page string and
            // time-stamping choice are passed on without checks here.
            return Fd.Data.FactoryData.GetPdfFileData().Sign(inputFile, outputFile, digitalCertificate, digitalSign, metadata, textBoxDebug, posicionX, posicionY, paginas, TimeStamping);
        }
    }
}
