' Holds a flat set of string fields (vehicle details, contact data, order references) plus a list
' of equipment items. Each setter stores its input only after passing it through
' EncodeStringToWeb, so the getters return the encoded form. The setters for make, main category,
' sub category and fuel first translate the incoming name with a GetValueFromXML lookup under
' /LEGALVALUES/MC and store the encoded result of that lookup. The registration-tax flag setter
' reads the stored total and registration amounts and may rewrite the total, so those two must be
' set before it.
Imports System.Collections.Generic

Public Class IADIFMCObject

    Private m_ORDERNO As String
    Private m_FROMDATE As String
    Private m_TODATE As String
    Private m_USER_REFERENCE As String
    Private m_STREETADDRESS As String
    Private m_ZIPCODE As String
    Private m_COUNTRYCODE As String
    Private m_ADDRESS3 As String
    Private m_MAKE As String
    Private m_MODEL As String
    Private m_MODEL_SPECIFICATION As String
    Private m_MC_MAIN_CATEGORY As String
    Private m_MC_SUB_CATEGORY As String
    Private m_YEAR_MODEL As String
    Private m_MILEAGE As String
    Private m_TOTAL As String
    Private m_REGISTRATION As String
    Private m_EXTERIOR_COLOUR As String
    Private m_EFFECT As String
    Private m_VOLUME As String
    Private m_FUEL As String
    Private m_WEIGHT As String
    Private m_DESCRIPTION As String
    Private m_NO_OF_OWNERS As String
    Private m_REGNO As String
    Private m_NAME As String
    Private m_PHONE As String
    Private m_MOBILE As String
    Private m_EMAIL As String
    Private m_FAX As String
    Private m_URL As String
    Private m_WARRANTY As String
    Private m_att_MOTOR_PRICE__REGISTRATIONTAX_INCLUDED As String
    Private m_att_MOTOR_PRICE__ROADTAX_INCLUDED As String
    Private m_att_OVERWRITE_MMO__MODUS As String
    ''' <summary>
    ''' Created with the object and never reassigned, so colEquipment never returns Nothing; entries
    ''' keep the order they were added in.
    ''' </summary>
    Private m_colEquipment As New List(Of String)

    ''' <summary>
    ''' Unlike the similarly named att_OVERWRITE_MMO_MODUS on IADIFMMO, which stores its value raw,
    ''' this flag is encoded like the other fields.
    ''' </summary>
    Public Property att_OVERWRITE_MMO__MODUS() As String
        Get
            Return m_att_OVERWRITE_MMO__MODUS
        End Get
        Set(ByVal Value As String)
            m_att_OVERWRITE_MMO__MODUS = EncodeStringToWeb(Value)
        End Set
    End Property

    ''' <summary>
    ''' The plain setters all follow this pattern: the value is encoded once on the way in, so
    ''' reading a property and assigning it back runs the stored text through EncodeStringToWeb a
    ''' second time.
    ''' </summary>
    Public Property ORDERNO() As String
        Get
            Return m_ORDERNO
        End Get
        Set(ByVal Value As String)
            m_ORDERNO = EncodeStringToWeb(Value)
        End Set
    End Property

    Public Property FROMDATE() As String
        Get
            Return m_FROMDATE
        End Get
        Set(ByVal Value As String)
            m_FROMDATE = EncodeStringToWeb(Value)
        End Set
    End Property
    Public Property TODATE() As String
        Get
            Return m_TODATE
        End Get
        Set(ByVal Value As String)
            m_TODATE = EncodeStringToWeb(Value)
        End Set
    End Property
    Public Property USER_REFERENCE() As String
        Get
            Return m_USER_REFERENCE
        End Get
        Set(ByVal Value As String)
            m_USER_REFERENCE = EncodeStringToWeb(Value)
        End Set
    End Property
    Public Property STREETADDRESS() As String
        Get
            Return m_STREETADDRESS
        End Get
        Set(ByVal Value As String)
            m_STREETADDRESS = EncodeStringToWeb(Value)
        End Set
    End Property
    Public Property ZIPCODE() As String
        Get
            Return m_ZIPCODE
        End Get
        Set(ByVal Value As String)
            m_ZIPCODE = EncodeStringToWeb(Value)
        End Set
    End Property
    Public Property COUNTRYCODE() As String
        Get
            Return m_COUNTRYCODE
        End Get
        Set(ByVal Value As String)
            m_COUNTRYCODE = EncodeStringToWeb(Value)
        End Set
    End Property
    Public Property ADDRESS3() As String
        Get
            Return m_ADDRESS3
        End Get
        Set(ByVal Value As String)
            m_ADDRESS3 = EncodeStringToWeb(Value)
        End Set
    End Property

    Public Property MAKE() As String
        Get
            Return m_MAKE
        End Get
        Set(ByVal Value As String)
            ' The caller's text is not stored; it selects the MAKE element whose name attribute
            ' equals it, and whatever GetValueFromXML returns for that match replaces it, so the
            ' encode step below runs on the lookup result.
            m_MAKE = GetValueFromXML("finn_ad", "/LEGALVALUES/MC/MC_MAKE/MAKE[@name='" & Value & "']", "MAKE", Nothing, True)
            m_MAKE = EncodeStringToWeb(m_MAKE)
        End Set
    End Property
    Public Property MODEL() As String
        Get
            Return m_MODEL
        End Get
        Set(ByVal Value As String)
            m_MODEL = EncodeStringToWeb(Value)
        End Set
    End Property

    Public Property MODEL_SPECIFICATION() As String
        Get
            Return m_MODEL_SPECIFICATION
        End Get
        Set(ByVal Value As String)
            m_MODEL_SPECIFICATION = EncodeStringToWeb(Value)
        End Set
    End Property

    Public Property MC_MAIN_CATEGORY() As String
        Get
            Return m_MC_MAIN_CATEGORY
        End Get
        Set(ByVal Value As String)
            ' Same lookup-then-encode pattern as MAKE, matched against MAIN elements under
            ' MC_CATEGORY.
            m_MC_MAIN_CATEGORY = GetValueFromXML("finn_ad", "/LEGALVALUES/MC/MC_CATEGORY/MAIN[@name='" & Value & "']", "MAIN", Nothing, True)
            m_MC_MAIN_CATEGORY = EncodeStringToWeb(m_MC_MAIN_CATEGORY)
        End Set
    End Property

    Public Property MC_SUB_CATEGORY() As String
        Get
            Return m_MC_SUB_CATEGORY
        End Get
        Set(ByVal Value As String)
            ' Same pattern against SUB elements; the path does not include the main category, so
            ' the two categories are resolved independently.
            m_MC_SUB_CATEGORY = GetValueFromXML("finn_ad", "/LEGALVALUES/MC/MC_CATEGORY/SUB[@name='" & Value & "']", "SUB", Nothing, True)
            m_MC_SUB_CATEGORY = EncodeStringToWeb(m_MC_SUB_CATEGORY)
        End Set
    End Property

    Public Property YEAR_MODEL() As String
        Get
            Return m_YEAR_MODEL
        End Get
        Set(ByVal Value As String)
            m_YEAR_MODEL = EncodeStringToWeb(Value)
        End Set
    End Property
    Public Property MILEAGE() As String
        Get
            Return m_MILEAGE
        End Get
        Set(ByVal Value As String)
            m_MILEAGE = EncodeStringToWeb(Value)
        End Set
    End Property
    ''' <summary>
    ''' Kept as text; a later "yes" on att_MOTOR_PRICE__REGISTRATIONTAX_INCLUDED may overwrite this
    ''' field with a recomputed number that skips this setter's encoding.
    ''' </summary>
    Public Property TOTAL() As String
        Get
            Return m_TOTAL
        End Get
        Set(ByVal Value As String)
            m_TOTAL = EncodeStringToWeb(Value)
        End Set
    End Property
    ''' <summary>
    ''' Read but not changed by the registration-tax setter; set this before that flag for the
    ''' amount to be subtracted.
    ''' </summary>
    Public Property REGISTRATION() As String
        Get
            Return m_REGISTRATION
        End Get
        Set(ByVal Value As String)
            m_REGISTRATION = EncodeStringToWeb(Value)
        End Set
    End Property
    Public Property EXTERIOR_COLOUR() As String
        Get
            Return m_EXTERIOR_COLOUR
        End Get
        Set(ByVal Value As String)
            m_EXTERIOR_COLOUR = EncodeStringToWeb(Value)
        End Set
    End Property
    Public Property EFFECT() As String
        Get
            Return m_EFFECT
        End Get
        Set(ByVal Value As String)
            m_EFFECT = EncodeStringToWeb(Value)
        End Set
    End Property
    Public Property VOLUME() As String
        Get
            Return m_VOLUME
        End Get
        Set(ByVal Value As String)
            m_VOLUME = EncodeStringToWeb(Value)
        End Set
    End Property

    Public Property FUEL() As String
        Get
            Return m_FUEL
        End Get
        Set(ByVal Value As String)
            ' Fuel names resolve the same way, against the FUEL elements under MC_FUEL.
            m_FUEL = GetValueFromXML("finn_ad", "/LEGALVALUES/MC/MC_FUEL/FUEL[@name='" & Value & "']", "FUEL", Nothing, True)
            m_FUEL = EncodeStringToWeb(m_FUEL)
        End Set
    End Property

    Public Property WEIGHT() As String
        Get
            Return m_WEIGHT
        End Get
        Set(ByVal Value As String)
            m_WEIGHT = EncodeStringToWeb(Value)
        End Set
    End Property


    Public Property DESCRIPTION() As String
        Get
            Return m_DESCRIPTION
        End Get
        Set(ByVal Value As String)
            ' Only CRLF pairs become <br>, and a lone LF or CR passes through unchanged. The
            ' replacement runs before encoding, so the inserted tags go through EncodeStringToWeb
            ' with the rest of the text. A Nothing value fails here on the Replace call.
            Value = Value.Replace(vbCrLf.ToString, "<br>")
            m_DESCRIPTION = EncodeStringToWeb(Value)
        End Set
    End Property

    Public Property NO_OF_OWNERS() As String
        Get
            Return m_NO_OF_OWNERS
        End Get
        Set(ByVal Value As String)
            m_NO_OF_OWNERS = EncodeStringToWeb(Value)
        End Set
    End Property

    Public Property REGNO() As String
        Get
            Return m_REGNO
        End Get
        Set(ByVal Value As String)
            m_REGNO = EncodeStringToWeb(Value)
        End Set
    End Property

    Public Property NAME() As String
        Get
            Return m_NAME
        End Get
        Set(ByVal Value As String)
            m_NAME = EncodeStringToWeb(Value)
        End Set
    End Property

    Public Property PHONE() As String
        Get
            Return m_PHONE
        End Get
        Set(ByVal Value As String)
            m_PHONE = EncodeStringToWeb(Value)
        End Set
    End Property

    Public Property MOBILE() As String
        Get
            Return m_MOBILE
        End Get
        Set(ByVal Value As String)
            m_MOBILE = EncodeStringToWeb(Value)
        End Set
    End Property
    Public Property EMAIL() As String
        Get
            Return m_EMAIL
        End Get
        Set(ByVal Value As String)
            m_EMAIL = EncodeStringToWeb(Value)
        End Set
    End Property
    Public Property FAX() As String
        Get
            Return m_FAX
        End Get
        Set(ByVal Value As String)
            m_FAX = EncodeStringToWeb(Value)
        End Set
    End Property
    Public Property URL() As String
        Get
            Return m_URL
        End Get
        Set(ByVal Value As String)
            m_URL = EncodeStringToWeb(Value)
        End Set
    End Property
    Public Property WARRANTY() As String
        Get
            Return m_WARRANTY
        End Get
        Set(ByVal Value As String)
            m_WARRANTY = EncodeStringToWeb(Value)
        End Set
    End Property

    Public Property att_MOTOR_PRICE__REGISTRATIONTAX_INCLUDED() As String
        Get
            Return m_att_MOTOR_PRICE__REGISTRATIONTAX_INCLUDED
        End Get
        Set(ByVal Value As String)

            ' Any value other than "yes", including Nothing, is stored as given and then encoded;
            ' only the "yes" branch touches the total.
            If Value = "yes" Then
                ' A "yes" is stored as "no" because the registration amount (empty or non-numeric
                ' counts as 0) is taken out of a numeric TOTAL just below.
                m_att_MOTOR_PRICE__REGISTRATIONTAX_INCLUDED = "no"
                ' Worked example: TOTAL "150000" and REGISTRATION "30000" give a new TOTAL of
                ' "120000"; if TOTAL is not numeric nothing changes. The result is a Double
                ' formatted under the current culture and written straight to the field, bypassing
                ' the TOTAL setter. Each further "yes" assignment subtracts again.
                If IsNumeric(m_TOTAL) Then m_TOTAL = (Convert.ToDouble(m_TOTAL) - If(IsNumeric(m_REGISTRATION), Convert.ToDouble(m_REGISTRATION), 0)).ToString
            Else
                m_att_MOTOR_PRICE__REGISTRATIONTAX_INCLUDED = Value
            End If
            m_att_MOTOR_PRICE__REGISTRATIONTAX_INCLUDED = EncodeStringToWeb(m_att_MOTOR_PRICE__REGISTRATIONTAX_INCLUDED)
        End Set
    End Property

    Public Property att_MOTOR_PRICE__ROADTAX_INCLUDED() As String
        Get
            Return m_att_MOTOR_PRICE__ROADTAX_INCLUDED
        End Get
        Set(ByVal Value As String)
            ' No price adjustment happens here, unlike the registration-tax flag; the value is
            ' only encoded.
            m_att_MOTOR_PRICE__ROADTAX_INCLUDED = EncodeStringToWeb(Value)
        End Set
    End Property

    ''' <summary>
    ''' Returns the list itself rather than a copy, so items added through it directly skip the
    ''' encoding that EquipmentAdd applies.
    ''' </summary>
    Public ReadOnly Property colEquipment() As List(Of String)
        Get
            Return m_colEquipment
        End Get
    End Property

    Public Sub EquipmentAdd(ByVal p_strValue As String)
        ' Each item is encoded on its own before being appended; nothing checks for duplicates or
        ' empty input.
        Dim strNewValue As String = EncodeStringToWeb(p_strValue)
        m_colEquipment.Add(strNewValue)
    End Sub

End Class
