Imports System.Collections.Generic

''' <summary>
''' Car listing. Unlike the IADIF classes, setters store values exactly as given, with no encoding
''' or legal-value lookup.
''' </summary>
Public Class OBJ_OPEL_CAR

    ''' <summary>
    ''' String fields start as "", so an unset field reads as an empty string rather than Nothing.
    ''' mImageText has no initializer and starts as Nothing.
    ''' </summary>
    Private mRegnr As String = ""
    ''' <summary>
    ''' Every setter below stores its argument unchanged, including Nothing, so a field that starts
    ''' as "" reads Nothing once a caller assigns Nothing to it.
    ''' </summary>
    Private mMake As String = ""
    Private mModel As String = ""
    Private mVersion As String = ""
    Private mSegment As String = ""
    Private mBody As String = ""
    ''' <summary>
    ''' Manufacturingyear and the other numeric-looking fields down to Weight are plain strings;
    ''' nothing here parses, trims or range-checks them, so a value such as "12 000 km" or "n/a" is
    ''' kept exactly as written.
    ''' </summary>
    Private mManufacturingyear As String = ""
    Private mColor As String = ""
    Private mInterior As String = ""
    Private mMeterreading As String = ""
    Private mVolume As String = ""
    Private mEffect As String = ""
    Private mFuel As String = ""
    Private mTransmission As String = ""
    ''' <summary>
    ''' Num_of_doors and Num_of_seats are separate counts with no relation enforced, and an unset
    ''' count reads as an empty string, not zero.
    ''' </summary>
    Private mNum_of_doors As String = ""
    Private mNum_of_seats As String = ""
    Private mSize_of_boot As String = ""
    Private mWeight As String = ""
    ''' <summary>
    ''' Equipments is a plain string kept apart from ColEquipment, and nothing here keeps the two in
    ''' step.
    ''' </summary>
    Private mEquipments As String = ""
    Private mCarinfo As String = ""
    ''' <summary>
    ''' The three price fields are stored independently; no total is derived from net and
    ''' registration here.
    ''' </summary>
    Private mPrice_total As String = ""
    Private mPrice_net As String = ""
    Private mPrice_registration As String = ""
    ''' <summary>
    ''' Currency is held apart from the three price strings; nothing here attaches it to them or
    ''' checks that a price is written in it.
    ''' </summary>
    Private mCurrency As String = ""
    ''' <summary>
    ''' Warranty, Regtax, Roadtax and Num_of_owners are free text like the rest, with no default
    ''' beyond "".
    ''' </summary>
    Private mWarranty As String = ""
    Private mRegtax As String = ""
    Private mRoadtax As String = ""
    Private mNum_of_owners As String = ""
    ''' <summary>
    ''' The Con_ fields are independent free text; nothing here checks the form of Con_email or the
    ''' phone numbers, and any of them left unset keeps "".
    ''' </summary>
    Private mCon_name As String = ""
    Private mCon_phone As String = ""
    Private mCon_mobile As String = ""
    Private mCon_email As String = ""
    Private mCon_fax As String = ""
    Private mPublish_Opelno As String = ""
    ''' <summary>
    ''' Fromdate_Opelno and Todate_Opelno are strings rather than dates, so nothing here compares
    ''' them; a to-date earlier than the from-date is stored as given.
    ''' </summary>
    Private mFromdate_Opelno As String = ""
    Private mTodate_Opelno As String = ""

    ''' <summary>
    ''' Starts as an empty list, so EquipmentAdd works before ColEquipment is ever assigned; after
    ''' an assignment this field refers to the caller's own list.
    ''' </summary>
    Private mColEquipment As New List(Of String)
    ''' <summary>
    ''' Starts empty and is handed out live by DictImages, so callers fill it in place under the
    ''' usual Dictionary rules: Add with an existing key throws, while assigning through the indexer
    ''' replaces the value.
    ''' </summary>
    Private mDictImages As New Dictionary(Of String, String)
    Private mImageText As String

    ''' <summary>
    ''' Properties declared without an access modifier are Public by default.
    ''' </summary>
    Property Regnr() As String
        Get
            ' Returns whatever was last assigned, or "" if Regnr was never set; the same holds for
            ' every plain String property that follows.
            Return mRegnr
        End Get
        Set(ByVal Value As String)
            mRegnr = Value
        End Set
    End Property
    ''' <summary>
    ''' Make, Model and Version are separate strings; nothing checks that a model belongs to the
    ''' make or combines them into one label.
    ''' </summary>
    Property Make() As String
        Get
            Return mMake
        End Get
        Set(ByVal Value As String)
            mMake = Value
        End Set
    End Property
    Property Model() As String
        Get
            Return mModel
        End Get
        Set(ByVal Value As String)
            mModel = Value
        End Set
    End Property
    Property Version() As String
        Get
            Return mVersion
        End Get
        Set(ByVal Value As String)
            mVersion = Value
        End Set
    End Property
    Property Segment() As String
        Get
            Return mSegment
        End Get
        Set(ByVal Value As String)
            mSegment = Value
        End Set
    End Property
    Property Body() As String
        Get
            Return mBody
        End Get
        Set(ByVal Value As String)
            mBody = Value
        End Set
    End Property
    Property Manufacturingyear() As String
        Get
            Return mManufacturingyear
        End Get
        Set(ByVal Value As String)
            mManufacturingyear = Value
        End Set
    End Property
    ''' <summary>
    ''' Color and Interior are independent free text; any value, including an empty string, is
    ''' accepted and returned unchanged.
    ''' </summary>
    Property Color() As String
        Get
            Return mColor
        End Get
        Set(ByVal Value As String)
            mColor = Value
        End Set
    End Property
    Property Interior() As String
        Get
            Return mInterior
        End Get
        Set(ByVal Value As String)
            mInterior = Value
        End Set
    End Property
    Property Meterreading() As String
        Get
            Return mMeterreading
        End Get
        Set(ByVal Value As String)
            mMeterreading = Value
        End Set
    End Property
    Property Volume() As String
        Get
            Return mVolume
        End Get
        Set(ByVal Value As String)
            mVolume = Value
        End Set
    End Property
    Property Effect() As String
        Get
            Return mEffect
        End Get
        Set(ByVal Value As String)
            mEffect = Value
        End Set
    End Property
    Property Fuel() As String
        Get
            Return mFuel
        End Get
        Set(ByVal Value As String)
            mFuel = Value
        End Set
    End Property
    Property Transmission() As String
        Get
            Return mTransmission
        End Get
        Set(ByVal Value As String)
            mTransmission = Value
        End Set
    End Property
    Property Num_of_doors() As String
        Get
            Return mNum_of_doors
        End Get
        Set(ByVal Value As String)
            mNum_of_doors = Value
        End Set
    End Property
    Property Num_of_seats() As String
        Get
            Return mNum_of_seats
        End Get
        Set(ByVal Value As String)
            mNum_of_seats = Value
        End Set
    End Property
    Property Size_of_boot() As String
        Get
            Return mSize_of_boot
        End Get
        Set(ByVal Value As String)
            mSize_of_boot = Value
        End Set
    End Property
    Property Weight() As String
        Get
            Return mWeight
        End Get
        Set(ByVal Value As String)
            mWeight = Value
        End Set
    End Property

    Property Equipments() As String
        Get
            Return mEquipments
        End Get
        Set(ByVal Value As String)
            mEquipments = Value
        End Set
    End Property
    Property Carinfo() As String
        Get
            Return mCarinfo
        End Get
        Set(ByVal Value As String)
            mCarinfo = Value
        End Set
    End Property
    ''' <summary>
    ''' Because the three price properties are strings set one by one, a reader cannot tell an unset
    ''' price ("") from a price a caller deliberately cleared.
    ''' </summary>
    Property Price_total() As String
        Get
            Return mPrice_total
        End Get
        Set(ByVal Value As String)
            mPrice_total = Value
        End Set
    End Property
    Property Price_net() As String
        Get
            Return mPrice_net
        End Get
        Set(ByVal Value As String)
            mPrice_net = Value
        End Set
    End Property
    Property Price_registration() As String
        Get
            Return mPrice_registration
        End Get
        Set(ByVal Value As String)
            mPrice_registration = Value
        End Set
    End Property
    Property Currency() As String
        Get
            Return mCurrency
        End Get
        Set(ByVal Value As String)
            mCurrency = Value
        End Set
    End Property
    Property Warranty() As String
        Get
            Return mWarranty
        End Get
        Set(ByVal Value As String)
            mWarranty = Value
        End Set
    End Property

    Property Regtax() As String
        Get
            Return mRegtax
        End Get
        Set(ByVal Value As String)
            mRegtax = Value
        End Set
    End Property

    Property Roadtax() As String
        Get
            Return mRoadtax
        End Get
        Set(ByVal Value As String)
            mRoadtax = Value
        End Set
    End Property

    Property Num_of_owners() As String
        Get
            Return mNum_of_owners
        End Get
        Set(ByVal Value As String)
            mNum_of_owners = Value
        End Set
    End Property

    Property Con_name() As String
        Get
            Return mCon_name
        End Get
        Set(ByVal Value As String)
            mCon_name = Value
        End Set
    End Property
    Property Con_phone() As String
        Get
            Return mCon_phone
        End Get
        Set(ByVal Value As String)
            mCon_phone = Value
        End Set
    End Property
    Property Con_mobile() As String
        Get
            Return mCon_mobile
        End Get
        Set(ByVal Value As String)
            mCon_mobile = Value
        End Set
    End Property
    Property Con_email() As String
        Get
            Return mCon_email
        End Get
        Set(ByVal Value As String)
            mCon_email = Value
        End Set
    End Property
    Property Con_fax() As String
        Get
            Return mCon_fax
        End Get
        Set(ByVal Value As String)
            mCon_fax = Value
        End Set
    End Property

    ''' <summary>
    ''' Publish_Opelno is text too, so no flag value is implied; whatever string a caller stores,
    ''' such as "1" or "yes", comes back unchanged.
    ''' </summary>
    Property Publish_Opelno() As String
        Get
            Return mPublish_Opelno
        End Get
        Set(ByVal Value As String)
            mPublish_Opelno = Value
        End Set
    End Property

    Property Fromdate_Opelno() As String
        Get
            Return mFromdate_Opelno
        End Get
        Set(ByVal Value As String)
            mFromdate_Opelno = Value
        End Set
    End Property

    Property Todate_Opelno() As String
        Get
            Return mTodate_Opelno
        End Get
        Set(ByVal Value As String)
            mTodate_Opelno = Value
        End Set
    End Property

    ''' <summary>
    ''' The getter returns the live list, so changes made through it bypass the sort.
    ''' </summary>
    Property ColEquipment() As List(Of String)
        Get
            ' After an assignment this is the very list the caller passed in, so edits through
            ' either reference are seen by both.
            Return mColEquipment
        End Get
        Set(ByVal Value As List(Of String))
            ' Sorts the caller's list in place, so the caller sees the new order too, and then
            ' keeps that same list rather than a copy. Passing Nothing throws here.
            Value.Sort()
            ' Sort uses the default string comparer, so the order follows the current culture; for
            ' example {"Radio", "ABS", "Klima"} is stored as {"ABS", "Klima", "Radio"}.
            mColEquipment = Value
        End Set
    End Property

    ''' <summary>
    ''' Appends without re-sorting, so the list is sorted only as of the last ColEquipment
    ''' assignment.
    ''' </summary>
    Public Sub EquipmentAdd(ByVal Value As String)
        ' Duplicates and Nothing are appended as given, and if the list came from a ColEquipment
        ' assignment, the caller's original list grows too.
        mColEquipment.Add(Value)
    End Sub

    ''' <summary>
    ''' Stores the reference given, so later changes by the caller show up here. Nothing is accepted
    ''' and replaces the empty default.
    ''' </summary>
    Property DictImages() As Dictionary(Of String, String)
        Get
            ' Returns Nothing after Nothing has been assigned, so callers should check before
            ' enumerating or adding.
            Return mDictImages
        End Get
        Set(ByVal Value As Dictionary(Of String, String))
            ' No copy is taken and nothing is sorted or checked, so keys and values stay exactly
            ' as the caller built them.
            mDictImages = Value
        End Set
    End Property

    Property ImageText() As String
        Get
            ' Reads Nothing until ImageText is set, unlike the other String properties of this
            ' class, which read "".
            Return mImageText
        End Get
        Set(ByVal Value As String)
            ' Stored as given; nothing here relates this text to the entries in DictImages.
            mImageText = Value
        End Set
    End Property

End Class
