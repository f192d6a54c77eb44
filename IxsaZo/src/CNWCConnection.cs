/*
 * Holds the settings of one named connection: a drive-style letter, a name, an access token and a
 * note, plus two flags linking it to a project. The token is kept only in encrypted form through
 * an AES helper, and the property decrypts it on each read. Custom ISerializable code writes and
 * reads the letter, name, encrypted token and note under fixed keys, so the token is stored as
 * ciphertext. CopyFromNWCConnectionObject copies every public setting between instances.
 */
using FOXDiag;
using FOXEnum;
using System;
using System.Reflection;
using System.Threading;
using System.Runtime.Serialization;
using FOXEncryption;

namespace IxsaZo
{
    /// <summary>
    /// Serialization goes through GetObjectData and the protected constructor, not field-by-field
    /// defaults.
    /// </summary>
    [Serializable()]
    public class CNWCConnection : ISerializable
    {
        private       CDiag          mobjDiag;
        /// <summary>
        /// Created in both constructors and disposed in the finalizer; without it AccessToken reads
        /// and writes empty text.
        /// </summary>
        private       CAESEncryption mobjEncryption;

        public CDiag Diag { get => mobjDiag; set => mobjDiag = value; }

        private const String mstrKEY_mstrLetter = "RPA_Letter";
        private       String mstrLetter = String.Empty;
        /// <summary>
        /// Stored and returned trimmed and upper-cased; the setter accepts exactly one letter A to
        /// Z, so " c " becomes "C", while "AB", "1" or "" become an empty string.
        /// </summary>
        public String Letter {
            get { return mstrLetter.Trim().ToUpper(); }
            set {
                value = value.Trim().ToUpper();
                switch (value) {
                    case "A":
                    case "B":
                    case "C":
                    case "D":
                    case "E":
                    case "F":
                    case "G": 
                    case "H": 
                    case "I": 
                    case "J": 
                    case "K": 
                    case "L": 
                    case "M": 
                    case "N": 
                    case "O": 
                    case "P": 
                    case "Q": 
                    case "R": 
                    case "S": 
                    case "T": 
                    case "U": 
                    case "V": 
                    case "W": 
                    case "X": 
                    case "Y": 
                    case "Z": 
                        break; 
                    default:
                        value = "";
                        break;
                }
                mstrLetter = value;
            }
        }

        private const String mstrKEY_mstrNWCName = "RPA_NWCName";
        private       String mstrNWCName = String.Empty;
        public String NWCName { get => mstrNWCName; set => mstrNWCName = value; }

        private const String mstrKEY_mstrAccessToken = "RPA_AccessToken";
        private       String mstrAccessToken = String.Empty;
        /// <summary>
        /// The backing field always holds ciphertext; each read decrypts it, and each write
        /// encrypts the new value.
        /// </summary>
        public String AccessToken {
            get {
                if (mobjEncryption != null) {
                    return mobjEncryption.Decrypt(mstrAccessToken);
                } else {
                    return "";
                }
            }
            set {
                if (mobjEncryption != null) {
                    mstrAccessToken = mobjEncryption.Encrypt(value);
                } else {
                    mstrAccessToken = "";
                }
            }
            
        }

        private const String mstrKEY_mstrNote = "RPA_Note";
        private       String mstrNote = String.Empty;
        public String Note { get => mstrNote; set => mstrNote = value; }
        
        /// <summary>
        /// These two project settings are not part of GetObjectData, so a deserialized object
        /// starts with false and an empty string for them.
        /// </summary>
        private Boolean mblnLinkedToProject;

        public Boolean LinkedToProject { get => mblnLinkedToProject; set => mblnLinkedToProject = value; }
        
        private String mstrLinkedProject = String.Empty;

        public String LinkedProject { get => mstrLinkedProject; set => mstrLinkedProject = value; }

