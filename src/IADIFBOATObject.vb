''' <summary>
''' Collects one boat listing as text fields that a caller fills through property setters and reads
''' back through getters. Each setter stores its input only after
''' Utility_ADS_GENERAL.EncodeStringToWeb, so reading a property returns the encoded form, not what
''' was assigned. Class, make, motor type and fuel are first looked up with GetValueFromXML in a
''' BOAT legal-values list keyed by the input name, and the lookup result, not the input, is what
''' gets encoded and stored. Equipment items go into a list through EquipmentAdd. No setter here
''' reads another field, so properties can be set in any order.
''' </summary>
Public Class IADIFBOATObject
    ''' <summary>
    ''' Order, date and address fields. None of their setters checks format, so a malformed date is
    ''' stored as given once encoded.
    ''' </summary>
    Private m_ORDERNO As String
    Private m_FROMDATE As String
    Private m_TODATE As String
    Private m_USER_REFERENCE As String
    Private m_STREETADDRESS As String
    Private m_ZIPCODE As String
    Private m_COUNTRYCODE As String
    Private m_ADDRESS3 As String

    ''' <summary>
    ''' Boat details. BOAT_CLASS, BOAT_MAKE, MOTORTYPE and FUEL hold lookup results, and the rest
    ''' hold the caller's text. Measurements, year and counts are strings with no numeric check, so
    ''' a value like "12,5" is kept as text.
    ''' </summary>
    Private m_BOAT_CLASS As String
    Private m_BOAT_MAKE As String
    Private m_BOAT_MODEL As String
    Private m_LENGTH_CM As String
    Private m_YEAR_MODEL As String
    Private m_WIDTH As String
    Private m_DEPTH As String
    Private m_WEIGHT As String
    Private m_REGNO As String
    Private m_EXTERIOR_COLOUR_MAIN As String
    Private m_MATERIAL As String
    Private m_NO_OF_SEATS As String
    Private m_NO_OF_SLEEPERS As String
    Private m_MOTORMAKE As String
    Private m_MOTORTYPE As String
    Private m_MOTORSIZE As String
    Private m_FUEL As String


    ''' <summary>
    ''' Contact and price fields, each stored encoded with no format check. AMOUNT is text, not a
    ''' number.
    ''' </summary>
    Private m_NAME As String
    Private m_PHONE As String
    Private m_MOBILE As String
    Private m_EMAIL As String
    Private m_FAX As String
    Private m_URL As String
    Private m_AMOUNT As String

    Private m_DESCRIPTION As String
    ''' <summary>
    ''' Spelled with a double underscore here and with a single one in IADIFCARObject, so callers
    ''' must use each class's own spelling.
    ''' </summary>
    Private m_att_OVERWRITE_MMO__MODUS As String
    Private m_HEADING As String


    ''' <summary>
    ''' Encoded like the other plain fields, and no set of allowed values is checked here.
    ''' </summary>
    Property att_OVERWRITE_MMO__MODUS() As String
        Get
            Return (Me.m_att_OVERWRITE_MMO__MODUS)
        End Get
        Set(ByVal Value As String)
            Me.m_att_OVERWRITE_MMO__MODUS = Utility_ADS_GENERAL.EncodeStringToWeb(Value)
        End Set
    End Property


    Property ORDERNO() As String
        Get
            Return (Me.m_ORDERNO)
        End Get
        Set(ByVal Value As String)
            Me.m_ORDERNO = Utility_ADS_GENERAL.EncodeStringToWeb(Value)
        End Set
    End Property

    ''' <summary>
    ''' Dates are plain strings here. Unlike REGISTRATION_FIRST on the car object, no pattern check
    ''' or fallback value applies.
    ''' </summary>
    Property FROMDATE() As String
        Get
            Return (Me.m_FROMDATE)
        End Get
        Set(ByVal Value As String)
            Me.m_FROMDATE = Utility_ADS_GENERAL.EncodeStringToWeb(Value)
        End Set
    End Property

    Property TODATE() As String
        Get
            Return (Me.m_TODATE)
        End Get
        Set(ByVal Value As String)
            Me.m_TODATE = Utility_ADS_GENERAL.EncodeStringToWeb(Value)
        End Set
    End Property


    Property USER_REFERENCE() As String
        Get
            Return (Me.m_USER_REFERENCE)
        End Get
        Set(ByVal Value As String)
            Me.m_USER_REFERENCE = Utility_ADS_GENERAL.EncodeStringToWeb(Value)
        End Set
    End Property

    Property STREETADDRESS() As String
        Get
            Return (Me.m_STREETADDRESS)
        End Get
        Set(ByVal Value As String)
            Me.m_STREETADDRESS = Utility_ADS_GENERAL.EncodeStringToWeb(Value)
        End Set
    End Property


    Property ZIPCODE() As String
        Get
            Return (Me.m_ZIPCODE)
        End Get
        Set(ByVal Value As String)
            Me.m_ZIPCODE = Utility_ADS_GENERAL.EncodeStringToWeb(Value)
        End Set
    End Property

    Property COUNTRYCODE() As String
        Get
            Return (Me.m_COUNTRYCODE)
        End Get
        Set(ByVal Value As String)
            Me.m_COUNTRYCODE = Utility_ADS_GENERAL.EncodeStringToWeb(Value)
        End Set
    End Property


    Property ADDRESS3() As String
        Get
            Return (Me.m_ADDRESS3)
        End Get
        Set(ByVal Value As String)
            Me.m_ADDRESS3 = Utility_ADS_GENERAL.EncodeStringToWeb(Value)
        End Set
    End Property


    Property BOAT_CLASS() As String
        Get
            Return (Me.m_BOAT_CLASS)
        End Get
        Set(ByVal Value As String)
            ' The raw name goes straight into the XPath predicate @name='...', and CLASS tells the
            ' lookup which element to read. The first assignment holds the lookup result and the
            ' second replaces it with its encoded form, so the input itself is never stored. The
            ' input must not contain a single quote, since it sits inside a single-quoted XPath
            ' literal.
            Me.m_BOAT_CLASS = Utility_ADS_GENERAL.GetValueFromXML( _
                                "finn_ad", _
                                "/LEGALVALUES/BOAT/BOAT_CLASS/CLASS[@name='" & Value & "']", _
                                "CLASS", _
                                Nothing, _
                                True)
            ' Encoding runs after the lookup, so the XPath always sees the unencoded input.
            Me.m_BOAT_CLASS = Utility_ADS_GENERAL.EncodeStringToWeb(Me.m_BOAT_CLASS)
        End Set
    End Property

    Property BOAT_MAKE() As String
        Get
            Return (Me.m_BOAT_MAKE)
        End Get
        Set(ByVal Value As String)
            ' Same lookup-then-encode pattern as BOAT_CLASS, against the BOAT_MAKE list and its
            ' MAKE elements.
            Me.m_BOAT_MAKE = Utility_ADS_GENERAL.GetValueFromXML( _
                                "finn_ad", _
                                "/LEGALVALUES/BOAT/BOAT_MAKE/MAKE[@name='" & Value & "']", _
                                "MAKE", _
                                Nothing, _
                                True)
            Me.m_BOAT_MAKE = Utility_ADS_GENERAL.EncodeStringToWeb(Me.m_BOAT_MAKE)
        End Set
    End Property

    ''' <summary>
    ''' BOAT_MODEL has no lookup and no link to BOAT_MAKE, unlike MODEL on the car object, which
    ''' filters under the stored make. Here make and model can be set in either order.
    ''' </summary>
    Property BOAT_MODEL() As String
        Get
            Return (Me.m_BOAT_MODEL)
        End Get
        Set(ByVal Value As String)
            Me.m_BOAT_MODEL = Utility_ADS_GENERAL.EncodeStringToWeb(Value)
        End Set
    End Property


    ''' <summary>
    ''' No conversion or range check happens, so "-5" or "" is stored encoded as it is.
    ''' </summary>
    Property LENGTH_CM() As String
        Get
            Return (Me.m_LENGTH_CM)
        End Get
        Set(ByVal Value As String)
            Me.m_LENGTH_CM = Utility_ADS_GENERAL.EncodeStringToWeb(Value)
        End Set
    End Property


    Property YEAR_MODEL() As String
        Get
            Return (Me.m_YEAR_MODEL)
        End Get
        Set(ByVal Value As String)
            Me.m_YEAR_MODEL = Utility_ADS_GENERAL.EncodeStringToWeb(Value)
        End Set
    End Property


    Property WIDTH() As String
        Get
            Return (Me.m_WIDTH)
        End Get
        Set(ByVal Value As String)
            Me.m_WIDTH = Utility_ADS_GENERAL.EncodeStringToWeb(Value)
        End Set
    End Property


    Property DEPTH() As String
        Get
            Return (Me.m_DEPTH)
        End Get
        Set(ByVal Value As String)
            Me.m_DEPTH = Utility_ADS_GENERAL.EncodeStringToWeb(Value)
        End Set
    End Property


    Property WEIGHT() As String
        Get
            Return (Me.m_WEIGHT)
        End Get
        Set(ByVal Value As String)
            Me.m_WEIGHT = Utility_ADS_GENERAL.EncodeStringToWeb(Value)
        End Set
    End Property


    Property REGNO() As String
        Get
            Return (Me.m_REGNO)
        End Get
        Set(ByVal Value As String)
            Me.m_REGNO = Utility_ADS_GENERAL.EncodeStringToWeb(Value)
        End Set
    End Property


    Property EXTERIOR_COLOUR_MAIN() As String
        Get
            Return (Me.m_EXTERIOR_COLOUR_MAIN)
        End Get
        Set(ByVal Value As String)
            Me.m_EXTERIOR_COLOUR_MAIN = Utility_ADS_GENERAL.EncodeStringToWeb(Value)
        End Set
    End Property


    Property MATERIAL() As String
        Get
            Return (Me.m_MATERIAL)
        End Get
        Set(ByVal Value As String)
            Me.m_MATERIAL = Utility_ADS_GENERAL.EncodeStringToWeb(Value)
        End Set
    End Property


    Property NO_OF_SEATS() As String
        Get
            Return (Me.m_NO_OF_SEATS)
        End Get
        Set(ByVal Value As String)
            Me.m_NO_OF_SEATS = Utility_ADS_GENERAL.EncodeStringToWeb(Value)
        End Set
    End Property


    Property NO_OF_SLEEPERS() As String
        Get
            Return (Me.m_NO_OF_SLEEPERS)
        End Get
        Set(ByVal Value As String)
            Me.m_NO_OF_SLEEPERS = Utility_ADS_GENERAL.EncodeStringToWeb(Value)
        End Set
    End Property


    Property MOTORMAKE() As String
        Get
            Return (Me.m_MOTORMAKE)
        End Get
        Set(ByVal Value As String)
            Me.m_MOTORMAKE = Utility_ADS_GENERAL.EncodeStringToWeb(Value)
        End Set
    End Property


    Property MOTORTYPE() As String
        Get
            Return (Me.m_MOTORTYPE)
        End Get
        Set(ByVal Value As String)
            ' Looked up under BOAT_MOTORTYPE before encoding, while MOTORMAKE and MOTORSIZE beside
            ' it are stored as given.
            Me.m_MOTORTYPE = Utility_ADS_GENERAL.GetValueFromXML( _
                                "finn_ad", _
                                "/LEGALVALUES/BOAT/BOAT_MOTORTYPE/MOTORTYPE[@name='" & Value & "']", _
                                "MOTORTYPE", _
                                Nothing, _
                                True)
            Me.m_MOTORTYPE = Utility_ADS_GENERAL.EncodeStringToWeb(Me.m_MOTORTYPE)
        End Set
    End Property


    Property MOTORSIZE() As String
        Get
            Return (Me.m_MOTORSIZE)
        End Get
        Set(ByVal Value As String)
            Me.m_MOTORSIZE = Utility_ADS_GENERAL.EncodeStringToWeb(Value)
        End Set
    End Property


    Property FUEL() As String
        Get
            Return (Me.m_FUEL)
        End Get
        Set(ByVal Value As String)
            ' Boat fuel uses its own BOAT_FUEL list with FUEL elements, separate from the car's
            ' CAR_FUEL list, so the two classes look up the same input in different lists.
            Me.m_FUEL = Utility_ADS_GENERAL.GetValueFromXML( _
                                "finn_ad", _
                                "/LEGALVALUES/BOAT/BOAT_FUEL/FUEL[@name='" & Value & "']", _
                                "FUEL", _
                                Nothing, _
                                True)
            Me.m_FUEL = Utility_ADS_GENERAL.EncodeStringToWeb(Me.m_FUEL)
        End Set
    End Property


    Property NAME() As String
        Get
            Return (Me.m_NAME)
        End Get
        Set(ByVal Value As String)
            Me.m_NAME = Utility_ADS_GENERAL.EncodeStringToWeb(Value)
        End Set
    End Property


    Property PHONE() As String
        Get
            Return (Me.m_PHONE)
        End Get
        Set(ByVal Value As String)
            Me.m_PHONE = Utility_ADS_GENERAL.EncodeStringToWeb(Value)
        End Set
    End Property


    Property MOBILE() As String
        Get
            Return (Me.m_MOBILE)
        End Get
        Set(ByVal Value As String)
            Me.m_MOBILE = Utility_ADS_GENERAL.EncodeStringToWeb(Value)
        End Set
    End Property


    Property EMAIL() As String
        Get
            Return (Me.m_EMAIL)
        End Get
        Set(ByVal Value As String)
            Me.m_EMAIL = Utility_ADS_GENERAL.EncodeStringToWeb(Value)
        End Set
    End Property


    Property FAX() As String
        Get
            Return (Me.m_FAX)
        End Get
        Set(ByVal Value As String)
            Me.m_FAX = Utility_ADS_GENERAL.EncodeStringToWeb(Value)
        End Set
    End Property


    Property URL() As String
        Get
            Return (Me.m_URL)
        End Get
        Set(ByVal Value As String)
            Me.m_URL = Utility_ADS_GENERAL.EncodeStringToWeb(Value)
        End Set
    End Property


    Property AMOUNT() As String
        Get
            Return (Me.m_AMOUNT)
        End Get
        Set(ByVal Value As String)
            Me.m_AMOUNT = Utility_ADS_GENERAL.EncodeStringToWeb(Value)
        End Set
    End Property


    Property DESCRIPTION() As String
        Get
            Return (Me.m_DESCRIPTION)
        End Get
        Set(ByVal Value As String)
            ' Value must not be Nothing, since Replace is called on it. Only CR LF pairs become
            ' "<br>", and a lone CR or LF stays as it is; for example "a" & vbCrLf & "b" becomes
            ' "a<br>b" before encoding.
            Value = Value.Replace(Chr(13) + Chr(10).ToString, "<br>")
            Me.m_DESCRIPTION = Utility_ADS_GENERAL.EncodeStringToWeb(Value)
        End Set
    End Property


    Property HEADING() As String
        Get
            Return (Me.m_HEADING)
        End Get
        Set(ByVal Value As String)
            Me.m_HEADING = Utility_ADS_GENERAL.EncodeStringToWeb(Value)
        End Set
    End Property


    ''' <summary>
    ''' Starts empty for each new object, keeps duplicates and preserves the order in which items
    ''' were added.
    ''' </summary>
    Dim m_colEquipment As New System.Collections.Generic.List(Of String)
    ''' <summary>
    ''' Returns the list itself, not a copy, so items added through it skip the encoding that
    ''' EquipmentAdd applies.
    ''' </summary>
    ReadOnly Property colEquipment() As System.Collections.Generic.List(Of String)
        Get
            Return Me.m_colEquipment
        End Get
    End Property

    ''' <summary>
    ''' Encodes each item before appending it. Unlike the car object's EquipmentAdd, no lookup is
    ''' tried, so every item is stored as encoded input.
    ''' </summary>
    Public Sub EquipmentAdd(ByVal p_strValue As String)
        Dim encValue As String = Utility_ADS_GENERAL.EncodeStringToWeb(p_strValue)
        Me.m_colEquipment.Add(encValue)
    End Sub
End Class
