''' <summary>
''' Collects one car listing as text fields filled through property setters. The last step of each
''' setter stores its field through Utility_ADS_GENERAL.EncodeStringToWeb, so getters return encoded
''' text. Several setters first replace the input with a GetValueFromXML lookup in a CAR
''' legal-values list, and YEAR_MODEL and REGISTRATION_FIRST swap a malformed value for a fixed
''' placeholder. Some setters read fields set earlier: MODEL looks up under the stored make, so MAKE
''' must be set first, and the registration-tax flag rewrites TOTAL using REGISTRATION, so both must
''' be set before it. EquipmentAdd prefers a looked-up name and falls back to the encoded input.
''' </summary>
Public Class IADIFCARObject
    ''' <summary>
    ''' Order, date and address fields. FROMDATE and TODATE are stored without a format check,
    ''' unlike REGISTRATION_FIRST.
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
    ''' Vehicle fields. MAKE, MODEL, REGISTRATION_CLASS, BODY_TYPE, EXTERIOR_COLOUR_MAIN, FUEL and
    ''' the two search-key attributes hold lookup results rather than the caller's text.
    ''' </summary>
    Private m_MAKE As String
    Private m_MODEL As String
    Private m_MODEL_SPECIFICATION As String
    Private m_YEAR_MODEL As String
    Private m_REGISTRATION_FIRST As String
    Private m_REGISTRATION_CLASS As String
    Private m_BODY_TYPE As String
    Private m_MILEAGE As String
    ''' <summary>
    ''' Set by TOTAL, but also rewritten by the registration-tax setter, which subtracts
    ''' REGISTRATION and writes Double.ToString output without encoding.
    ''' </summary>
    Private m_TOTAL As String
    Private m_REGISTRATION As String
    Private m_EXTERIOR_COLOUR_MAIN As String
    Private m_EXTERIOR_COLOUR As String
    Private m_INTERIOR_COLOUR As String
    Private m_NO_OF_DOORS As String
    Private m_NO_OF_SEATS As String
    Private m_EFFECT As String
    Private m_VOLUME As String
    Private m_FUEL As String
    Private m_TRANSMISSION As String
    Private m_WEIGHT As String
    Private m_WHEEL_DRIVE As String
    Private m_DESCRIPTION As String
    Private m_NO_OF_OWNERS As String
    Private m_REGNO As String
    Private m_NAME As String
    Private m_PHONE As String
    Private m_MOBILE As String
    Private m_EMAIL As String
    Private m_FAX As String
    Private m_URL As String
    ''' <summary>
    ''' Of the three price flags, only the registration-tax one transforms its input. The road-tax
    ''' and re-registration flags are stored as given.
    ''' </summary>
    Private m_att_MOTOR_PRICE_REGISTRATIONTAX_INCLUDED As String
    Private m_att_MOTOR_PRICE_ROADTAX_INCLUDED As String
    Private m_att_MOTOR_PRICE_REREGISTRATION_EXEMPTION As String
    Private m_att_TRANSMISSION_SEARCHKEY As String
    Private m_att_WHEEL_DRIVE_SEARCHKEY As String
    Private m_att_OVERWRITE_MMO_MODUS As String

    ''' <summary>
    ''' Service and warranty fields. The two warranty amounts turn an input of exactly "0" into an
    ''' empty string.
    ''' </summary>
    Private m_CAR_SERVICE_HISTORY As String
    Private m_WARRANTY_DURATION As String
    Private m_WARRANTY_DISTANCE As String
    Private m_WARRANTY_URL As String
    Private m_WARRANTY As String


    Property att_OVERWRITE_MMO_MODUS() As String
        Get
            Return (Me.m_att_OVERWRITE_MMO_MODUS)
        End Get
        Set(ByVal Value As String)
            Me.m_att_OVERWRITE_MMO_MODUS = Utility_ADS_GENERAL.EncodeStringToWeb(Value)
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


    Property MAKE() As String
        Get
            Return (Me.m_MAKE)
        End Get
        Set(ByVal Value As String)
            ' Only the lowercase ë is replaced, so the name used in the XPath predicate has no ë.
            ' Other accented letters, and an uppercase Ë, pass through unchanged.
            Value = Replace(Value, "ë", "e")
            ' The stored make is the lookup result in encoded form. MODEL later matches it against
            ' an attribute of the make nodes, so this value is the key that links the two
            ' properties.
            Me.m_MAKE = Utility_ADS_GENERAL.GetValueFromXML( _
                            "finn_ad", _
                            "/LEGALVALUES/CAR/CAR_MAKE/M[@name='" & Value & "']", _
                            "M", _
                            Nothing, _
                            True)
            Me.m_MAKE = Utility_ADS_GENERAL.EncodeStringToWeb(Me.m_MAKE)
        End Set
    End Property


    Property MODEL() As String
        Get
            Return (Me.m_MODEL)
        End Get
        Set(ByVal Value As String)
            ' Single quotes are doubled because the value is placed inside the single-quoted
            ' filter "name like '...'". Without this, a model named a'b would end the literal
            ' early. Value must not be Nothing, since Replace is called on it.
            Value = Value.Replace("'", "''")
            ' The make node is chosen by the stored, already encoded m_MAKE rather than by a name,
            ' and the MO children are then filtered by the like pattern. If MAKE has not been set,
            ' m_MAKE is Nothing and concatenation turns the predicate into a comparison with ''.
            Me.m_MODEL = Utility_ADS_GENERAL.GetValueFromXML( _
                            "finn_ad", _
                            "/LEGALVALUES/CAR/CAR_MAKE/M[@finn_ad='" & Me.m_MAKE & "']", _
                            "MO", _
                            "name like '" & Value & "'", _
                            True)
            Me.m_MODEL = Utility_ADS_GENERAL.EncodeStringToWeb(Me.m_MODEL)
        End Set
    End Property


    Property MODEL_SPECIFICATION() As String
        Get
            Return (Me.m_MODEL_SPECIFICATION)
        End Get
        Set(ByVal Value As String)
            Me.m_MODEL_SPECIFICATION = Utility_ADS_GENERAL.EncodeStringToWeb(Value)
        End Set
    End Property


    Property YEAR_MODEL() As String
        Get
            Return (Me.m_YEAR_MODEL)
        End Get
        Set(ByVal Value As String)
            Dim cod_ret As String = Value
            ' Accepts exactly four ASCII digits: "2015" is kept, while "15", "2015a" or "" become
            ' "0000". The year is not range-checked, so "0001" passes. Value must not be Nothing,
            ' since Regex.IsMatch throws on null.
            Dim r As System.Text.RegularExpressions.Regex = New _
                System.Text.RegularExpressions.Regex( _
                            "^(([0-9])([0-9])([0-9])([0-9]))$")
            If r.IsMatch(Value) = False Then
                cod_ret = "0000"
            End If

            Me.m_YEAR_MODEL = Utility_ADS_GENERAL.EncodeStringToWeb(cod_ret)
        End Set
    End Property


    Property REGISTRATION_FIRST() As String
        Get
            Return (Me.m_REGISTRATION_FIRST)
        End Get
        Set(ByVal Value As String)
            Dim cod_ret As String = Value
            ' Requires two digits, a dot, two digits, a dot and four digits. "05.03.2010" is kept,
            ' while "5.3.2010" or "2010-03-05" become "01.01.0001". Only the shape is checked, so
            ' "31.02.2010" passes.
            Dim r As System.Text.RegularExpressions.Regex = New _
                System.Text.RegularExpressions.Regex( _
                            "^[0-9][0-9][.][0-9][0-9][.][0-9][0-9][0-9][0-9]$")
            If r.IsMatch(Value) = False Then cod_ret = "01.01.0001"

            Me.m_REGISTRATION_FIRST = Utility_ADS_GENERAL.EncodeStringToWeb(cod_ret)
        End Set
    End Property


    Property REGISTRATION_CLASS() As String
        Get
            Return (Me.m_REGISTRATION_CLASS)
        End Get
        Set(ByVal Value As String)
            ' Looked up in CAR_REGISTRATION_CLASS under C elements and then encoded, so the raw
            ' input is not stored.
            Me.m_REGISTRATION_CLASS = Utility_ADS_GENERAL.GetValueFromXML( _
                                            "finn_ad", _
                                            "/LEGALVALUES/CAR/CAR_REGISTRATION_CLASS/C[@name='" & Value & "']", _
                                            "C", _
                                            Nothing, _
                                            True)
            Me.m_REGISTRATION_CLASS = Utility_ADS_GENERAL.EncodeStringToWeb(Me.m_REGISTRATION_CLASS)
        End Set
    End Property


    Property BODY_TYPE() As String
        Get
            Return (Me.m_BODY_TYPE)
        End Get
        Set(ByVal Value As String)
            ' Same lookup-then-encode pattern, against CAR_BODY_TYPE and its B elements.
            Me.m_BODY_TYPE = Utility_ADS_GENERAL.GetValueFromXML( _
                                            "finn_ad", _
                                            "/LEGALVALUES/CAR/CAR_BODY_TYPE/B[@name='" & Value & "']", _
                                            "B", _
                                            Nothing, _
                                            True)
            Me.m_BODY_TYPE = Utility_ADS_GENERAL.EncodeStringToWeb(Me.m_BODY_TYPE)
        End Set
    End Property


    ''' <summary>
    ''' Stored as given with no numeric check, so any units or separators in the text remain.
    ''' </summary>
    Property MILEAGE() As String
        Get
            Return (Me.m_MILEAGE)
        End Get
        Set(ByVal Value As String)
            Me.m_MILEAGE = Utility_ADS_GENERAL.EncodeStringToWeb(Value)
        End Set
    End Property


    ''' <summary>
    ''' Reads m_TOTAL and m_REGISTRATION, so TOTAL and REGISTRATION must be set before this flag for
    ''' the subtraction to use them. Example: with TOTAL "300000" and REGISTRATION "80000", setting
    ''' "yes" stores the flag "no" and TOTAL "220000". Each further "yes" subtracts again, and
    ''' setting TOTAL afterwards replaces the reduced value.
    ''' </summary>
    Property att_MOTOR_PRICE_REGISTRATIONTAX_INCLUDED() As String
        Get
            Return (Me.m_att_MOTOR_PRICE_REGISTRATIONTAX_INCLUDED)
        End Get
        Set(ByVal Value As String)
            'This value need to be opposit, finn has different definitions.
            If Value = "yes" Then
                ' When "yes" arrives, the registration tax is taken out of a numeric total, matching
                ' the flipped flag; an empty or non-numeric tax counts as 0. Any other value,
                ' including "Yes", is stored unchanged and leaves TOTAL alone.
                Me.m_att_MOTOR_PRICE_REGISTRATIONTAX_INCLUDED = "no"
                ' The new total comes from Double.ToString under the current culture and bypasses
                ' EncodeStringToWeb, unlike the values TOTAL's own setter stores. A fractional
                ' result may therefore show a comma or a dot depending on that culture.
                If IsNumeric(Me.m_TOTAL) Then Me.m_TOTAL = (System.Convert.ToDouble(Me.m_TOTAL) - If(IsNumeric(Me.m_REGISTRATION), System.Convert.ToDouble(Me.m_REGISTRATION), 0)).ToString()
            Else
                Me.m_att_MOTOR_PRICE_REGISTRATIONTAX_INCLUDED = Value
            End If

            Me.m_att_MOTOR_PRICE_REGISTRATIONTAX_INCLUDED = Utility_ADS_GENERAL.EncodeStringToWeb(Me.m_att_MOTOR_PRICE_REGISTRATIONTAX_INCLUDED)
        End Set
    End Property


    Property att_MOTOR_PRICE_REREGISTRATION_EXEMPTION() As String
        Get
            Return (Me.m_att_MOTOR_PRICE_REREGISTRATION_EXEMPTION)
        End Get
        Set(ByVal Value As String)
            Me.m_att_MOTOR_PRICE_REREGISTRATION_EXEMPTION = Utility_ADS_GENERAL.EncodeStringToWeb(Value)
        End Set
    End Property


    Property att_MOTOR_PRICE_ROADTAX_INCLUDED() As String
        Get
            Return (Me.m_att_MOTOR_PRICE_ROADTAX_INCLUDED)
        End Get
        Set(ByVal Value As String)
            Me.m_att_MOTOR_PRICE_ROADTAX_INCLUDED = Utility_ADS_GENERAL.EncodeStringToWeb(Value)
        End Set
    End Property

    ''' <summary>
    ''' Plain encoded store. The registration-tax flag may later rewrite this field.
    ''' </summary>
    Property TOTAL() As String
        Get
            Return (Me.m_TOTAL)
        End Get
        Set(ByVal Value As String)
            Me.m_TOTAL = Utility_ADS_GENERAL.EncodeStringToWeb(Value)
        End Set
    End Property


    Property REGISTRATION() As String
        Get
            Return (Me.m_REGISTRATION)
        End Get
        Set(ByVal Value As String)
            Me.m_REGISTRATION = Utility_ADS_GENERAL.EncodeStringToWeb(Value)
        End Set
    End Property


    Property EXTERIOR_COLOUR_MAIN() As String
        Get
            Return (Me.m_EXTERIOR_COLOUR_MAIN)
        End Get
        Set(ByVal Value As String)
            ' Only the main colour is looked up. EXTERIOR_COLOUR and INTERIOR_COLOUR below keep
            ' free text.
            Me.m_EXTERIOR_COLOUR_MAIN = Utility_ADS_GENERAL.GetValueFromXML( _
                                            "finn_ad", _
                                            "/LEGALVALUES/CAR/CAR_EXTERIOR_COLOURMAIN/COLOURMAIN[@name='" & Value & "']", _
                                            "COLOURMAIN", _
                                            Nothing, _
                                            True)
            Me.m_EXTERIOR_COLOUR_MAIN = Utility_ADS_GENERAL.EncodeStringToWeb(Me.m_EXTERIOR_COLOUR_MAIN)
        End Set
    End Property


    Property EXTERIOR_COLOUR() As String
        Get
            Return (Me.m_EXTERIOR_COLOUR)
        End Get
        Set(ByVal Value As String)
            Me.m_EXTERIOR_COLOUR = Utility_ADS_GENERAL.EncodeStringToWeb(Value)
        End Set
    End Property


    Property INTERIOR_COLOUR() As String
        Get
            Return (Me.m_INTERIOR_COLOUR)
        End Get
        Set(ByVal Value As String)
            Me.m_INTERIOR_COLOUR = Utility_ADS_GENERAL.EncodeStringToWeb(Value)
        End Set
    End Property


    Property NO_OF_DOORS() As String
        Get
            Return (Me.m_NO_OF_DOORS)
        End Get
        Set(ByVal Value As String)
            Me.m_NO_OF_DOORS = Utility_ADS_GENERAL.EncodeStringToWeb(Value)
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


    Property EFFECT() As String
        Get
            Return (Me.m_EFFECT)
        End Get
        Set(ByVal Value As String)
            Me.m_EFFECT = Utility_ADS_GENERAL.EncodeStringToWeb(Value)
        End Set
    End Property


    Property VOLUME() As String
        Get
            Return (Me.m_VOLUME)
        End Get
        Set(ByVal Value As String)
            Me.m_VOLUME = Utility_ADS_GENERAL.EncodeStringToWeb(Value)
        End Set
    End Property


    Property FUEL() As String
        Get
            Return (Me.m_FUEL)
        End Get
        Set(ByVal Value As String)
            ' Looked up in the car's own CAR_FUEL list under F elements, independent of the boat
            ' fuel list.
            Me.m_FUEL = Utility_ADS_GENERAL.GetValueFromXML( _
                            "finn_ad", _
                            "/LEGALVALUES/CAR/CAR_FUEL/F[@name='" & Value & "']", _
                            "F", _
                            Nothing, _
                            True)
            Me.m_FUEL = Utility_ADS_GENERAL.EncodeStringToWeb(Me.m_FUEL)
        End Set
    End Property


    ''' <summary>
    ''' Free text stored as given. Nothing ties it to att_TRANSMISSION_SEARCHKEY, so each must be
    ''' set on its own.
    ''' </summary>
    Property TRANSMISSION() As String
        Get
            Return (Me.m_TRANSMISSION)
        End Get
        Set(ByVal Value As String)
            Me.m_TRANSMISSION = Utility_ADS_GENERAL.EncodeStringToWeb(Value)
        End Set
    End Property


    Property att_TRANSMISSION_SEARCHKEY() As String
        Get
            Return (Me.m_att_TRANSMISSION_SEARCHKEY)
        End Get
        Set(ByVal Value As String)
            ' Maps the input to one of two keys before the lookup: "Manuell" stays, and "Automat",
            ' "Tiptronic" and "Steptronic" all become "Automat". Any other input leaves the key
            ' empty, so the lookup runs with @name=''.
            Dim arg_FinnKey As String = ""
            Select Case Value
                Case "Manuell"
                    arg_FinnKey = "Manuell"
                Case "Automat"
                    arg_FinnKey = "Automat"
                Case "Tiptronic"
                    arg_FinnKey = "Automat"
                Case "Steptronic"
                    arg_FinnKey = "Automat"
            End Select
            ' The lookup uses the mapped key, not the caller's text, so "Steptronic" yields the
            ' same stored value as "Automat".
            Me.m_att_TRANSMISSION_SEARCHKEY = Utility_ADS_GENERAL.GetValueFromXML( _
                                                "finn_ad", _
                                                "/LEGALVALUES/CAR/CAR_TRANSMISSION/T[@name='" & arg_FinnKey & "']", _
                                                "T", _
                                                Nothing, _
                                                True)
            Me.m_att_TRANSMISSION_SEARCHKEY = Utility_ADS_GENERAL.EncodeStringToWeb(Me.m_att_TRANSMISSION_SEARCHKEY)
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


    Property WHEEL_DRIVE() As String
        Get
            Return (Me.m_WHEEL_DRIVE)
        End Get
        Set(ByVal Value As String)
            ' Free text, kept apart from att_WHEEL_DRIVE_SEARCHKEY and set independently of it.
            Me.m_WHEEL_DRIVE = Utility_ADS_GENERAL.EncodeStringToWeb(Value)
        End Set
    End Property


    Property att_WHEEL_DRIVE_SEARCHKEY() As String
        Get
            Return (Me.m_att_WHEEL_DRIVE_SEARCHKEY)
        End Get
        Set(ByVal Value As String)
            ' Front and rear drive keep their names, and six four-wheel spellings collapse to
            ' "Firehjulsdrift". Unlisted text leaves the key empty, as in
            ' att_TRANSMISSION_SEARCHKEY.
            Dim arg_FinnKey As String = ""
            Select Case Value
                Case "Forhjulsdrift" : arg_FinnKey = "Forhjulsdrift"
                Case "Bakhjulsdrift" : arg_FinnKey = "Bakhjulsdrift"
                Case "4WD" : arg_FinnKey = "Firehjulsdrift"
                Case "4motion" : arg_FinnKey = "Firehjulsdrift"
                Case "4x4" : arg_FinnKey = "Firehjulsdrift"
                Case "AWD" : arg_FinnKey = "Firehjulsdrift"
                Case "Quattro" : arg_FinnKey = "Firehjulsdrift"
                Case "Synchro" : arg_FinnKey = "Firehjulsdrift"
            End Select


            Me.m_att_WHEEL_DRIVE_SEARCHKEY = Utility_ADS_GENERAL.GetValueFromXML( _
                                                "finn_ad", _
                                                "/LEGALVALUES/CAR/CAR_WHEEL_DRIVE/W[@name='" & arg_FinnKey & "']", _
                                                "W", _
                                                Nothing, _
                                                True)
            Me.m_att_WHEEL_DRIVE_SEARCHKEY = Utility_ADS_GENERAL.EncodeStringToWeb(Me.m_att_WHEEL_DRIVE_SEARCHKEY)
        End Set
    End Property


    Property DESCRIPTION() As String
        Get
            Return (Me.m_DESCRIPTION)
        End Get
        Set(ByVal Value As String)
            ' Runs EncodeDescriptionToWeb first and then EncodeStringToWeb on its output. Unlike
            ' the boat's DESCRIPTION, this setter does no CR LF replacement itself.
            Me.m_DESCRIPTION = Utility_ADS_GENERAL.EncodeDescriptionToWeb(Value)
            Me.m_DESCRIPTION = Utility_ADS_GENERAL.EncodeStringToWeb(Me.m_DESCRIPTION)
        End Set
    End Property


    Property NO_OF_OWNERS() As String
        Get
            Return (Me.m_NO_OF_OWNERS)
        End Get
        Set(ByVal Value As String)
            Me.m_NO_OF_OWNERS = Utility_ADS_GENERAL.EncodeStringToWeb(Value)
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


    Property CAR_SERVICE_HISTORY() As String
        Get
            Return (Me.m_CAR_SERVICE_HISTORY)
        End Get
        Set(ByVal Value As String)
            Me.m_CAR_SERVICE_HISTORY = Utility_ADS_GENERAL.EncodeStringToWeb(Value)
        End Set
    End Property


    Property WARRANTY_DURATION() As String
        Get
            Return (Me.m_WARRANTY_DURATION)
        End Get
        Set(ByVal Value As String)
            ' Only the exact text "0" is emptied, so a zero duration ends up as an empty string,
            ' while "00" or " 0" is kept and encoded.
            If Value = "0" Then
                Me.m_WARRANTY_DURATION = ""
            Else
                Me.m_WARRANTY_DURATION = Value
            End If
            Me.m_WARRANTY_DURATION = Utility_ADS_GENERAL.EncodeStringToWeb(Me.m_WARRANTY_DURATION)
        End Set
    End Property


    Property WARRANTY_DISTANCE() As String
        Get
            Return (Me.m_WARRANTY_DISTANCE)
        End Get
        Set(ByVal Value As String)
            ' Same rule as WARRANTY_DURATION: only the exact text "0" becomes empty.
            If Value = "0" Then
                Me.m_WARRANTY_DISTANCE = ""
            Else
                Me.m_WARRANTY_DISTANCE = Value
            End If
            Me.m_WARRANTY_DISTANCE = Utility_ADS_GENERAL.EncodeStringToWeb(Me.m_WARRANTY_DISTANCE)
        End Set
    End Property


    Property WARRANTY_URL() As String
        Get
            Return (Me.m_WARRANTY_URL)
        End Get
        Set(ByVal Value As String)
            Me.m_WARRANTY_URL = Utility_ADS_GENERAL.EncodeStringToWeb(Value)
        End Set
    End Property


    Property WARRANTY() As String
        Get
            Return (Me.m_WARRANTY)
        End Get
        Set(ByVal Value As String)
            Me.m_WARRANTY = Utility_ADS_GENERAL.EncodeStringToWeb(Value)
        End Set
    End Property

    ''' <summary>
    ''' Shared by EquipmentAdd and colEquipment. It starts empty for each object and allows
    ''' duplicates.
    ''' </summary>
    Dim m_colEquipment As New System.Collections.Generic.List(Of String)
    ''' <summary>
    ''' Returns the list itself, so additions made through it skip both the lookup and the encoding
    ''' that EquipmentAdd applies.
    ''' </summary>
    ReadOnly Property colEquipment() As System.Collections.Generic.List(Of String)
        Get
            Return Me.m_colEquipment
        End Get
    End Property

    Public Sub EquipmentAdd(ByVal Value As String)
        Dim valueFinn As String = ""
        Dim valueFinal As String = ""

        ' The last argument is False here, while every property lookup in this class passes True.
        ' The result is tested for emptiness right after.
        valueFinn = Utility_ADS_GENERAL.GetValueFromXML( _
                        "finn_ad", _
                        "/LEGALVALUES/CAR/CAR_EQUIPMENT/E[@name='" & Value & "']", _
                        "E", _
                        Nothing, _
                        False)


        ' A non-empty lookup result is stored as returned, without EncodeStringToWeb. Only the
        ' fallback, the caller's own text, is encoded, so an item with no match is stored as its
        ' encoded input.
        If valueFinn <> "" Then
            valueFinal = valueFinn
        Else
            valueFinal = Utility_ADS_GENERAL.EncodeStringToWeb(Value)
        End If

        Me.m_colEquipment.Add(valueFinal)

    End Sub

    ''' <summary>
    ''' Lease and emission values are stored as text with no numeric check, so "" or "abc" is
    ''' encoded and kept.
    ''' </summary>
    Private m_LEASE_PRICE_MONTH As String
    Private m_LEASE_PRICE_INIT As String
    Private m_CO2 As String


    Property LEASE_PRICE_MONTH() As String
        Get
            Return (Me.m_LEASE_PRICE_MONTH)
        End Get
        Set(ByVal Value As String)
            Me.m_LEASE_PRICE_MONTH = Utility_ADS_GENERAL.EncodeStringToWeb(Value)
        End Set
    End Property


    Property LEASE_PRICE_INIT() As String
        Get
            Return (Me.m_LEASE_PRICE_INIT)
        End Get
        Set(ByVal Value As String)
            Me.m_LEASE_PRICE_INIT = Utility_ADS_GENERAL.EncodeStringToWeb(Value)
        End Set
    End Property

    Property CO2() As String
        Get
            Return (Me.m_CO2)
        End Get
        Set(ByVal Value As String)
            Me.m_CO2 = Utility_ADS_GENERAL.EncodeStringToWeb(Value)
        End Set
    End Property


    ''' <summary>
    ''' Location text is stored encoded like the address fields and is not looked up.
    ''' </summary>
    Private m_CAR_LOCATION As String

    Property CAR_LOCATION() As String
        Get
            Return (Me.m_CAR_LOCATION)
        End Get
        Set(ByVal Value As String)
            Me.m_CAR_LOCATION = Utility_ADS_GENERAL.EncodeStringToWeb(Value)
        End Set
    End Property


End Class
