/*
 * Holds the user record that is synced between a directory and the UC system, plus small
 * event-argument wrappers that carry users or a deleted user's id. A DirectoryUser is built either
 * from an Azure AD Graph user or from an on-premises AD principal. Both constructors normalise
 * phone pairs through chooseTels and, when Engine.ADSyncPhotos is set, load a thumbnail photo.
 * UpdateFromUCUser then overwrites fields from a UC packet and reports whether anything changed,
 * and Equals compares two users field by field. Both compare strings case-insensitively, so
 * differences only in letter case never count as changes.
 */
using System;
using System.Collections.Generic;
using System.DirectoryServices;
using System.DirectoryServices.AccountManagement;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Security.Cryptography.X509Certificates;
using System.Xml.Serialization;

namespace UCUsers
{
    /// <summary>
    /// Wraps an array of users for event handlers.
    /// </summary>
    class GotUsersEventArgs : EventArgs
    {
        public DirectoryUser[] Users { get; set; }
        public GotUsersEventArgs(DirectoryUser[] users)
        {
            Users = users;
        }
    }

    class UserChangeEventArgs : EventArgs
    {
        public DirectoryUser User { get; set; }
        public UserChangeEventArgs(DirectoryUser user)
        {
            User = user;
        }
    }

    /// <summary>
    /// Id is nullable, so a delete event may carry no id.
    /// </summary>
    class UserDeleteEventArgs : EventArgs
    {
        public Guid? Id { get; set; }
        public UserDeleteEventArgs(Guid? id)
        {
            Id = id;
        }
    }
    /// <summary>
    /// A directory account flattened to strings. Each phone kind comes as a pair, where the Other*
    /// member holds the second number of the pair.
    /// </summary>
    class DirectoryUser
    {
        internal string DisplayName { get; set; }
        internal string UserPrincipalName { get; set; }
        internal string SamAccountName { get; set; }
        /// <summary>
        /// Uses SamAccountName when it is set and falls back to the UPN otherwise.
        /// </summary>
        internal string Logon
        {
            get
            {
                if (string.IsNullOrEmpty(SamAccountName)) return UserPrincipalName;
                return SamAccountName;
            }
        }
        internal string EmailAddress { get; set; }
        internal Guid? Id { get; set; }
        internal string Department { get; set; }
        internal string Mobile { get; set; }
        internal string OtherMobile { get; set; }
        internal string VoiceTelephoneNumber { get; set; }
        internal string OtherTelephone { get; set; }
        internal string IPPhone { get; set; }
        internal string OtherIPPhone { get; set; }
        /// <summary>
        /// Null means no photo. Equals and UpdateFromUCUser look at this field only when
        /// Engine.ADSyncPhotos is set.
        /// </summary>
        internal byte[] ThumbnailPhotoBytes { get; set; }
        internal bool Disabled { get; set; }

        /// <summary>
        /// Id is parsed from the ObjectId string. DisplayName falls back to the UPN and then to "".
        /// SamAccountName is the UPN text before its first '@'.
        /// </summary>
        internal DirectoryUser(Microsoft.Azure.ActiveDirectory.GraphClient.User azureUser)
        {
            Id = new Guid(azureUser.ObjectId);
            DisplayName = azureUser.DisplayName ?? azureUser.UserPrincipalName ?? "";
            UserPrincipalName = azureUser.UserPrincipalName ?? "";
            SamAccountName = UserPrincipalName.Substring(0, UserPrincipalName.IndexOf('@'));
            // A null AccountEnabled counts as enabled, so Disabled is true only when the flag is
            // explicitly false.
            Disabled = !(azureUser.AccountEnabled ?? true);
            EmailAddress = azureUser.Mail ?? "";
            Department = azureUser.Department ?? "";
            string internalTel = azureUser.TelephoneNumber ?? "";
            string externalTel = string.Empty;
            // The single TelephoneNumber may be split by chooseTels, for example at ";ext=", into
            // the internal and external fields.
            chooseTels(ref internalTel, ref externalTel);
            VoiceTelephoneNumber = internalTel;
            OtherTelephone = externalTel;
            internalTel = azureUser.Mobile ?? "";
            externalTel = string.Empty;
            chooseTels(ref internalTel, ref externalTel);
            Mobile = internalTel;
            OtherMobile = externalTel;
            // IPPhone is taken from the fax number, and OtherIPPhone is left empty.
            IPPhone = azureUser.FacsimileTelephoneNumber ?? "";
            OtherIPPhone = string.Empty;
            // Photo bytes are copied as delivered, without the 96x96 JPEG normalisation that the
            // AD constructor applies.
            if (Engine.ADSyncPhotos)
            {
                using (var ms = new MemoryStream())
                {
                    azureUser.ThumbnailPhoto.CopyTo(ms);
                    ThumbnailPhotoBytes = ms.ToArray();
                }
            }
        }

