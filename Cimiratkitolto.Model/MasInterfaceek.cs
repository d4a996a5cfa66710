/*
 * Model types for outgoing e-mail and for the settings used when sending EFJ data. EmailAddress
 * and EmailAttachment check their arguments in their constructors and then expose read-only
 * properties, and a plain string converts implicitly to EmailAddress. Email bundles an
 * EmailMessage with a type, text, identifier and time, and can hold an IFeladojegyzek that is
 * fixed when the object is built. EfjKuldesBeallitas checks its target folder, creating it if
 * needed, before it runs the base class check. EmailCimBeallitasok is a bag of settable values
 * with no logic.
 */
using System;
using System.Net.Mail;
using System.IO;
using System.Security.Cryptography;

namespace Cimiratkitolto.Model
{
    public class EmailAddress
    {
        /// <summary>
        /// Only null is rejected, so an empty or malformed address is stored as given. DisplayName
        /// stays null when this constructor is used.
        /// </summary>
        public EmailAddress(string address)
        {
            if (address == null)
            {
                throw new ArgumentNullException("address");
            }

            Address = address;
        }

        /// <summary>
        /// Both arguments must be non-null, but an empty display name is accepted.
        /// </summary>
        public EmailAddress(string address, string displayName)  
        {
            if (address == null)
            {
                throw new ArgumentNullException("address");
            }

            if (displayName == null)
            {
                throw new ArgumentNullException("displayName");
            }

            Address = address;
            DisplayName = displayName;
        }

        public string Address { get; private set; }

        public string DisplayName { get; private set; }

        /// <summary>
        /// Lets a string be used wherever an EmailAddress is expected. A null string does not
        /// become a null EmailAddress: the constructor throws ArgumentNullException.
        /// </summary>
        public static implicit operator EmailAddress(string input)
        {
            return new EmailAddress(input); 
        }
    }

    public class EmailAttachment
    {
        public string FilePath { get; private set; }

        public string FileName { get; private set; }
       
        public byte[] AttachmentData { get; private set; }

        /// <summary>
        /// Leaves FilePath, FileName and AttachmentData all null, and the private setters give no
        /// later way to fill them.
        /// </summary>
        public EmailAttachment()
        {
        }

        /// <summary>
        /// Existence is checked before reading, so a missing file raises FileNotFoundException
        /// carrying the path. The whole file is read into memory here, so later changes on disk do
        /// not show up. FileName is the last path segment, for example a path ending in
        /// "\docs\a.pdf" gives "a.pdf".
        /// </summary>
        public EmailAttachment(string filePath)
        {
            if (filePath == null)
            {
                throw new ArgumentNullException("filePath");
            }

            if (!File.Exists(filePath))
            {
                throw new FileNotFoundException("Az állomány nem található", filePath);
            }

            AttachmentData = File.ReadAllBytes(filePath);
            FileName = Path.GetFileName(filePath);
            FilePath = filePath;
        }

        /// <summary>
        /// Never touches the disk. The path only supplies FileName and FilePath, so it need not
        /// point at an existing file.
        /// </summary>
        public EmailAttachment(string filePath, byte[] attachmentData)
        {
            if (filePath == null)
            {
                throw new ArgumentNullException("filePath");
            }

            if (attachmentData == null)
            {
                throw new ArgumentNullException("attachmentData");
            }            

            FileName = Path.GetFileName(filePath);
            FilePath = filePath;
            AttachmentData = attachmentData;
        }
    }

    /// <summary>
    /// Holds plain string settings and one bool, with no validation or defaults.
    /// </summary>
    public class EmailCimBeallitasok
    {
        public string feladoEFJ { get; set; }
        public string feladoSzallitasRendeles { get; set; }
        public string feladoTajekoztato { get; set; }
        public string feladoHibajelzes { get; set; }
        public string feladoUgyfelszolgalat { get; set; }

