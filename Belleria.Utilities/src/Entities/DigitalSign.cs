namespace Belleria.Utilities.Entities
{
    /// <summary>
    /// Clase para firma digital
    /// </summary>
    public class DigitalSign
    {
        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="reason">Cadena del campo razon</param>
        /// <param name="contact">Cadena del campo contacto</param>
        /// <param name="location">Cadena del campo de ubicacion</param>
        /// <param name="visible">Boleana que indica si es visible</param>
        public DigitalSign(string reason, string contact, string location, bool visible)
        {
            // Values are stored as given, with no check for null or empty; a null location or
            // contact is kept as null.
            Contact = contact;
            Reason = reason;
            Location = location;
            // Only this flag distinguishes a visible signature from an invisible one; the text
            // fields are kept either way.
            Visible = visible;
        }

        private string _Reason;
        /// <summary>
        /// Texto de la razon de la firma digital
        /// </summary>
        public string Reason
        {
            // Plain backing-field property; callers may change the reason after construction.
            get { return _Reason; }
            set { _Reason = value; }
        }

        private string _Contact;
        /// <summary>
        /// Texto de contacto de firma digital
        /// </summary>
        public string Contact
        {
            get { return _Contact; }
            set { _Contact = value; }
        }

        private string _Location;
        /// <summary>
        /// Texto de ubicación de la firma digital
        /// </summary>
        public string Location
        {
            get { return _Location; }
            set { _Location = value; }
        }

        private bool _Visible;
        /// <summary>
        /// Boleana si es visible o no
        /// </summary>
        public bool Visible
        {
            get { return _Visible; }
            set { _Visible = value; }
        }
        
    }
}
