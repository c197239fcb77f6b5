#pragma warning disable 1591

using System;
using System.Collections.Generic;
using Thrift;
using Thrift.Collections;
using Thrift.Protocol;
using Thrift.Transport;

namespace LineSharp.Datatypes
{
  /// <summary>
  /// Marked Serializable so instances can also go through .NET runtime serialization. That path
  /// copies the backing fields and the __isset struct alike, so set/unset state survives it.
  /// </summary>
  [Serializable]
  public class Settings : TBase
  {
    /// <summary>
    /// Backing fields start at their type defaults: false for bools, 0 for the long, null for
    /// strings and maps, and the zero value for the two enums. A field that was never set and a
    /// field explicitly set to its default look the same here; only __isset tells them apart.
    /// </summary>
    private bool _notificationEnable;
    private long _notificationMuteExpiration;
    private bool _notificationNewMessage;
    private bool _notificationGroupInvitation;
    private bool _notificationShowMessage;
    private bool _notificationIncomingCall;
    private string _notificationSoundMessage;
    private string _notificationSoundGroup;
    private bool _notificationDisabledWithSub;
    private bool _privacySyncContacts;
    private bool _privacySearchByPhoneNumber;
    private bool _privacySearchByUserid;
    private bool _privacySearchByEmail;
    private bool _privacyAllowSecondaryDeviceLogin;
    private bool _privacyProfileImagePostToMyhome;
    private bool _privacyReceiveMessagesFromNotFriend;
    private string _contactMyTicket;
    private IdentityProvider _identityProvider;
    private string _identityIdentifier;
    /// <summary>
    /// A map field: Read replaces it with a new dictionary rather than merging into an existing
    /// one, and Write writes one I32 key and one string value per entry.
    /// </summary>
    private Dictionary<SnsIdType, string> _snsAccounts;
    private bool _phoneRegistration;
    private EmailConfirmationStatus _emailConfirmationStatus;
    private string _preferenceLocale;
    /// <summary>
    /// Like _snsAccounts, its keys are an enum sent on the wire as I32.
    /// </summary>
    private Dictionary<CustomMode, string> _customModes;

    public bool NotificationEnable
    {
      get
      {
        return _notificationEnable;
      }
      set
      {
        // Assigning any value, including false, raises the flag, so Write will emit the field. For
        // example, setting NotificationEnable = false on a new instance makes Write output field
        // 10 with false. Without this assignment, the field would be left out.
        __isset.notificationEnable = true;
        this._notificationEnable = value;
      }
    }

    public long NotificationMuteExpiration
    {
      get
      {
        return _notificationMuteExpiration;
      }
      set
      {
        // The flag is raised even for 0, so a zero value is still written as field 11 of type I64.
        __isset.notificationMuteExpiration = true;
        this._notificationMuteExpiration = value;
      }
    }

    public bool NotificationNewMessage
    {
      get
      {
        return _notificationNewMessage;
      }
      set
      {
        __isset.notificationNewMessage = true;
        this._notificationNewMessage = value;
      }
    }

    public bool NotificationGroupInvitation
    {
      get
      {
        return _notificationGroupInvitation;
      }
      set
      {
        __isset.notificationGroupInvitation = true;
        this._notificationGroupInvitation = value;
      }
    }

    public bool NotificationShowMessage
    {
      get
      {
        return _notificationShowMessage;
      }
      set
      {
        __isset.notificationShowMessage = true;
        this._notificationShowMessage = value;
      }
    }

    public bool NotificationIncomingCall
    {
      get
      {
        return _notificationIncomingCall;
      }
      set
      {
        __isset.notificationIncomingCall = true;
        this._notificationIncomingCall = value;
      }
    }

    public string NotificationSoundMessage
    {
      get
      {
        return _notificationSoundMessage;
      }
      set
      {
        // Assigning null still raises the flag, but Write also tests for null on strings, so a
        // null value is left out of the output even while flagged.
        __isset.notificationSoundMessage = true;
        this._notificationSoundMessage = value;
      }
    }