        public string cimzettEFJCc { get; set; }
        public string cimzettNemzetkoziEFJCc { get; set; }
        public string cimzettSzallitasRendelesCc { get; set; }
        public bool cimzettTajekoztatoMasolatFeladonak { get; set; }
        public string cimzettHibajelzesCc { get; set; }
        public string cimzettUgyfelRendelkezesCc { get; set; }
        public string cimzettUgyfelszolgalatCc { get; set; }
    }

    /// <summary>
    /// A nemzetkozi feladojegyzek kuldes parameterei.
    /// </summary>
    public class EfjKuldesBeallitas: BeallitasBase, ICloneable
    {
        public EfjCsatorna Csatorna { get; set; }
        /// <summary>
        /// Abban az esetben, hogyha a kuldendo EFJ-energia neve XYZ, akkor a programot
        /// CelMappa\YMD-HHmmss-XYZ-EFJ-energia.xml neven menti le.
        /// </summary>
        public string CelMappa { get; set; }

        /// <summary>
        /// EFJ XML-ben jelzesul szolgaal, hogy a bizonylat nyomtatasa megtortenik-e.
        /// </summary>
        public bool BizonylatNyomtatas { get; set; }

        /// <summary>
        /// Az EFJ automatikus kuldese.
        /// </summary>
        public bool EFJAutoKuldes { get; set; }

        /// <summary>
        /// Validation has a side effect: for a non-empty CelMappa that does not exist, it tries to
        /// create the directory, so the first check can leave a new folder on disk. Any exception
        /// from CreateDirectory, such as a bad path or missing permission, is caught and turned
        /// into false. The base class check runs only once the folder exists.
        /// </summary>
        public override bool IsValid()
        {
            if (string.IsNullOrEmpty(CelMappa)) return false;
            if (!Directory.Exists(CelMappa))
            {
                try
                {
                    Directory.CreateDirectory(CelMappa);
                }
                catch (Exception)
                {
                    return false;
                }
            }
 	        return base.IsValid();
        }

        /// <summary>
        /// Copies only the four properties declared in this class into a new instance.
        /// </summary>
        public object Clone()
        {
            return new EfjKuldesBeallitas
                       {
                           Csatorna = Csatorna,
                           CelMappa = CelMappa,
                           BizonylatNyomtatas = BizonylatNyomtatas,
                           EFJAutoKuldes = EFJAutoKuldes,
                       };
        }
    }

    public class Email : ICloneable
    {
        /// <summary>
        /// Assigned only in the constructor and readonly, so Feladojegyzek cannot change later. It
        /// is null when the constructor is called without an argument.
        /// </summary>
        private readonly IFeladojegyzek _jegyzek;
        #region WorkFlows
        /// <summary>
        /// This is a public field, not a property, and Clone does not carry it over.
        /// </summary>
        public IKuldesBefejezve KuldesBefejezodott;
        #endregion

        public Email(IFeladojegyzek feladoJegyzek = null)
        {
            _jegyzek = feladoJegyzek;
        }

        public EmailTipus Tipus { get; set; }
        public string Uzenet { get; set; }
        public Guid Azonosito { get; set; }
        public IFeladojegyzek Feladojegyzek
        {
            get { return _jegyzek; }
        }

        public string TipusDisplayText
        {
            get { return "EMAIL_TIPUS_" + Tipus.ToString(); }
        }
        public EmailMessage Message { get; set; }
        /// <summary>
        /// Reads Message on every access, so using this before Message is set throws
        /// NullReferenceException.
        /// </summary>
        public string sTo
        {
            get
            {
                return Message.PrintToAddress();
            }
        }
        public DateTime Idopont { get; set; }

        /// <summary>
        /// Builds the copy with new Email(null), so the clone has no Feladojegyzek and no
        /// KuldesBefejezodott. The other five properties are copied.
        /// </summary>
        public object Clone()
        {
            return new Email(null)
                       {
                           Azonosito = Azonosito,
                           Uzenet = Uzenet,
                           Message = Message,
                           Tipus = Tipus,
                           Idopont = Idopont
                       };
        }
    }
}
