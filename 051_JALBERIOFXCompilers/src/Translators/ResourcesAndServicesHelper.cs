/*
 * Builds the byte buffers that describe a device's service configuration from a ServicesInfo:
 * address book entries per service, ISP mail phone numbers and SMTP servers, user/password pairs,
 * the location string and a packed retry byte. Alongside each buffer, the translators can append
 * four-byte reference records (offset, length, type) to a DBTable and bump a caller-owned counter
 * once per record. A running initOffset is advanced by each entry's size so every reference points
 * at where its field lands in the described layout. Address book translation also stamps
 * ExportIndex values on contacts and their properties.
 */
using System.Collections.Generic;
using System.Text;

using JALBERIO.Common.Items;
using JALBERIO.FX.Compilers.Displays;
using JALBERIO.Utilities.Converters;
using JALBERIO.Common.AddressBook;
using JALBERIO.Common.Services;
using JALBERIO.FX.Common.Database;
using JALBERIO.FX.Common;
using ByteArray = JALBERIO.FX.Common.Database.DBTable.ByteArray;

namespace JALBERIO.FX.Compilers.Translators
{
    /// <summary>
    /// Helper class to translate addressbook stuff for BACnet
    /// </summary>
    internal class ResourcesAndServicesHelper
    {
        /// <summary>
        /// Written as the password-id byte of every non-phone address book entry built by
        /// TranslateAddressBook.
        /// </summary>
        const byte PASSWORD_ID_RELATED = 255;
        /// <summary>
        /// Fixed value written at byte 2 of every phone number entry.
        /// </summary>
        const byte IN_FLAGS = 0;
        /// <summary>
        /// Fixed value written at byte 3 of every phone number entry.
        /// </summary>
        const byte OUT_FLAGS = 0;

        /// <summary>
        /// Source of the per-service objects, looked up by eServiceType, and of the address book;
        /// set once in the constructor.
        /// </summary>
        private ServicesInfo m_ServicesInfo;

        public ResourcesAndServicesHelper(ServicesInfo si)
        {
            m_ServicesInfo = si;
        }

        /// <summary>
        /// Packs both values into one byte: the interval in 5-second units is shifted into the bits
        /// above the low three, and the retry count is OR'd into the low bits.
        /// </summary>
        public byte GetRetryData(IParameter oRetryInterval, IParameter oNumberOfRetries)
        {
            // RetryInterval.-in Sec-
            // 5 secs are unit storage
            //
            // This will provide following values for "Retry Time" (in secs):
            // 000:   0
            // 001:   5
            // 010: 10
            // 011: 15
            // 100: 20
            // 101: 25
            // 110: 30
            // 111: 35

            byte bRetryInterval = oRetryInterval.GetValue<byte>();
            byte bNumberOfRetries = oNumberOfRetries.GetValue<byte>();

            // Integer division, so intervals that are not multiples of 5 round down, e.g. 17
            // becomes 3.
            bRetryInterval /= 5;

            // Example: interval 15 and 3 retries give 15/5 = 3, 3 << 3 = 24, 24 | 3 = 27.
            return (byte)((bRetryInterval << 3) | bNumberOfRetries);
        }

        /// <summary>
        /// Location ta a String type so we need to convert it in a ByteArray
        /// with the specified length
        /// </summary>
        public ByteArray TranslateLocationString(eServiceType serviceType)
        {
            // Stays empty when the service is missing or is not an IComunicationService.
            ByteArray aByteString = new ByteArray();

            IComunicationService oService = m_ServicesInfo.Services[serviceType] as IComunicationService;
            if (oService != null)
            {
                // The location is padded to Type.Length + 1 bytes by TranslateString.
                aByteString = TranslateString(oService.Location.Value.ToString(), oService.Location.Type.Length);
                // The location field gets export index 0 once it has been written.
                oService.Location.ExportIndex = 0;
            }

            return aByteString;
        }