        /// <summary>
        /// Writes the four persisted fields under their constant keys; the token is written as
        /// ciphertext straight from the backing field.
        /// </summary>
        public void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            if (info == null) {
                throw new System.ArgumentNullException("info");
            }
            info.AddValue(mstrKEY_mstrLetter, mstrLetter, mstrLetter.GetType());
            info.AddValue(mstrKEY_mstrNWCName, mstrNWCName, mstrNWCName.GetType());
            info.AddValue(mstrKEY_mstrAccessToken, mstrAccessToken, mstrAccessToken.GetType());
            info.AddValue(mstrKEY_mstrNote, mstrNote, mstrNote.GetType());
        }

        /// <summary>
        /// Reads entries by name, so unknown keys are skipped and a missing key leaves that field
        /// at its String.Empty initializer.
        /// </summary>
        protected CNWCConnection(SerializationInfo info, StreamingContext context)
        {
            if (info == null) {
                throw new System.ArgumentNullException("info");
            }
            foreach (SerializationEntry objItem in info) {
                switch (objItem.Name) {
                    case mstrKEY_mstrLetter:
                        mstrLetter = info.GetString(mstrKEY_mstrLetter);
                        break;
                    case mstrKEY_mstrNWCName:
                        mstrNWCName = info.GetString(mstrKEY_mstrNWCName);
                        break;
                    case mstrKEY_mstrAccessToken:
                        mstrAccessToken = info.GetString(mstrKEY_mstrAccessToken);
                        break;
                    case mstrKEY_mstrNote:
                        mstrNote = info.GetString(mstrKEY_mstrNote);
                        break;
                }
            }
            // Created after the fields are read; the token stays ciphertext until AccessToken is
            // read through this new helper.
            mobjEncryption = new CAESEncryption();
        }

        /// <summary>
        /// Creates the encryption helper first, so AccessToken can be set right after construction.
        /// </summary>
        public CNWCConnection()
        {
            try {
                mobjEncryption = new CAESEncryption();
                mstrLetter = "";
                mstrNWCName = "";
                mstrAccessToken = "";
                mstrNote = "";
            } catch (Exception ex) {
                if (mobjDiag != null && mobjDiag.IsTraceOn) {
                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Error: [" + ex.ToString() + "]", 0, 0, true, genmTraceLineColor.Red, true, false, -1);
                }
            }
        }

        /// <summary>
        /// Disposes the encryption helper when the object is collected.
        /// </summary>
        ~CNWCConnection()
        {
            int intThreadID = Thread.CurrentThread.ManagedThreadId;
            try {
                if (mobjEncryption != null) {
                    mobjEncryption.Dispose();
                    mobjEncryption = null;
                }
                mobjDiag = null;
            } catch (Exception ex) {
                if (mobjDiag != null && mobjDiag.IsTraceOn) {
                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Error: [" + ex.ToString() + "]", 0, 0, true, genmTraceLineColor.Red, true, false, intThreadID);
                }
            }
        }

        /// <summary>
        /// Returns false without changes for a null source; otherwise copies all six settings
        /// through the properties, so the letter is re-checked.
        /// </summary>
        public Boolean CopyFromNWCConnectionObject(CNWCConnection objSource)
        {
            int intThreadID = Thread.CurrentThread.ManagedThreadId;
            Boolean blnReturn = false;
            if (objSource == null) {
                return blnReturn;
            }
            try {
                Letter = objSource.Letter;
                NWCName = objSource.NWCName;
                // The token passes through the properties, decrypted from the source and
                // re-encrypted here, not copied as raw ciphertext.
                AccessToken = objSource.AccessToken;
                Note = objSource.Note;
                LinkedToProject = objSource.LinkedToProject;
                LinkedProject = objSource.LinkedProject;
                blnReturn = true;
            } catch (Exception ex) {
                if (mobjDiag != null && mobjDiag.IsTraceOn) {
                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod(), "Error: [" + ex.ToString() + "]", 0, 0, true, genmTraceLineColor.Red, true, false, intThreadID);
                }
            }
            return blnReturn;
        }

    }
}
