' Defines the RT+ content-type codes as one enum whose members run without gaps from 0 to 63, the
' range a six-bit field can hold. Every member carries a Description attribute with a display name
' and a Category attribute naming its group, both from System.ComponentModel, so callers can read
' them by reflection instead of keeping separate lookup tables. Group membership follows from
' value ranges as well as from the Category text.
Imports System.ComponentModel

Namespace RTPlus
  ''' <summary>
  ''' Classe per la gestione dei dati RT+
  ''' </summary>
  Public Module LibRTPlus
    ''' <summary>
    ''' Enumerator RT+ Class
    ''' </summary>
    Public Enum ENUM_RT_PLUS
      ''' <summary>
      ''' Zero is the default of any uninitialised ENUM_RT_PLUS variable, so an unset field reads as
      ''' this placeholder rather than as a real content type.
      ''' </summary>
      <Description("None"), Category("Dummy")> _
      DUMMY_CLASS = 0

      ''' <summary>
      ''' The Item group spans 1 to 11; the Category strings are the only marker of group
      ''' boundaries, so a new member must repeat its group's exact Category text.
      ''' </summary>
      <Description("Title"), Category("Item")> _
      ITEM_TITLE = 1
      <Description("Album"), Category("Item")> _
      ITEM_ALBUM = 2
      <Description("Track Number"), Category("Item")> _
      ITEM_TRACKNUMBER = 3
      <Description("Artist"), Category("Item")> _
      ITEM_ARTIST = 4
      <Description("Composition"), Category("Item")> _
      ITEM_COMPOSITION = 5
      <Description("Movement"), Category("Item")> _
      ITEM_MOVEMENT = 6
      <Description("Conductor"), Category("Item")> _
      ITEM_CONDUCTOR = 7
      <Description("Composer"), Category("Item")> _
      ITEM_COMPOSER = 8
      <Description("Band"), Category("Item")> _
      ITEM_BAND = 9
      <Description("Comment"), Category("Item")> _
      ITEM_COMMENT = 10
      <Description("Genre"), Category("Item")> _
      ITEM_GENRE = 11

      ''' <summary>
      ''' The Info group spans 12 to 30; converting the integer 20 to this enum, for example, yields
      ''' INFO_EVENT.
      ''' </summary>
      <Description("News"), Category("Info")> _
      INFO_NEWS = 12
      <Description("Local News"), Category("Info")> _
      INFO_NEWS_LOCAL = 13
      <Description("StockMarket"), Category("Info")> _
      INFO_STOCKMARKET = 14
      <Description("Sport"), Category("Info")> _
      INFO_SPORT = 15
      <Description("Lottery"), Category("Info")> _
      INFO_LOTTERY = 16
      <Description("Horoscope"), Category("Info")> _
      INFO_HOROSCOPE = 17
      <Description("Daily Diversion"), Category("Info")> _
      INFO_DAILY_DIVERSION = 18
      <Description("Health"), Category("Info")> _
      INFO_HEALTH = 19
      <Description("Event"), Category("Info")> _
      INFO_EVENT = 20
      <Description("Scene"), Category("Info")> _
      INFO_SCENE = 21
      <Description("Cinema"), Category("Info")> _
      INFO_CINEMA = 22
      <Description("TV"), Category("Info")> _
      INFO_TV = 23
      <Description("Date Time"), Category("Info")> _
      INFO_DATE_TIME = 24
      <Description("Weather"), Category("Info")> _
      INFO_WEATHER = 25
      <Description("Traffic"), Category("Info")> _
      INFO_TRAFFIC = 26
      <Description("Allarm"), Category("Info")> _
      INFO_ALARM = 27
      <Description("Advertisement"), Category("Info")> _
      INFO_ADVERTISEMENT = 28
      <Description("URL"), Category("Info")> _
      INFO_URL = 29
      <Description("Other"), Category("Info")> _
      INFO_OTHER = 30

      ''' <summary>
      ''' The Programme group spans 31 to 40.
      ''' </summary>
      <Description("Short Station Name"), Category("Programme")> _
      STATIONNAME_SHORT = 31
      <Description("Long Station Name"), Category("Programme")> _
      STATIONNAME_LONG = 32
      <Description("EPG Info Now"), Category("Programme")> _
      PROGRAMME_NOW = 33
      <Description("EPG Info Next"), Category("Programme")> _
      PROGRAMME_NEXT = 34
      <Description("Part Radio Show"), Category("Programme")> _
      PROGRAMME_PART = 35
      <Description("Host Radio Show"), Category("Programme")> _
      PROGRAMME_HOST = 36
      <Description("Editorial Staff Name"), Category("Programme")> _
      PROGRAMME_EDITORIAL_STAFF = 37
      <Description("Frequency Radio Show"), Category("Programme")> _
      PROGRAMME_FREQUENCY = 38
      <Description("Homepage Radio Show"), Category("Programme")> _
      PROGRAMME_HOMEPAGE = 39
      <Description("Sub Channel Radio Show Name"), Category("Programme")> _
      PROGRAMME_SUBCHANNEL = 40

      ''' <summary>
      ''' The Interactivity group spans 41 to 53.
      ''' </summary>
      <Description("Phone Hotline"), Category("Interactivity")> _
      PHONE_HOTLINE = 41
      <Description("Phone Studio"), Category("Interactivity")> _
      PHONE_STUDIO = 42
      <Description("Phone Other"), Category("Interactivity")> _
      PHONE_OTHER = 43
      <Description("SMS Studio"), Category("Interactivity")> _
      SMS_STUDIO = 44
      <Description("SMS Other"), Category("Interactivity")> _
      SMS_OTHER = 45
      <Description("Email Hotline"), Category("Interactivity")> _
      EMAIL_HOTLINE = 46
      <Description("Email Studio"), Category("Interactivity")> _
      EMAIL_STUDIO = 47
      <Description("Email Other"), Category("Interactivity")> _
      EMAIL_OTHER = 48
      <Description("MMS Other"), Category("Interactivity")> _
      MMS_OTHER = 49
      <Description("Chat"), Category("Interactivity")> _
      CHAT = 50
      <Description("Chat Centre"), Category("Interactivity")> _
      CHAT_CENTRE = 51
      <Description("Vote Question"), Category("Interactivity")> _
      VOTE_QUESTION = 52
      <Description("Vote Centre"), Category("Interactivity")> _
      VOTE_CENTRE = 53

      ''' <summary>
      ''' Values 54 and 55 carry the Description "----", which the private members below repeat, so
      ''' mapping a description string back to a member is ambiguous for these five entries.
      ''' </summary>
      <Description("----"), Category("rfu")> _
      RFU_NONE1 = 54
      <Description("----"), Category("rfu")> _
      RFU_NONE2 = 55

      ''' <summary>
      ''' The private group spans 56 to 58 and is told apart from the rfu pair only by its Category.
      ''' </summary>
      <Description("----"), Category("Private Classes")> _
      PRIVATE_NONE1 = 56
      <Description("----"), Category("Private Classes")> _
      PRIVATE_NONE2 = 57
      <Description("----"), Category("Private Classes")> _
      PRIVATE_NONE3 = 58

      ''' <summary>
      ''' The Category text "Description" here is a group name and is unrelated to the Description
      ''' attribute on each member; this group spans 59 to 63.
      ''' </summary>
      <Description("Place"), Category("Description")> _
      PLACE = 59
      <Description("Appointment"), Category("Description")> _
      APPOINTMENT = 60
      <Description("Identifier"), Category("Description")> _
      IDENTIFIER = 61
      <Description("Purchase"), Category("Description")> _
      PURCHASE = 62
      ''' <summary>
      ''' 63 is the largest value; a code above it converts to an ENUM_RT_PLUS that matches no named
      ''' member and has no attributes to read.
      ''' </summary>
      <Description("Get Data"), Category("Description")> _
      GET_DATA = 63
    End Enum

  End Module
End Namespace