        /// <summary>
        /// Helper function to translate a string in a ByteArray
        /// </summary>
        public ByteArray TranslateString(string s, int len)
        {
            // Result size is always len + 1 when the encoded string fits.
            ByteArray aByteString = new ByteArray();

            // A null string is treated as empty, so the result is all zero padding.
            if (s == null)
            {
                s = "";
            }

            aByteString.AddRange(BaseConverter.StringToByte(s));
            // Pads with zero bytes up to len + 1 in total, e.g. "abc" with len 8 gives 3 bytes
            // plus 6 zeros = 9; an encoded string longer than len + 1 makes the array size
            // negative and the allocation throws.
            aByteString.AddRange(new byte[len - aByteString.Count + 1]);

            return aByteString;
        }

        /// <summary>
        /// Walks every group and contact; each contact holding a property for serviceType becomes
        /// one entry and gets two consecutive export indexes (contact, then property), while other
        /// contacts get -1. Phone entries are a group byte plus a padded address; other services
        /// use fixed phoneNumberSize entries from TranslatePhoneNumber.
        /// </summary>
        public ByteArray TranslateAddressBook(eServiceType serviceType,
                                            bool omitContactName,
                                            short initOffset,
                                            DBTable referenceTable,
                                            int phoneNumberSize,
                                            ref byte numDisplayableParameter)
        {
            // Returned empty when the service or the address book is null.
            ByteArray aDescriptionBuffer = new ByteArray();
            short index = 0;
            IService oService = m_ServicesInfo.Services[serviceType];


            if (oService != null)
            {
                IContactProperty oContactProperty;
                ByteArray aContactBuffer;
                string sContactName;

                // Numbering starts at 1, so two matching contacts get indexes 1, 2 and 3, 4.
                ++index;
                
                if (m_ServicesInfo.AddressBook != null)
                {
                    foreach (IGroup oGroup in m_ServicesInfo.AddressBook.Groups)
                    {
                        foreach (IContact oContact in oGroup.Contacts)
                        {
                            oContactProperty = oContact.GetProperty(serviceType);
                            if (oContactProperty != null)
                            {
                                oContact.ExportIndex = index++;
                                oContactProperty.ExportIndex = index++;

                                if (serviceType == eServiceType.Phone)
                                {
                                    // in case of IP TEL we do not have a contact name in the description
                                    // so we use the space to export the address
                                    if (referenceTable != null)
                                    {
                                        // The reference skips the leading group byte (initOffset +
                                        // 1) and covers the padded address of Type.Length + 1
                                        // bytes.
                                        referenceTable.AddBytes("Contact Address " + initOffset, TranslateReference(
                                                                (short)(initOffset + 1),
                                                                oContactProperty.Type.Length + 1,
                                                                eParameterType.String,
                                                                ref numDisplayableParameter));
                                    }

                                    // Built directly here rather than through
                                    // TranslatePhoneNumber, so no password id or flag bytes are
                                    // written.
                                    aContactBuffer = new ByteArray();
                                    aContactBuffer.Add((byte)oGroup.Index);
                                    aContactBuffer.AddRange(TranslateString(oContactProperty.Address,
                                                                        oContactProperty.Type.Length));
                                    // IP telephone entries are one group byte plus a string of
                                    // length + 1, so the next entry starts length + 2 bytes later.
                                    initOffset += (short)(oContactProperty.Type.Length + 2);
                                }
                                else
                                {
                                    if (referenceTable != null)
                                    {
                                        // The reference points past the four header bytes to the
                                        // address area, which spans bytes 4 to 19 of the entry,
                                        // hence 16.
                                        referenceTable.AddBytes("Contact Address " + initOffset, TranslateReference(
                                                                (short)(initOffset + 4),
                                                                16,
                                                                eParameterType.String,
                                                                ref numDisplayableParameter));
                                    }

                                    // With omitContactName set an empty name is passed on, so
                                    // nothing is copied into the name area at byte 20.
                                    sContactName = oContact.Name;
                                    if (omitContactName)
                                    {
                                        sContactName = "";
                                    }

                                    aContactBuffer = TranslatePhoneNumber((byte)oGroup.Index,
                                                                        PASSWORD_ID_RELATED,
                                                                        sContactName,
                                                                        oContactProperty.Address,
                                                                        phoneNumberSize);

                                    // Entries of other services all occupy phoneNumberSize bytes,
                                    // independent of the address length.
                                    initOffset += (short)phoneNumberSize;
                                }

                                // Entries are appended in group then contact order, the same order
                                // in which initOffset advances.
                                aDescriptionBuffer.AddRange(aContactBuffer);
                            }
                            else
                            {
                                // contact not for this service so we must not write it
                                oContact.ExportIndex = -1;
                            }
                        }
                    }
                }
            }

            return aDescriptionBuffer;
        }