    public string NotificationSoundGroup
    {
      get
      {
        return _notificationSoundGroup;
      }
      set
      {
        __isset.notificationSoundGroup = true;
        this._notificationSoundGroup = value;
      }
    }

    public bool NotificationDisabledWithSub
    {
      get
      {
        return _notificationDisabledWithSub;
      }
      set
      {
        __isset.notificationDisabledWithSub = true;
        this._notificationDisabledWithSub = value;
      }
    }

    public bool PrivacySyncContacts
    {
      get
      {
        return _privacySyncContacts;
      }
      set
      {
        __isset.privacySyncContacts = true;
        this._privacySyncContacts = value;
      }
    }

    public bool PrivacySearchByPhoneNumber
    {
      get
      {
        return _privacySearchByPhoneNumber;
      }
      set
      {
        __isset.privacySearchByPhoneNumber = true;
        this._privacySearchByPhoneNumber = value;
      }
    }

    public bool PrivacySearchByUserid
    {
      get
      {
        return _privacySearchByUserid;
      }
      set
      {
        __isset.privacySearchByUserid = true;
        this._privacySearchByUserid = value;
      }
    }

    public bool PrivacySearchByEmail
    {
      get
      {
        return _privacySearchByEmail;
      }
      set
      {
        __isset.privacySearchByEmail = true;
        this._privacySearchByEmail = value;
      }
    }

    public bool PrivacyAllowSecondaryDeviceLogin
    {
      get
      {
        return _privacyAllowSecondaryDeviceLogin;
      }
      set
      {
        __isset.privacyAllowSecondaryDeviceLogin = true;
        this._privacyAllowSecondaryDeviceLogin = value;
      }
    }

    public bool PrivacyProfileImagePostToMyhome
    {
      get
      {
        return _privacyProfileImagePostToMyhome;
      }
      set
      {
        __isset.privacyProfileImagePostToMyhome = true;
        this._privacyProfileImagePostToMyhome = value;
      }
    }

    public bool PrivacyReceiveMessagesFromNotFriend
    {
      get
      {
        return _privacyReceiveMessagesFromNotFriend;
      }
      set
      {
        __isset.privacyReceiveMessagesFromNotFriend = true;
        this._privacyReceiveMessagesFromNotFriend = value;
      }
    }

    public string ContactMyTicket
    {
      get
      {
        return _contactMyTicket;
      }
      set
      {
        // As with the other string properties, Write needs both this flag and a non-null value
        // before it emits field 30.
        __isset.contactMyTicket = true;
        this._contactMyTicket = value;
      }
    }

    /// <summary>
    /// 
    /// <seealso cref="IdentityProvider"/>
    /// </summary>
    public IdentityProvider IdentityProvider
    {
      get
      {
        return _identityProvider;
      }
      set
      {
        // Raises the flag for any enum value. Write sends it as its int, so a value with no named
        // member still goes out unchanged.
        __isset.identityProvider = true;
        this._identityProvider = value;
      }
    }

    public string IdentityIdentifier
    {
      get
      {
        return _identityIdentifier;
      }
      set
      {
        __isset.identityIdentifier = true;
        this._identityIdentifier = value;
      }
    }

    public Dictionary<SnsIdType, string> SnsAccounts
    {
      get
      {
        return _snsAccounts;
      }
      set
      {
        // The dictionary reference is stored, not copied. Entries the caller adds or removes later
        // are seen by Write, and the flag stays raised.
        __isset.snsAccounts = true;
        this._snsAccounts = value;
      }
    }

    public bool PhoneRegistration
    {
      get
      {
        return _phoneRegistration;
      }
      set
      {
        __isset.phoneRegistration = true;
        this._phoneRegistration = value;
      }
    }

