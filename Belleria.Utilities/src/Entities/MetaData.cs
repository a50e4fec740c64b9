using System.Collections;

namespace Belleria.Utilities.Entities
{
    /// <summary>
    /// Clase para metadatos
    /// </summary>
    public class MetaData
    {
        /// <summary>
        /// Campo de lista de hashtable de info de metada
        /// </summary>
        Hashtable info = new Hashtable();

        /// <summary>
        /// Propiedad tabla de metadatos
        /// </summary>
        public System.Collections.Hashtable Info
        {
            // Returns the live table, so entries added through it also appear in the named
            // properties below, and the reverse.
            get
            {
                return info;
            }
            // Replacing the table drops every entry set so far; a null table makes every property
            // below throw on access.
            set
            {
                this.info = value;
            }
        }

        /// <summary>
        /// Propiedad que establece el autor en la tabla de metadatos
        /// </summary>
        public string Author
        {
            // Yields null when the key was never set.
            get { return (string)Info["Author"]; }
            set { Info["Author"] = value; }
        }

        /// <summary>
        /// Propiedad que establece el titulo en la tabla de metadatos
        /// </summary>
        public string Title
        {
            get { return (string)Info["Title"]; }
            set { Info["Title"] = value; }
        }

        /// <summary>
        /// Propiedad que establece el subject en la tabla de metadatos
        /// </summary>
        public string Subject
        {
            get { return (string)Info["Subject"]; }
            set { Info["Subject"] = value; }
        }

        /// <summary>
        /// Propiedad que establece el keywords en la tabla de metadatos
        /// </summary>
        public string Keywords
        {
            get { return (string)Info["Keywords"]; }
            set { Info["Keywords"] = value; }
        }
        /// <summary>
        /// Propiedad que establece el creator en la tabla de metadatos
        /// </summary>
        public string Creator
        {
            get { return (string)Info["Creator"]; }
            set { Info["Creator"] = value; }
        }

        /// <summary>
        /// propiedad que establece el producer en la tabla de metadatos
        /// </summary>
        public string Producer
        {
            get { return (string)Info["Producer"]; }
            set { Info["Producer"] = value; }
        }
    }
}