        /// <summary>
        /// This function is used to translate the mail phone numbers and the mail servers of oIspAccessParam
        /// </summary>
        public void TranslateMailAddressBook(IParameter oIspAccessParam,
                                            ByteArray aMailAddressBookDesc,
                                            ByteArray aMailServerDesc,
                                            short initOffset,
                                            DBTable referenceTable,
                                            int phoneNumberSize,
                                            ref byte numDisplayableParameter)
        {
            // Password ids start at the number of nested parameters and grow by one per child,
            // e.g. three children get 3, 4 and 5.
            byte bNameOfIspIndex = (byte)oIspAccessParam.NestedParameters.Count;
            IParameter oNetrForMail;
            ByteArray aPhoneNumberBuffer;
            // First pass: field 0 of each child holds the phone number, turned into a group-0
            // entry with an empty contact name.
            foreach (IParameter oChild in oIspAccessParam.NestedParameters)
            {
                oNetrForMail = (IParameter)oChild.Fields[0];

                aPhoneNumberBuffer = TranslatePhoneNumber(0,
                                                        bNameOfIspIndex,
                                                        "",
                                                        oNetrForMail.Value.ToString(),
                                                        phoneNumberSize);
                if (referenceTable != null)
                {
                    // Points past the four header bytes of the entry to the address.
                    referenceTable.AddBytes("Mail Phone Number" + initOffset, TranslateReference(
                                            (short)(initOffset + 4),
                                            oNetrForMail.Type.Length + 1,
                                            eParameterType.String,
                                            ref numDisplayableParameter));
                    // The offset only advances when references are written, since nothing else
                    // reads it.
                    initOffset += (short)phoneNumberSize;
                }

                aMailAddressBookDesc.AddRange(aPhoneNumberBuffer);
                // take care of index
                bNameOfIspIndex++;
            }

            IParameter oMailServer;
            // Second pass over the same children; the server strings follow the phone entries, so
            // initOffset carries on from where the first pass left it.
            foreach (IParameter oChild in oIspAccessParam.NestedParameters)
            {
                // first we retrieve the string that defines the ctml_mailserver
                oMailServer = (IParameter)oChild.Fields[2];
                if (referenceTable != null)
                {
                    // Server entries have no header, so the reference points at initOffset itself.
                    referenceTable.AddBytes("SMTP Server" + initOffset, TranslateReference(
                                            initOffset,
                                            oMailServer.Type.Length + 1,
                                            eParameterType.String,
                                            ref numDisplayableParameter));
                    initOffset += (short)(oMailServer.Type.Length + 1);
                }

                // Each server string is padded to Type.Length + 1 bytes, matching the offset step
                // above.
                aMailServerDesc.AddRange(TranslateString(oMailServer.Value.ToString(), oMailServer.Type.Length));
            }
        }

        /// <summary>
        /// Each nested parameter is one user/password couple; initOffset is passed by reference to
        /// the couple translator so consecutive couples get consecutive offsets, while the caller's
        /// value stays unchanged.
        /// </summary>
        public ByteArray TranslateWebAutenticationCouples(IParameter oParameter,
                                                        short initOffset,
                                                        DBTable referenceTable,
                                                        ref byte numDisplayableParameter)
        {
            ByteArray aDescriptionBuffer = new ByteArray();

            foreach (IParameter oChild in oParameter.NestedParameters)
            {
                aDescriptionBuffer.AddRange(TranslateAutenticationCouple(oChild,
                                                                        ref initOffset,
                                                                        referenceTable,
                                                                        ref numDisplayableParameter));        
            }

            return aDescriptionBuffer;
        }