    /// <summary>
    /// 
    /// <seealso cref="EmailConfirmationStatus"/>
    /// </summary>
    public EmailConfirmationStatus EmailConfirmationStatus
    {
      get
      {
        return _emailConfirmationStatus;
      }
      set
      {
        // Written as I32 under ID 44 once this flag is up, whatever the enum value.
        __isset.emailConfirmationStatus = true;
        this._emailConfirmationStatus = value;
      }
    }

    public string PreferenceLocale
    {
      get
      {
        return _preferenceLocale;
      }
      set
      {
        __isset.preferenceLocale = true;
        this._preferenceLocale = value;
      }
    }

    public Dictionary<CustomMode, string> CustomModes
    {
      get
      {
        return _customModes;
      }
      set
      {
        __isset.customModes = true;
        // Together with a non-null dictionary, this flag makes Write emit field 60.
        this._customModes = value;
      }
    }


    /// <summary>
    /// Per-field presence flags that Write consults. It is a public field of struct type, so a
    /// caller can clear a flag in place with __isset.x = false. That is the only way to unset a
    /// field once a setter has run. A new instance has every flag false.
    /// </summary>
    public Isset __isset;
    /// <summary>
    /// Holds one bool per property, named after the field's wire name. Adding a property means
    /// adding a flag here, setting it in the setter, and testing it in Write.
    /// </summary>
    [Serializable]
    public struct Isset {
      public bool notificationEnable;
      public bool notificationMuteExpiration;
      public bool notificationNewMessage;
      public bool notificationGroupInvitation;
      public bool notificationShowMessage;
      public bool notificationIncomingCall;
      public bool notificationSoundMessage;
      public bool notificationSoundGroup;
      public bool notificationDisabledWithSub;
      public bool privacySyncContacts;
      public bool privacySearchByPhoneNumber;
      public bool privacySearchByUserid;
      public bool privacySearchByEmail;
      public bool privacyAllowSecondaryDeviceLogin;
      public bool privacyProfileImagePostToMyhome;
      public bool privacyReceiveMessagesFromNotFriend;
      public bool contactMyTicket;
      public bool identityProvider;
      public bool identityIdentifier;
      public bool snsAccounts;
      public bool phoneRegistration;
      public bool emailConfirmationStatus;
      public bool preferenceLocale;
      public bool customModes;
    }

    /// <summary>
    /// Leaves every field at its default with every flag false, so Write on a fresh instance emits
    /// only the stop marker.
    /// </summary>
    public Settings() {
    }

