namespace Belleria.Utilities.Entities
{
    /// <summary>
    /// Clase para certificado digital
    /// </summary>
    public class DigitalCertificate
    {
        private string _name;
        /// <summary>
        /// Nombre del certificado
        /// </summary>
        public string Name
        {
            get
            {
                return _name;
            }
            set
            {
                // A null value throws here. The check is case-sensitive, so a lowercase "cn="
                // keeps the whole string.
                if (value.Contains("CN="))
                {
                    // Keeps the text after the first "CN=" up to the next comma; for "CN=Ana Ruiz,
                    // O=Org, C=ES" the name becomes "Ana Ruiz".
                    int pFrom = value.IndexOf("CN=") + "CN=".Length;
                    string cleaned = value.Substring(pFrom);
                    int pTo = cleaned.IndexOf(",");
                    // With no following comma, everything after "CN=" is kept, e.g. "O=Org,
                    // CN=Ana" gives "Ana".
                    if (pTo != -1)
                        cleaned = cleaned.Substring(0, pTo);
                    _name = cleaned;
                }
                else
                {
                    _name = value;
                }
            }
        }

        private string _SerialNumber;
        /// <summary>
        /// Serial del certificado
        /// </summary>
        public string SerialNumber
        {
            get { return _SerialNumber; }
            set { _SerialNumber = value; }
        }

        private string _SystemFilePath;
        /// <summary>
        /// Archivo donde se ubica el certificado
        /// </summary>
        public string SystemFilePath
        {
            get { return _SystemFilePath; }
            set { _SystemFilePath = value; }
        }
        /// <summary>
        /// Propiedad que se activa si el certificado se gestiona desde un fichero
        /// </summary>
        public bool Stored
        {
            get
            {
                // A certificate counts as file-based whenever a non-empty path was set, even if
                // SerialNumber is also filled.
                if (!string.IsNullOrEmpty(_SystemFilePath))
                    return true;
                else
                    return false;
            }
        }

        /// <summary>
        /// Constructor de certificado digital
        /// </summary>
        /// <param name="serialNumber">Numero serial del certificado(Almacen certificados Windows)</param>
        /// <param name="name">nombre del certificado</param>
        public DigitalCertificate(string serialNumber, string name)
        {
            // Name must be set after any other state it depends on; passing a null name throws in
            // its setter.
            SerialNumber = serialNumber;
            Name = name;
        }

        /// <summary>
        /// Certificado digital 
        /// </summary>
        /// <param name="systemFilePath">fichero donde se gestiona el certificado pfx</param>
        public DigitalCertificate(string systemFilePath)
        {
            // Name and SerialNumber stay null for a file-based certificate; callers must not rely
            // on them here.
            SystemFilePath = systemFilePath;
        }
    }
}