        /// <summary>
        /// Same as the web variant, but the couple of each ISP child is taken from its field 1.
        /// </summary>
        public ByteArray TranslateMailAutenticationCouples(IParameter oISPAccesParameter,
                                                            short initOffset,
                                                            DBTable referenceTable,
                                                            ref byte numDisplayableParameter)
        {
            ByteArray aDescriptionBuffer = new ByteArray();

            IParameter oCredentialParameter;
            foreach (IParameter oChild in oISPAccesParameter.NestedParameters)
            {
                oCredentialParameter = (IParameter)oChild.Fields[1];

                aDescriptionBuffer.AddRange(TranslateAutenticationCouple(oCredentialParameter,
                                                                        ref initOffset,
                                                                        referenceTable,
                                                                        ref numDisplayableParameter));        
            }

            return aDescriptionBuffer;
        }

        /// <summary>
        /// Produces a four-byte record: the two bytes of offset from BitConverter after
        /// BaseConverter.SwapBytes, then length truncated to one byte, then the numeric value of
        /// eType. counter rises by one per record, so callers get the number of references written.
        /// </summary>
        public ByteArray TranslateReference(short offset, int length, eParameterType eType, ref byte counter)
        {
            ByteArray aTranslatedReference = new ByteArray();

            byte bType = (byte)eType;
            ++counter;

            aTranslatedReference.AddRange(BaseConverter.SwapBytes(System.BitConverter.GetBytes(offset)));
            aTranslatedReference.Add((byte)length);
            aTranslatedReference.Add(bType);

            return aTranslatedReference;
        }

        /// <summary>
        /// This function creates a autentication couple translated. The order is: {user,password}
        /// </summary>
        private ByteArray TranslateAutenticationCouple(IParameter oACParam,
                                                       ref short initOffset,
                                                       DBTable referenceTable,
                                                       ref byte numDisplayableParameter)
        {
            ByteArray aDescriptionBuffer = new ByteArray();

            IParameter oUsernameParam;
            IParameter oPasswordParam;

            oUsernameParam = (IParameter)oACParam.Fields[0];
            referenceTable.AddBytes("UserID " + initOffset, TranslateReference(
                                            initOffset,
                                            oUsernameParam.Type.Length + 1,
                                            eParameterType.String,
                                            ref numDisplayableParameter));
            aDescriptionBuffer.AddRange(TranslateString(oUsernameParam.Value.ToString(), oUsernameParam.Type.Length));
            // Example: starting at 100 with a username length of 32, the user reference points at
            // 100 and the offset becomes 133, where the password reference then points.
            initOffset = (short)(initOffset + (short)(oUsernameParam.Type.Length + 1));


            oPasswordParam = (IParameter)oACParam.Fields[1];
            // The key uses the already advanced offset, i.e. the password's own position.
            referenceTable.AddBytes("PwdID " + initOffset, TranslateReference(
                                            initOffset,
                                            oPasswordParam.Type.Length + 1,
                                            eParameterType.String,
                                            ref numDisplayableParameter));
            aDescriptionBuffer.AddRange(TranslateString(oPasswordParam.Value.ToString(), oPasswordParam.Type.Length));
            // With a password length of 16 the offset ends at 150, where the next couple starts.
            initOffset = (short)(initOffset + (short)(oPasswordParam.Type.Length + 1));

            return aDescriptionBuffer;
        }

        /// <summary>
        /// This function creates a phone number entry translated. The order is: {group, password id, in flags, out flags, address, contact name}
        /// </summary>
        public ByteArray TranslatePhoneNumber(byte groupIndex, byte passwordID, string contactName, string sAddress, int dim)
        {
            ByteArray aDestination = new ByteArray(dim);

            //Translate Phone Number
            aDestination[0] = groupIndex;
            aDestination[1] = passwordID;
            aDestination[2] = IN_FLAGS;
            aDestination[3] = OUT_FLAGS;

            // A null address is treated as empty, leaving the address area as created.
            if (sAddress == null)
            {
                sAddress = "";
            }
            aDestination.CopyRange(4, BaseConverter.StringToByte(sAddress));

            if (contactName == null)
            {
                contactName = "";
            }
            // Byte 20 is fixed, so the name always follows the 16-byte address area whatever the
            // address length.
            aDestination.CopyRange(20, BaseConverter.StringToByte(contactName));

            return aDestination;
        }
    }
}