    /// <summary>
    /// Reads one struct from iprot and fills this instance. Fields absent from the input keep
    /// whatever value and flag they had before, so reusing an instance can mix old and new data.
    /// The protocol must be positioned at the start of a Settings struct.
    /// </summary>
    public void Read (TProtocol iprot)
    {
      TField field;
      iprot.ReadStructBegin();
      // Loops over fields in whatever order they arrive until the protocol reports the Stop type.
      // Each field is handled by its ID, and ReadFieldEnd is called after every field, whatever
      // branch it took.
      while (true)
      {
        field = iprot.ReadFieldBegin();
        if (field.Type == TType.Stop) { 
          break;
        }
        // IDs are not contiguous: 19, 27 to 29, 31 to 39, 45 to 49 and anything above 60 fall to
        // the default branch.
        switch (field.ID)
        {
          case 10:
            // Each case checks the declared wire type before reading. A field with the right ID
            // but the wrong type is skipped whole and its property is left untouched, instead of
            // being read with the wrong decoder.
            if (field.Type == TType.Bool) {
              NotificationEnable = iprot.ReadBool();
            } else { 
              TProtocolUtil.Skip(iprot, field.Type);
            }
            break;
          case 11:
            if (field.Type == TType.I64) {
              // Goes through the property setter, not the backing field, so the presence flag is
              // raised as a side effect of reading.
              NotificationMuteExpiration = iprot.ReadI64();
            } else { 
              TProtocolUtil.Skip(iprot, field.Type);
            }
            break;
          case 12:
            if (field.Type == TType.Bool) {
              NotificationNewMessage = iprot.ReadBool();
            } else { 
              TProtocolUtil.Skip(iprot, field.Type);
            }
            break;
          case 13:
            if (field.Type == TType.Bool) {
              NotificationGroupInvitation = iprot.ReadBool();
            } else { 
              TProtocolUtil.Skip(iprot, field.Type);
            }
            break;
          case 14:
            if (field.Type == TType.Bool) {
              NotificationShowMessage = iprot.ReadBool();
            } else { 
              TProtocolUtil.Skip(iprot, field.Type);
            }
            break;
          case 15:
            if (field.Type == TType.Bool) {
              NotificationIncomingCall = iprot.ReadBool();
            } else { 
              TProtocolUtil.Skip(iprot, field.Type);
            }
            break;
          case 16:
            if (field.Type == TType.String) {
              NotificationSoundMessage = iprot.ReadString();
            } else { 
              TProtocolUtil.Skip(iprot, field.Type);
            }
            break;
          case 17:
            if (field.Type == TType.String) {
              NotificationSoundGroup = iprot.ReadString();
            } else { 
              TProtocolUtil.Skip(iprot, field.Type);
            }
            break;
          case 18:
            if (field.Type == TType.Bool) {
              NotificationDisabledWithSub = iprot.ReadBool();
            } else { 
              TProtocolUtil.Skip(iprot, field.Type);
            }
            break;
          case 20:
            if (field.Type == TType.Bool) {
              PrivacySyncContacts = iprot.ReadBool();
            } else { 
              TProtocolUtil.Skip(iprot, field.Type);
            }
            break;
          case 21:
            if (field.Type == TType.Bool) {
              PrivacySearchByPhoneNumber = iprot.ReadBool();
            } else { 
              TProtocolUtil.Skip(iprot, field.Type);
            }
            break;
          case 22:
            if (field.Type == TType.Bool) {
              PrivacySearchByUserid = iprot.ReadBool();
            } else { 
              TProtocolUtil.Skip(iprot, field.Type);
            }
            break;
          case 23:
            if (field.Type == TType.Bool) {
              PrivacySearchByEmail = iprot.ReadBool();
            } else { 
              TProtocolUtil.Skip(iprot, field.Type);
            }
            break;
          case 24:
            if (field.Type == TType.Bool) {
              PrivacyAllowSecondaryDeviceLogin = iprot.ReadBool();
            } else { 
              TProtocolUtil.Skip(iprot, field.Type);
            }
            break;
          case 25:
            if (field.Type == TType.Bool) {
              PrivacyProfileImagePostToMyhome = iprot.ReadBool();
            } else { 
              TProtocolUtil.Skip(iprot, field.Type);
            }
            break;
          case 26:
            if (field.Type == TType.Bool) {
              PrivacyReceiveMessagesFromNotFriend = iprot.ReadBool();
            } else { 
              TProtocolUtil.Skip(iprot, field.Type);
            }
            break;
          case 30:
            if (field.Type == TType.String) {
              ContactMyTicket = iprot.ReadString();
            } else { 
              TProtocolUtil.Skip(iprot, field.Type);
            }
            break;
          case 40:
            if (field.Type == TType.I32) {
              // The cast from int to the enum does not check the value against named members. An
              // unknown number is kept as is and written back unchanged by Write.
              IdentityProvider = (IdentityProvider)iprot.ReadI32();
            } else { 
              TProtocolUtil.Skip(iprot, field.Type);
            }
            break;
          case 41:
            if (field.Type == TType.String) {
              IdentityIdentifier = iprot.ReadString();
            } else { 
              TProtocolUtil.Skip(iprot, field.Type);
            }
            break;
          case 42:
            // Maps are decoded entry by entry: ReadMapBegin gives the entry count, then each
            // iteration reads one I32 key and one string value. ReadMapEnd closes the map
            // afterward.
            if (field.Type == TType.Map) {
              {
                // A new dictionary is made on every occurrence of field 42, so a second occurrence
                // in the same input discards the first one's entries.
                SnsAccounts = new Dictionary<SnsIdType, string>();
                TMap _map0 = iprot.ReadMapBegin();
                // If the count is zero the loop body never runs, leaving an empty but non-null
                // dictionary that Write will later emit as a zero-entry map.
                for( int _i1 = 0; _i1 < _map0.Count; ++_i1)
                {
                  SnsIdType _key2;
                  string _val3;
                  _key2 = (SnsIdType)iprot.ReadI32();
                  _val3 = iprot.ReadString();
                  // Assigns through the indexer, so a duplicate key in the input overwrites the
                  // earlier value instead of throwing as Add would.
                  SnsAccounts[_key2] = _val3;
                }
                iprot.ReadMapEnd();
              }
            } else { 
              TProtocolUtil.Skip(iprot, field.Type);
            }
            break;
          case 43:
            if (field.Type == TType.Bool) {
              PhoneRegistration = iprot.ReadBool();
            } else { 
              TProtocolUtil.Skip(iprot, field.Type);
            }
            break;
          case 44:
            if (field.Type == TType.I32) {
              EmailConfirmationStatus = (EmailConfirmationStatus)iprot.ReadI32();
            } else { 
              TProtocolUtil.Skip(iprot, field.Type);
            }
            break;
          case 50:
            if (field.Type == TType.String) {
              PreferenceLocale = iprot.ReadString();
            } else { 
              TProtocolUtil.Skip(iprot, field.Type);
            }
            break;
          case 60:
            if (field.Type == TType.Map) {
              {
                // Same decoding as field 42: fresh dictionary, I32 enum keys cast without range
                // checks, string values, and the last duplicate key wins.
                CustomModes = new Dictionary<CustomMode, string>();
                TMap _map4 = iprot.ReadMapBegin();
                for( int _i5 = 0; _i5 < _map4.Count; ++_i5)
                {
                  CustomMode _key6;
                  string _val7;
                  _key6 = (CustomMode)iprot.ReadI32();
                  _val7 = iprot.ReadString();
                  CustomModes[_key6] = _val7;
                }
                iprot.ReadMapEnd();
              }
            } else { 
              TProtocolUtil.Skip(iprot, field.Type);
            }
            break;
          // Unknown IDs are skipped by type, so input carrying extra fields is read without error
          // and those fields are dropped.
          default: 
            TProtocolUtil.Skip(iprot, field.Type);
            break;
        }
        iprot.ReadFieldEnd();
      }
      // Closes the struct after the Stop field has been consumed by the loop.
      iprot.ReadStructEnd();
    }