        /// <summary>
        /// Reads the principal's common fields, then the raw directory entry for attributes that
        /// UserPrincipal does not expose. Convert.ToString turns a missing (null) attribute value
        /// into "".
        /// </summary>
        internal DirectoryUser(Principal adPrincipal)
        {
            Id = adPrincipal.Guid;
            DisplayName = adPrincipal.DisplayName ?? adPrincipal.Name ?? adPrincipal.SamAccountName;
            UserPrincipalName = adPrincipal.UserPrincipalName ?? "";
            using (UserPrincipal userPrincipal = adPrincipal as UserPrincipal)
            {
                // A null Enabled makes the negation null, so the ?? operator treats the account as
                // disabled.
                Disabled = (!userPrincipal.Enabled) ?? true;
                EmailAddress = userPrincipal.EmailAddress ?? "";
                SamAccountName = userPrincipal.SamAccountName ?? "";
                using (DirectoryEntry adEntry = adPrincipal.GetUnderlyingObject() as DirectoryEntry)
                {
                    Department = Convert.ToString(adEntry.Properties["department"].Value);
                    string internalTels = userPrincipal.VoiceTelephoneNumber ?? "";
                    string externalTels = Convert.ToString(adEntry.Properties["otherTelephone"].Value);
                    chooseTels(ref internalTels, ref externalTels);
                    VoiceTelephoneNumber = internalTels;
                    OtherTelephone = externalTels;
                    internalTels = Convert.ToString(adEntry.Properties["mobile"].Value);
                    externalTels = Convert.ToString(adEntry.Properties["otherMobile"].Value);
                    chooseTels(ref internalTels, ref externalTels);
                    Mobile = internalTels;
                    OtherMobile = externalTels;
                    // The ipPhone pair is stored as read, without passing through chooseTels.
                    internalTels = Convert.ToString(adEntry.Properties["ipPhone"].Value);
                    externalTels = Convert.ToString(adEntry.Properties["otherIpPhone"].Value);
                    IPPhone = internalTels;
                    OtherIPPhone = externalTels;
                    if (Engine.ADSyncPhotos)
                    {
                        // The photo is used only when the attribute exists and has at least one
                        // value. Otherwise ThumbnailPhotoBytes becomes null.
                        if (adEntry.Properties.Contains("thumbnailPhoto") && adEntry.Properties["thumbnailPhoto"] != null && adEntry.Properties["thumbnailPhoto"].Count > 0)
                        {
                            using (var ms = new MemoryStream(adEntry.Properties["thumbnailPhoto"].Value as byte[]))
                            {
                                using (var image = Image.FromStream(ms))
                                {
                                    // A 96x96 JPEG is kept byte for byte. Any other format or size
                                    // is redrawn to exactly 96x96, stretching it if it is not
                                    // square, and re-encoded as JPEG.
                                    if (image.RawFormat.Equals(ImageFormat.Jpeg) && image.Height == 96 && image.Width == 96)
                                    {
                                        ThumbnailPhotoBytes = adEntry.Properties["thumbnailPhoto"].Value as byte[];
                                    }
                                    else
                                    {
                                        using (var thumb = image.GetThumbnailImage(96, 96, () => false, IntPtr.Zero))
                                        {
                                            using (var msThumb = new MemoryStream())
                                            {
                                                thumb.Save(msThumb, ImageFormat.Jpeg);
                                                ThumbnailPhotoBytes = msThumb.ToArray();
                                            }
                                        }
                                    }
                                }
                            }
                        }
                        else
                        {
                            ThumbnailPhotoBytes = null;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Overwrites each synced field from the UC packet and returns true if any field ended up
        /// different from before. Mapping: Name→DisplayName, DeskDevice→VoiceTelephoneNumber,
        /// DDI→OtherTelephone, MobileDevice→Mobile, Mobile→OtherMobile, Home→OtherIPPhone.
        /// EmailAddress, Id, SamAccountName, UserPrincipalName and Disabled are left untouched.
        /// </summary>
        internal bool UpdateFromUCUser(UCClient.dbPacket ucUser)
        {
            bool isDirty = false;
            string temp;

            temp = Department;
            Department = ucUser.get_Value("Department", Department).ToString();
            if (!Department.Equals(temp, StringComparison.OrdinalIgnoreCase)) isDirty = true;

            temp = DisplayName;
            DisplayName = ucUser.get_Value("Name", DisplayName).ToString();
            if (!DisplayName.Equals(temp, StringComparison.OrdinalIgnoreCase)) isDirty = true;

            temp = IPPhone;
            // IPPhone prefers SoftDevice and reads SecondDevice only when SoftDevice is empty.
            string tel = ucUser.get_Value("SoftDevice", string.Empty).ToString();
            if (string.IsNullOrEmpty(tel))
            {
                tel = ucUser.get_Value("SecondDevice", IPPhone).ToString();
            }
            IPPhone = tel;
            if (!IPPhone.Equals(temp, StringComparison.OrdinalIgnoreCase)) isDirty = true;

            temp = OtherIPPhone;
            OtherIPPhone = ucUser.get_Value("Home", OtherIPPhone).ToString();
            if (!OtherIPPhone.Equals(temp, StringComparison.OrdinalIgnoreCase)) isDirty = true;

            temp = Mobile;
            // Phone values go through Engine.CleanTel before the comparison, so the dirty check
            // compares the cleaned form against the old value.
            Mobile = Engine.CleanTel(ucUser.get_Value("MobileDevice", Mobile).ToString());
            if (!Mobile.Equals(temp, StringComparison.OrdinalIgnoreCase)) isDirty = true;

            temp = OtherMobile;
            OtherMobile = Engine.CleanTel(ucUser.get_Value("Mobile", OtherMobile).ToString());
            if (!OtherMobile.Equals(temp, StringComparison.OrdinalIgnoreCase)) isDirty = true;

            temp = VoiceTelephoneNumber;
            VoiceTelephoneNumber = Engine.CleanTel(ucUser.get_Value("DeskDevice", VoiceTelephoneNumber).ToString());
            if (!VoiceTelephoneNumber.Equals(temp, StringComparison.OrdinalIgnoreCase)) isDirty = true;

            temp = OtherTelephone;
            OtherTelephone = Engine.CleanTel(ucUser.get_Value("DDI", OtherTelephone).ToString());
            if (!OtherTelephone.Equals(temp, StringComparison.OrdinalIgnoreCase)) isDirty = true;

            if (Engine.ADSyncPhotos)
            {
                // The packet carries the photo as Base64 text. When it differs byte-wise from the
                // stored photo, a copy is kept and the user is marked dirty.
                byte[] photo64 = Convert.FromBase64String(ucUser.get_Value("PhotoBytes", null).ToString());
                if (!Engine.AreBytesEqual(photo64, ThumbnailPhotoBytes))
                {
                    if (photo64 == null) ThumbnailPhotoBytes = null;
                    else ThumbnailPhotoBytes = photo64.Clone() as byte[];
                    isDirty = true;
                }
            }

            return isDirty;
        }

        /// <summary>
        /// Placeholders are numbered by argument position, not by display order. For example, {0}
        /// is Department, {4} is Id and {13} is the photo length, which prints empty when there is
        /// no photo.
        /// </summary>
        internal string GetDebugString()
        {
            return string.Format("Id:{4}, DisplayName:{2}, SamAccountName:{6}, UPN:{7}, Email:{3}, Mobile:{5}, Tel:{8}, IPPhone:{9}, OtherMobile:{10}, OtherTel:{11}, OtherIPPhone:{12}, Photo(len):{13}, Dept:{0}, Disabled:{1}",
                Department, Disabled, DisplayName, EmailAddress, Id, Mobile, SamAccountName, UserPrincipalName, VoiceTelephoneNumber, IPPhone, OtherMobile, OtherTelephone, OtherIPPhone, ThumbnailPhotoBytes?.Length);
        }
        /// <summary>
        /// Returns false at the first field that differs. Strings compare case-insensitively, Id
        /// compares by value, and photos are compared only when Engine.ADSyncPhotos is on. This is
        /// an overload taking DirectoryUser, separate from object.Equals.
        /// </summary>
        internal bool Equals(DirectoryUser other)
        {
            if (!Department.Equals(other.Department, StringComparison.OrdinalIgnoreCase)) return false;
            if (!DisplayName.Equals(other.DisplayName, StringComparison.OrdinalIgnoreCase)) return false;
            if (!EmailAddress.Equals(other.EmailAddress, StringComparison.OrdinalIgnoreCase)) return false;
            if (!Id.Value.Equals(other.Id.Value)) return false;
            if (!Mobile.Equals(other.Mobile, StringComparison.OrdinalIgnoreCase)) return false;
            if (!IPPhone.Equals(other.IPPhone, StringComparison.OrdinalIgnoreCase)) return false;
            if (!OtherMobile.Equals(other.OtherMobile, StringComparison.OrdinalIgnoreCase)) return false;
            if (!SamAccountName.Equals(other.SamAccountName, StringComparison.OrdinalIgnoreCase)) return false;
            if (!UserPrincipalName.Equals(other.UserPrincipalName, StringComparison.OrdinalIgnoreCase)) return false;
            if (!VoiceTelephoneNumber.Equals(other.VoiceTelephoneNumber, StringComparison.OrdinalIgnoreCase)) return false;
            if (!OtherIPPhone.Equals(other.OtherIPPhone, StringComparison.OrdinalIgnoreCase)) return false;
            if (!OtherTelephone.Equals(other.OtherTelephone, StringComparison.OrdinalIgnoreCase)) return false;
            if (Disabled != other.Disabled) return false;
            if (Engine.ADSyncPhotos && !Engine.AreBytesEqual(ThumbnailPhotoBytes, other.ThumbnailPhotoBytes)) return false;

            return true;
        }
        /// <summary>
        /// Sorts a phone pair into an internal (short) and an external number and writes both back
        /// through ref. The checks run in order: ";ext=" in the internal value, then "x" in it,
        /// then ";ext=" in the external value; each match splits the number into an external prefix
        /// and an internal suffix. Otherwise both values are cleaned and sorted by length.
        /// </summary>
        internal static void chooseTels(ref string internalTel, ref string externalTel)
        {
            string int1;
            string ext;
            internalTel = internalTel ?? "";
            externalTel = externalTel ?? "";
            // For "0123 456;ext=78", external becomes CleanTel("0123 456") and internal becomes
            // CleanTel("78"). The +5 skips the five characters of ";ext=".
            int pos = internalTel.IndexOf(";ext=", StringComparison.OrdinalIgnoreCase);
            if (pos != -1)
            {
                externalTel = Engine.CleanTel(internalTel.Substring(0, pos));
                internalTel = Engine.CleanTel(internalTel.Substring(pos + 5));
                return;
            }
            // Only the internal value is searched for "x", and the first one splits it. For
            // "0123x45", external becomes CleanTel("0123") and internal becomes CleanTel("45").
            pos = internalTel.IndexOf("x");
            if (pos != -1)
            {
                externalTel = Engine.CleanTel(internalTel.Substring(0, pos));
                internalTel = Engine.CleanTel(internalTel.Substring(pos + 1));
                return;
            }
            pos = externalTel.IndexOf(";ext=", StringComparison.OrdinalIgnoreCase);
            if (pos != -1)
            {
                internalTel = Engine.CleanTel(externalTel.Substring(pos + 5));
                externalTel = Engine.CleanTel(externalTel.Substring(0, pos));
                return;
            }
            int1 = Engine.CleanTel(internalTel);
            ext = Engine.CleanTel(externalTel);
            // When both values are present, cleaned lengths 4 (internal) and 11 (external) stay in
            // place, while 11 and 4 swap, so the shorter one ends up internal. Equal lengths keep
            // their order.
            if (int1.Length > 0 && ext.Length > 0)
            {
                if (int1.Length <= ext.Length)
                {
                    internalTel = int1;
                    externalTel = ext;
                }
                else
                {
                    internalTel = ext;
                    externalTel = int1;
                }
                return;
            }
            // When one side is empty, a lone cleaned number of 7 or more characters becomes
            // external and one of 6 or fewer becomes internal. If both are empty, both end as "".
            if (string.IsNullOrEmpty(int1))
            {
                if (ext.Length > 6)
                {
                    externalTel = ext;
                    internalTel = string.Empty;
                    return;
                }
                internalTel = ext;
                externalTel = string.Empty;
                return;
            }
            if (string.IsNullOrEmpty(ext))
            {
                if (int1.Length > 6)
                {
                    externalTel = int1;
                    internalTel = string.Empty;
                    return;
                }
                internalTel = int1;
                externalTel = string.Empty;
                return;
            }
        }
    }

}