    /// <summary>
    /// Writes this instance as a struct named "Settings", emitting fields in ascending ID order and
    /// ending with a stop marker. Only flagged fields are written, so what goes out depends on
    /// which setters ran or which fields Read accepted.
    /// </summary>
    public void Write(TProtocol oprot) {
      TStruct struc = new TStruct("Settings");
      oprot.WriteStructBegin(struc);
      // One TField object is reused for every field. Name, Type and ID are all reassigned before
      // each WriteFieldBegin, so no value carries over from the previous field.
      TField field = new TField();
      // Value-type fields need only the flag, because they cannot be null.
      if (__isset.notificationEnable) {
        field.Name = "notificationEnable";
        field.Type = TType.Bool;
        field.ID = 10;
        oprot.WriteFieldBegin(field);
        oprot.WriteBool(NotificationEnable);
        oprot.WriteFieldEnd();
      }
      if (__isset.notificationMuteExpiration) {
        field.Name = "notificationMuteExpiration";
        field.Type = TType.I64;
        field.ID = 11;
        oprot.WriteFieldBegin(field);
        oprot.WriteI64(NotificationMuteExpiration);
        oprot.WriteFieldEnd();
      }
      if (__isset.notificationNewMessage) {
        field.Name = "notificationNewMessage";
        field.Type = TType.Bool;
        field.ID = 12;
        oprot.WriteFieldBegin(field);
        oprot.WriteBool(NotificationNewMessage);
        oprot.WriteFieldEnd();
      }
      if (__isset.notificationGroupInvitation) {
        field.Name = "notificationGroupInvitation";
        field.Type = TType.Bool;
        field.ID = 13;
        oprot.WriteFieldBegin(field);
        oprot.WriteBool(NotificationGroupInvitation);
        oprot.WriteFieldEnd();
      }
      if (__isset.notificationShowMessage) {
        field.Name = "notificationShowMessage";
        field.Type = TType.Bool;
        field.ID = 14;
        oprot.WriteFieldBegin(field);
        oprot.WriteBool(NotificationShowMessage);
        oprot.WriteFieldEnd();
      }
      if (__isset.notificationIncomingCall) {
        field.Name = "notificationIncomingCall";
        field.Type = TType.Bool;
        field.ID = 15;
        oprot.WriteFieldBegin(field);
        oprot.WriteBool(NotificationIncomingCall);
        oprot.WriteFieldEnd();
      }
      // Reference-type fields need both a non-null value and a raised flag. A string set to null
      // is silently left out.
      if (NotificationSoundMessage != null && __isset.notificationSoundMessage) {
        field.Name = "notificationSoundMessage";
        field.Type = TType.String;
        field.ID = 16;
        oprot.WriteFieldBegin(field);
        oprot.WriteString(NotificationSoundMessage);
        oprot.WriteFieldEnd();
      }
      if (NotificationSoundGroup != null && __isset.notificationSoundGroup) {
        field.Name = "notificationSoundGroup";
        field.Type = TType.String;
        field.ID = 17;
        oprot.WriteFieldBegin(field);
        oprot.WriteString(NotificationSoundGroup);
        oprot.WriteFieldEnd();
      }
      if (__isset.notificationDisabledWithSub) {
        field.Name = "notificationDisabledWithSub";
        field.Type = TType.Bool;
        field.ID = 18;
        oprot.WriteFieldBegin(field);
        oprot.WriteBool(NotificationDisabledWithSub);
        oprot.WriteFieldEnd();
      }
      if (__isset.privacySyncContacts) {
        field.Name = "privacySyncContacts";
        field.Type = TType.Bool;
        field.ID = 20;
        oprot.WriteFieldBegin(field);
        oprot.WriteBool(PrivacySyncContacts);
        oprot.WriteFieldEnd();
      }
      if (__isset.privacySearchByPhoneNumber) {
        field.Name = "privacySearchByPhoneNumber";
        field.Type = TType.Bool;
        field.ID = 21;
        oprot.WriteFieldBegin(field);
        oprot.WriteBool(PrivacySearchByPhoneNumber);
        oprot.WriteFieldEnd();
      }
      if (__isset.privacySearchByUserid) {
        field.Name = "privacySearchByUserid";
        field.Type = TType.Bool;
        field.ID = 22;
        oprot.WriteFieldBegin(field);
        oprot.WriteBool(PrivacySearchByUserid);
        oprot.WriteFieldEnd();
      }
      if (__isset.privacySearchByEmail) {
        field.Name = "privacySearchByEmail";
        field.Type = TType.Bool;
        field.ID = 23;
        oprot.WriteFieldBegin(field);
        oprot.WriteBool(PrivacySearchByEmail);
        oprot.WriteFieldEnd();
      }
      if (__isset.privacyAllowSecondaryDeviceLogin) {
        field.Name = "privacyAllowSecondaryDeviceLogin";
        field.Type = TType.Bool;
        field.ID = 24;
        oprot.WriteFieldBegin(field);
        oprot.WriteBool(PrivacyAllowSecondaryDeviceLogin);
        oprot.WriteFieldEnd();
      }
      if (__isset.privacyProfileImagePostToMyhome) {
        field.Name = "privacyProfileImagePostToMyhome";
        field.Type = TType.Bool;
        field.ID = 25;
        oprot.WriteFieldBegin(field);
        oprot.WriteBool(PrivacyProfileImagePostToMyhome);
        oprot.WriteFieldEnd();
      }
      if (__isset.privacyReceiveMessagesFromNotFriend) {
        field.Name = "privacyReceiveMessagesFromNotFriend";
        field.Type = TType.Bool;
        field.ID = 26;
        oprot.WriteFieldBegin(field);
        oprot.WriteBool(PrivacyReceiveMessagesFromNotFriend);
        oprot.WriteFieldEnd();
      }
      if (ContactMyTicket != null && __isset.contactMyTicket) {
        field.Name = "contactMyTicket";
        field.Type = TType.String;
        field.ID = 30;
        oprot.WriteFieldBegin(field);
        oprot.WriteString(ContactMyTicket);
        oprot.WriteFieldEnd();
      }
      if (__isset.identityProvider) {
        field.Name = "identityProvider";
        field.Type = TType.I32;
        field.ID = 40;
        oprot.WriteFieldBegin(field);
        oprot.WriteI32((int)IdentityProvider);
        oprot.WriteFieldEnd();
      }
      if (IdentityIdentifier != null && __isset.identityIdentifier) {
        field.Name = "identityIdentifier";
        field.Type = TType.String;
        field.ID = 41;
        oprot.WriteFieldBegin(field);
        oprot.WriteString(IdentityIdentifier);
        oprot.WriteFieldEnd();
      }
      // The map header carries key type I32, value type String and the entry count taken from
      // Count before the entries are written.
      if (SnsAccounts != null && __isset.snsAccounts) {
        field.Name = "snsAccounts";
        field.Type = TType.Map;
        field.ID = 42;
        oprot.WriteFieldBegin(field);
        {
          oprot.WriteMapBegin(new TMap(TType.I32, TType.String, SnsAccounts.Count));
          // Iterates the keys and looks each value up through the indexer. The dictionary must not
          // be changed from elsewhere while this runs, or enumeration throws.
          foreach (SnsIdType _iter0 in SnsAccounts.Keys)
          {
            // Enum keys go out as their underlying int, which mirrors the cast Read applies when
            // decoding them.
            oprot.WriteI32((int)_iter0);
            oprot.WriteString(SnsAccounts[_iter0]);
          }
          oprot.WriteMapEnd();
        }
        oprot.WriteFieldEnd();
      }
      if (__isset.phoneRegistration) {
        field.Name = "phoneRegistration";
        field.Type = TType.Bool;
        field.ID = 43;
        oprot.WriteFieldBegin(field);
        oprot.WriteBool(PhoneRegistration);
        oprot.WriteFieldEnd();
      }
      if (__isset.emailConfirmationStatus) {
        field.Name = "emailConfirmationStatus";
        field.Type = TType.I32;
        field.ID = 44;
        oprot.WriteFieldBegin(field);
        oprot.WriteI32((int)EmailConfirmationStatus);
        oprot.WriteFieldEnd();
      }
      if (PreferenceLocale != null && __isset.preferenceLocale) {
        field.Name = "preferenceLocale";
        field.Type = TType.String;
        field.ID = 50;
        oprot.WriteFieldBegin(field);
        oprot.WriteString(PreferenceLocale);
        oprot.WriteFieldEnd();
      }
      if (CustomModes != null && __isset.customModes) {
        field.Name = "customModes";
        field.Type = TType.Map;
        field.ID = 60;
        oprot.WriteFieldBegin(field);
        {
          // Same layout as the field 42 map: an I32 to String header with the count, then key and
          // value pairs in the dictionary's enumeration order.
          oprot.WriteMapBegin(new TMap(TType.I32, TType.String, CustomModes.Count));
          foreach (CustomMode _iter1 in CustomModes.Keys)
          {
            oprot.WriteI32((int)_iter1);
            oprot.WriteString(CustomModes[_iter1]);
          }
          oprot.WriteMapEnd();
        }
        oprot.WriteFieldEnd();
      }
      // The stop marker tells a reader that no more fields follow, and Read's loop depends on it
      // to end. Omitting it would leave the struct open on the wire.
      oprot.WriteFieldStop();
      oprot.WriteStructEnd();
    }

    /// <summary>
    /// Builds a one-line dump of all properties in declaration order. It ignores __isset, so unset
    /// fields print their defaults and look the same as set ones.
    /// </summary>
    public override string ToString() {
      System.Text.StringBuilder __sb = new System.Text.StringBuilder("Settings(");
      __sb.Append("NotificationEnable: ");
      __sb.Append(NotificationEnable);
      __sb.Append(",NotificationMuteExpiration: ");
      __sb.Append(NotificationMuteExpiration);
      __sb.Append(",NotificationNewMessage: ");
      __sb.Append(NotificationNewMessage);
      __sb.Append(",NotificationGroupInvitation: ");
      __sb.Append(NotificationGroupInvitation);
      __sb.Append(",NotificationShowMessage: ");
      __sb.Append(NotificationShowMessage);
      __sb.Append(",NotificationIncomingCall: ");
      __sb.Append(NotificationIncomingCall);
      __sb.Append(",NotificationSoundMessage: ");
      // StringBuilder.Append on a null string appends nothing, so a null sound name shows as an
      // empty value after the label.
      __sb.Append(NotificationSoundMessage);
      __sb.Append(",NotificationSoundGroup: ");
      __sb.Append(NotificationSoundGroup);
      __sb.Append(",NotificationDisabledWithSub: ");
      __sb.Append(NotificationDisabledWithSub);
      __sb.Append(",PrivacySyncContacts: ");
      __sb.Append(PrivacySyncContacts);
      __sb.Append(",PrivacySearchByPhoneNumber: ");
      __sb.Append(PrivacySearchByPhoneNumber);
      __sb.Append(",PrivacySearchByUserid: ");
      __sb.Append(PrivacySearchByUserid);
      __sb.Append(",PrivacySearchByEmail: ");
      __sb.Append(PrivacySearchByEmail);
      __sb.Append(",PrivacyAllowSecondaryDeviceLogin: ");
      __sb.Append(PrivacyAllowSecondaryDeviceLogin);
      __sb.Append(",PrivacyProfileImagePostToMyhome: ");
      __sb.Append(PrivacyProfileImagePostToMyhome);
      __sb.Append(",PrivacyReceiveMessagesFromNotFriend: ");
      __sb.Append(PrivacyReceiveMessagesFromNotFriend);
      __sb.Append(",ContactMyTicket: ");
      __sb.Append(ContactMyTicket);
      __sb.Append(",IdentityProvider: ");
      __sb.Append(IdentityProvider);
      __sb.Append(",IdentityIdentifier: ");
      __sb.Append(IdentityIdentifier);
      __sb.Append(",SnsAccounts: ");
      // Append on a Dictionary uses its object ToString, which gives the type name rather than the
      // entries, so map contents do not appear in the output.
      __sb.Append(SnsAccounts);
      __sb.Append(",PhoneRegistration: ");
      __sb.Append(PhoneRegistration);
      __sb.Append(",EmailConfirmationStatus: ");
      // Enum values are appended through their ToString, giving the member name, or the bare
      // number when the value matches no named member.
      __sb.Append(EmailConfirmationStatus);
      __sb.Append(",PreferenceLocale: ");
      __sb.Append(PreferenceLocale);
      __sb.Append(",CustomModes: ");
      __sb.Append(CustomModes);
      __sb.Append(")");
      return __sb.ToString();
    }
  }

}
