' Three plain data classes hold the fields of ad records as strings, with no parsing, validation
' or behaviour beyond getters and setters. ZETTCAR and ZETTMC share the same identifying, address,
' contact and most vehicle members, and differ only in a few vehicle fields: ZETTCAR has
' enginevolume, variante, registrationnumber, reregistrationfee and reregistrationfeepaid, while
' ZETTMC has cylindercapacity instead. Both also carry a feature list, filled through FeaturesAdd
' or colFeatures, and an image dictionary that DictImages reads or replaces whole. Every scalar
' member starts as Nothing and keeps whatever string the caller assigns, so an empty string and
' Nothing stay distinct.
Imports System.Collections.specialized
Imports System.Web
Imports System.Xml.XPath

''' <summary>
''' Each instance is an independent mutable record. The scalar fields are plain String slots, while
''' the feature list and image dictionary are created by field initializers, so every new ZETTCAR
''' gets its own empty collections rather than sharing one. Nothing here requires any member to be
''' set before use; a caller reading an unset member gets Nothing.
''' </summary>
Public Class ZETTCAR

    ''' <summary>
    ''' Kept as raw text with no date or time parsing, so any format check or conversion of this
    ''' value falls to the code that reads or writes it.
    ''' </summary>
    Private m_PublishFromTime As String
    Private m_AdCategoryId As String
    Private m_Company As String
    Private m_Title As String
    Private m_StreetAddress1 As String
    Private m_PostCode As String
    Private m_PostLocation As String
    Private m_Geography As String
    Private m_AdSource As String
    Private m_BradeNorVersion As String
    Private m_AdReference As String
    Private m_ContactName As String
    Private m_ContactEmail As String
    Private m_ContactPhone As String
    Private m_ContactFax As String
    Private m_ContactAddress As String
    Private m_ContactPostcode As String
    Private m_ContactPostlocation As String
    Private m_ContactMobile As String
    Private m_ContactUrl As String
    Private m_vehicletype As String
    Private m_make As String
    Private m_model As String
    Private m_type As String
    ''' <summary>
    ''' Numeric-looking values such as price, model year, mileage and engine figures are stored as
    ''' strings too. A value like "150 000" or an empty string is accepted unchanged, and any
    ''' arithmetic needs an explicit conversion by the caller.
    ''' </summary>
    Private m_price As String
    Private m_modelyear As String
    Private m_mileage As String
    Private m_enginevolume As String
    Private m_variant As String
    Private m_color As String
    Private m_enginehp As String
    Private m_yearlyfeepaid As String
    Private m_fueltype As String
    Private m_seats As String
    Private m_text As String
    Private m_guarantee As String
    Private m_wheeldrive As String
    Private m_geartype As String
    Private m_saletype As String
    ''' <summary>
    ''' These three registration members exist only on ZETTCAR and have no counterpart on ZETTMC, so
    ''' code that fills both classes from one source has to drop or branch on them.
    ''' </summary>
    Private m_registrationnumber As String
    Private m_reregistrationfee As String
    Private m_reregistrationfeepaid As String
    ''' <summary>
    ''' Created once per instance and never replaced, since colFeatures has no setter. Entries build
    ''' up in insertion order, and duplicates or Nothing are kept because List(Of String) allows
    ''' both.
    ''' </summary>
    Private m_colfeatures As New List(Of String)
    ''' <summary>
    ''' Starts as an empty dictionary for each instance, but unlike the feature list it can be
    ''' swapped whole through DictImages, including for Nothing. Keys are unique, so a second Add
    ''' with an existing key throws, while an indexer assignment overwrites the earlier value.
    ''' </summary>
    Private m_dictImages As New Dictionary(Of String, String)
    ''' <summary>
    ''' A single string held next to the image dictionary; nothing in this class links it to any
    ''' particular key in m_dictImages.
    ''' </summary>
    Private m_ImageText As String

    ''' <summary>
    ''' Each scalar property below is a direct pass-through. The getter returns exactly the stored
    ''' reference and the setter stores the value with no trimming, defaulting or validation, so the
    ''' last assignment wins.
    ''' </summary>
    Public Property PublishFromTime() As String
        Get
            Return m_PublishFromTime
        End Get
        Set(ByVal Value As String)
            m_PublishFromTime = Value
        End Set
    End Property

    Public Property AdCategoryId() As String
        Get
            Return m_AdCategoryId
        End Get
        Set(ByVal Value As String)
            m_AdCategoryId = Value
        End Set
    End Property

    Public Property Company() As String
        Get
            Return m_Company
        End Get
        Set(ByVal Value As String)
            m_Company = Value
        End Set
    End Property

    Public Property Title() As String
        Get
            Return m_Title
        End Get
        Set(ByVal Value As String)
            m_Title = Value
        End Set
    End Property

    Public Property StreetAddress1() As String
        Get
            Return m_StreetAddress1
        End Get
        Set(ByVal Value As String)
            m_StreetAddress1 = Value
        End Set
    End Property

    Public Property PostCode() As String
        Get
            Return m_PostCode
        End Get
        Set(ByVal Value As String)
            m_PostCode = Value
        End Set
    End Property

    Public Property PostLocation() As String
        Get
            Return m_PostLocation
        End Get
        Set(ByVal Value As String)
            m_PostLocation = Value
        End Set
    End Property

    Public Property Geography() As String
        Get
            Return m_Geography
        End Get
        Set(ByVal Value As String)
            m_Geography = Value
        End Set
    End Property

    Public Property AdSource() As String
        Get
            Return m_AdSource
        End Get
        Set(ByVal Value As String)
            m_AdSource = Value
        End Set
    End Property

    Public Property BradeNorVersion() As String
        Get
            Return m_BradeNorVersion
        End Get
        Set(ByVal Value As String)
            m_BradeNorVersion = Value
        End Set
    End Property

    Public Property AdReference() As String
        Get
            Return m_AdReference
        End Get
        Set(ByVal Value As String)
            m_AdReference = Value
        End Set
    End Property

    Public Property ContactName() As String
        Get
            Return m_ContactName
        End Get
        Set(ByVal Value As String)
            m_ContactName = Value
        End Set
    End Property

    Public Property ContactEmail() As String
        Get
            Return m_ContactEmail
        End Get
        Set(ByVal Value As String)
            m_ContactEmail = Value
        End Set
    End Property

    Public Property ContactPhone() As String
        Get
            Return m_ContactPhone
        End Get
        Set(ByVal Value As String)
            m_ContactPhone = Value
        End Set
    End Property

    Public Property ContactFax() As String
        Get
            Return m_ContactFax
        End Get
        Set(ByVal Value As String)
            m_ContactFax = Value
        End Set
    End Property

    Public Property ContactAddress() As String
        Get
            Return m_ContactAddress
        End Get
        Set(ByVal Value As String)
            m_ContactAddress = Value
        End Set
    End Property

    Public Property ContactPostcode() As String
        Get
            Return m_ContactPostcode
        End Get
        Set(ByVal Value As String)
            m_ContactPostcode = Value
        End Set
    End Property

    Public Property ContactPostlocation() As String
        Get
            Return m_ContactPostlocation
        End Get
        Set(ByVal Value As String)
            m_ContactPostlocation = Value
        End Set
    End Property

    Public Property ContactMobile() As String
        Get
            Return m_ContactMobile
        End Get
        Set(ByVal Value As String)
            m_ContactMobile = Value
        End Set
    End Property

    Public Property ContactUrl() As String
        Get
            Return m_ContactUrl
        End Get
        Set(ByVal Value As String)
            m_ContactUrl = Value
        End Set
    End Property

    Public Property vehicletype() As String
        Get
            Return m_vehicletype
        End Get
        Set(ByVal Value As String)
            m_vehicletype = Value
        End Set
    End Property

    Public Property make() As String
        Get
            Return m_make
        End Get
        Set(ByVal Value As String)
            m_make = Value
        End Set
    End Property

    Public Property model() As String
        Get
            Return m_model
        End Get
        Set(ByVal Value As String)
            m_model = Value
        End Set
    End Property

    Public Property type() As String
        Get
            Return m_type
        End Get
        Set(ByVal Value As String)
            m_type = Value
        End Set
    End Property

    Public Property price() As String
        Get
            Return m_price
        End Get
        Set(ByVal Value As String)
            m_price = Value
        End Set
    End Property

    Public Property modelyear() As String
        Get
            Return m_modelyear
        End Get
        Set(ByVal Value As String)
            m_modelyear = Value
        End Set
    End Property

    Public Property mileage() As String
        Get
            Return m_mileage
        End Get
        Set(ByVal Value As String)
            m_mileage = Value
        End Set
    End Property

    Public Property enginevolume() As String
        Get
            Return m_enginevolume
        End Get
        Set(ByVal Value As String)
            m_enginevolume = Value
        End Set
    End Property

    ''' <summary>
    ''' Exposed as variante while the backing field is m_variant. Both names reach the same slot,
    ''' but any reflection or serialization keyed on property names sees variante, not variant.
    ''' </summary>
    Public Property variante() As String
        Get
            Return m_variant
        End Get
        Set(ByVal value As String)
            m_variant = value
        End Set
    End Property

    Public Property color() As String
        Get
            Return m_color
        End Get
        Set(ByVal Value As String)
            m_color = Value
        End Set
    End Property

    Public Property enginehp() As String
        Get
            Return m_enginehp
        End Get
        Set(ByVal Value As String)
            m_enginehp = Value
        End Set
    End Property

    Public Property yearlyfeepaid() As String
        Get
            Return m_yearlyfeepaid
        End Get
        Set(ByVal Value As String)
            m_yearlyfeepaid = Value
        End Set
    End Property

    Public Property fueltype() As String
        Get
            Return m_fueltype
        End Get
        Set(ByVal Value As String)
            m_fueltype = Value
        End Set
    End Property

    Public Property seats() As String
        Get
            Return m_seats
        End Get
        Set(ByVal Value As String)
            m_seats = Value
        End Set
    End Property

    ''' <summary>
    ''' Free text is stored exactly as given; no length limit, escaping or line-break handling is
    ''' applied here.
    ''' </summary>
    Public Property text() As String
        Get
            Return m_text
        End Get
        Set(ByVal Value As String)
            m_text = Value
        End Set
    End Property

    Public Property guarantee() As String
        Get
            Return m_guarantee
        End Get
        Set(ByVal Value As String)
            m_guarantee = Value
        End Set
    End Property

    Public Property wheeldrive() As String
        Get
            Return m_wheeldrive
        End Get
        Set(ByVal Value As String)
            m_wheeldrive = Value
        End Set
    End Property

    Public Property geartype() As String
        Get
            Return m_geartype
        End Get
        Set(ByVal Value As String)
            m_geartype = Value
        End Set
    End Property

    Public Property saletype() As String
        Get
            Return m_saletype
        End Get
        Set(ByVal Value As String)
            m_saletype = Value
        End Set
    End Property

    Public Property registrationnumber() As String
        Get
            Return m_registrationnumber
        End Get
        Set(ByVal Value As String)
            m_registrationnumber = Value
        End Set
    End Property

    Public Property reregistrationfee() As String
        Get
            Return m_reregistrationfee
        End Get
        Set(ByVal Value As String)
            m_reregistrationfee = Value
        End Set
    End Property

    Public Property reregistrationfeepaid() As String
        Get
            Return m_reregistrationfeepaid
        End Get
        Set(ByVal Value As String)
            m_reregistrationfeepaid = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns the live list itself, not a copy. ReadOnly only stops the reference from being
    ''' replaced, so callers can still Add, Remove or Clear through it, and those changes show up in
    ''' this instance.
    ''' </summary>
    Public ReadOnly Property colFeatures() As List(Of String)
        Get
            Return m_colfeatures
        End Get
    End Property

    ''' <summary>
    ''' Appends to the same list that colFeatures returns, so the two routes are interchangeable for
    ''' adding. No check for duplicates or Nothing is made: adding "X" twice leaves two entries.
    ''' </summary>
    Public Sub FeaturesAdd(ByVal Value As String)
        m_colfeatures.Add(Value)
    End Sub

    ''' <summary>
    ''' The getter hands out the stored dictionary reference and the setter stores the given
    ''' reference without copying. After DictImages = d, the caller and this instance share d, and
    ''' later edits to d are seen here. Assigning Nothing makes the getter return Nothing until a
    ''' new dictionary is set.
    ''' </summary>
    Public Property DictImages() As Dictionary(Of String, String)
        Get
            Return m_dictImages
        End Get
        Set(ByVal Value As Dictionary(Of String, String))
            m_dictImages = Value
        End Set
    End Property

    ''' <summary>
    ''' Stored separately from DictImages, so replacing or clearing the dictionary leaves this value
    ''' untouched.
    ''' </summary>
    Public Property ImageText() As String
        Get
            Return m_ImageText
        End Get
        Set(ByVal Value As String)
            m_ImageText = Value
        End Set
    End Property


End Class

''' <summary>
''' Same shape and behaviour as ZETTCAR, member for member, except that cylindercapacity stands
''' where enginevolume is and the variant and registration members are absent. Its members are
''' declared separately rather than inherited, so a change to a shared member in one class must be
''' repeated in the other to keep them matching.
''' </summary>
Public Class ZETTMC

    Private m_PublishFromTime As String
    Private m_AdCategoryId As String
    Private m_Company As String
    Private m_Title As String
    Private m_StreetAddress1 As String
    Private m_PostCode As String
    Private m_PostLocation As String
    Private m_Geography As String
    Private m_AdSource As String
    Private m_BradeNorVersion As String
    Private m_AdReference As String
    Private m_ContactName As String
    Private m_ContactEmail As String
    Private m_ContactPhone As String
    Private m_ContactFax As String
    Private m_ContactAddress As String
    Private m_ContactPostcode As String
    Private m_ContactPostlocation As String
    Private m_ContactMobile As String
    Private m_ContactUrl As String
    Private m_vehicletype As String
    Private m_make As String
    Private m_model As String
    Private m_type As String
    Private m_price As String
    Private m_modelyear As String
    Private m_mileage As String
    ''' <summary>
    ''' The only scalar member ZETTMC has that ZETTCAR lacks; like every other measurement here, it
    ''' is held as text.
    ''' </summary>
    Private m_cylindercapacity As String
    Private m_color As String
    Private m_enginehp As String
    Private m_yearlyfeepaid As String
    Private m_fueltype As String
    Private m_seats As String
    Private m_text As String
    Private m_guarantee As String
    Private m_wheeldrive As String
    Private m_geartype As String
    Private m_saletype As String
    ''' <summary>
    ''' Created by the initializer for each ZETTMC instance and exposed without a setter, so two
    ''' records never share a feature list.
    ''' </summary>
    Private m_colfeatures As New List(Of String)
    ''' <summary>
    ''' An empty dictionary for each instance at construction. DictImages can replace it, after
    ''' which the instance holds whatever reference was assigned.
    ''' </summary>
    Private m_dictImages As New Dictionary(Of String, String)
    Private m_ImageText As String

    Public Property PublishFromTime() As String
        Get
            Return m_PublishFromTime
        End Get
        Set(ByVal Value As String)
            m_PublishFromTime = Value
        End Set
    End Property

    Public Property AdCategoryId() As String
        Get
            Return m_AdCategoryId
        End Get
        Set(ByVal Value As String)
            m_AdCategoryId = Value
        End Set
    End Property

    Public Property Company() As String
        Get
            Return m_Company
        End Get
        Set(ByVal Value As String)
            m_Company = Value
        End Set
    End Property

    Public Property Title() As String
        Get
            Return m_Title
        End Get
        Set(ByVal Value As String)
            m_Title = Value
        End Set
    End Property

    Public Property StreetAddress1() As String
        Get
            Return m_StreetAddress1
        End Get
        Set(ByVal Value As String)
            m_StreetAddress1 = Value
        End Set
    End Property

    Public Property PostCode() As String
        Get
            Return m_PostCode
        End Get
        Set(ByVal Value As String)
            m_PostCode = Value
        End Set
    End Property

    Public Property PostLocation() As String
        Get
            Return m_PostLocation
        End Get
        Set(ByVal Value As String)
            m_PostLocation = Value
        End Set
    End Property

    Public Property Geography() As String
        Get
            Return m_Geography
        End Get
        Set(ByVal Value As String)
            m_Geography = Value
        End Set
    End Property

    Public Property AdSource() As String
        Get
            Return m_AdSource
        End Get
        Set(ByVal Value As String)
            m_AdSource = Value
        End Set
    End Property

    Public Property BradeNorVersion() As String
        Get
            Return m_BradeNorVersion
        End Get
        Set(ByVal Value As String)
            m_BradeNorVersion = Value
        End Set
    End Property

    Public Property AdReference() As String
        Get
            Return m_AdReference
        End Get
        Set(ByVal Value As String)
            m_AdReference = Value
        End Set
    End Property

    Public Property ContactName() As String
        Get
            Return m_ContactName
        End Get
        Set(ByVal Value As String)
            m_ContactName = Value
        End Set
    End Property

    Public Property ContactEmail() As String
        Get
            Return m_ContactEmail
        End Get
        Set(ByVal Value As String)
            m_ContactEmail = Value
        End Set
    End Property

    Public Property ContactPhone() As String
        Get
            Return m_ContactPhone
        End Get
        Set(ByVal Value As String)
            m_ContactPhone = Value
        End Set
    End Property

    Public Property ContactFax() As String
        Get
            Return m_ContactFax
        End Get
        Set(ByVal Value As String)
            m_ContactFax = Value
        End Set
    End Property

    Public Property ContactAddress() As String
        Get
            Return m_ContactAddress
        End Get
        Set(ByVal Value As String)
            m_ContactAddress = Value
        End Set
    End Property

    Public Property ContactPostcode() As String
        Get
            Return m_ContactPostcode
        End Get
        Set(ByVal Value As String)
            m_ContactPostcode = Value
        End Set
    End Property

    Public Property ContactPostlocation() As String
        Get
            Return m_ContactPostlocation
        End Get
        Set(ByVal Value As String)
            m_ContactPostlocation = Value
        End Set
    End Property

    Public Property ContactMobile() As String
        Get
            Return m_ContactMobile
        End Get
        Set(ByVal Value As String)
            m_ContactMobile = Value
        End Set
    End Property

    Public Property ContactUrl() As String
        Get
            Return m_ContactUrl
        End Get
        Set(ByVal Value As String)
            m_ContactUrl = Value
        End Set
    End Property

    Public Property vehicletype() As String
        Get
            Return m_vehicletype
        End Get
        Set(ByVal Value As String)
            m_vehicletype = Value
        End Set
    End Property

    Public Property make() As String
        Get
            Return m_make
        End Get
        Set(ByVal Value As String)
            m_make = Value
        End Set
    End Property

    Public Property model() As String
        Get
            Return m_model
        End Get
        Set(ByVal Value As String)
            m_model = Value
        End Set
    End Property

    Public Property type() As String
        Get
            Return m_type
        End Get
        Set(ByVal Value As String)
            m_type = Value
        End Set
    End Property

    Public Property price() As String
        Get
            Return m_price
        End Get
        Set(ByVal Value As String)
            m_price = Value
        End Set
    End Property

    Public Property modelyear() As String
        Get
            Return m_modelyear
        End Get
        Set(ByVal Value As String)
            m_modelyear = Value
        End Set
    End Property

    Public Property mileage() As String
        Get
            Return m_mileage
        End Get
        Set(ByVal Value As String)
            m_mileage = Value
        End Set
    End Property

    ''' <summary>
    ''' A pass-through like the others: a value assigned here is returned unchanged, with no unit or
    ''' numeric check.
    ''' </summary>
    Public Property cylindercapacity() As String
        Get
            Return m_cylindercapacity
        End Get
        Set(ByVal Value As String)
            m_cylindercapacity = Value
        End Set
    End Property

    Public Property color() As String
        Get
            Return m_color
        End Get
        Set(ByVal Value As String)
            m_color = Value
        End Set
    End Property

    Public Property enginehp() As String
        Get
            Return m_enginehp
        End Get
        Set(ByVal Value As String)
            m_enginehp = Value
        End Set
    End Property

    Public Property yearlyfeepaid() As String
        Get
            Return m_yearlyfeepaid
        End Get
        Set(ByVal Value As String)
            m_yearlyfeepaid = Value
        End Set
    End Property

    Public Property fueltype() As String
        Get
            Return m_fueltype
        End Get
        Set(ByVal Value As String)
            m_fueltype = Value
        End Set
    End Property

    Public Property seats() As String
        Get
            Return m_seats
        End Get
        Set(ByVal Value As String)
            m_seats = Value
        End Set
    End Property

    Public Property text() As String
        Get
            Return m_text
        End Get
        Set(ByVal Value As String)
            m_text = Value
        End Set
    End Property

    Public Property guarantee() As String
        Get
            Return m_guarantee
        End Get
        Set(ByVal Value As String)
            m_guarantee = Value
        End Set
    End Property

    Public Property wheeldrive() As String
        Get
            Return m_wheeldrive
        End Get
        Set(ByVal Value As String)
            m_wheeldrive = Value
        End Set
    End Property

    Public Property geartype() As String
        Get
            Return m_geartype
        End Get
        Set(ByVal Value As String)
            m_geartype = Value
        End Set
    End Property

    Public Property saletype() As String
        Get
            Return m_saletype
        End Get
        Set(ByVal Value As String)
            m_saletype = Value
        End Set
    End Property

    ''' <summary>
    ''' As on ZETTCAR, this returns the live list, so entries added through FeaturesAdd and through
    ''' colFeatures.Add land in the same collection, in call order.
    ''' </summary>
    Public ReadOnly Property colFeatures() As List(Of String)
        Get
            Return m_colfeatures
        End Get
    End Property

    ''' <summary>
    ''' Appends without checking for duplicates or Nothing; calling it with "X" and then "X" leaves
    ''' a two-entry list.
    ''' </summary>
    Public Sub FeaturesAdd(ByVal Value As String)
        m_colfeatures.Add(Value)
    End Sub

    ''' <summary>
    ''' No copy is taken in either direction and no Nothing check is made, so the stored dictionary
    ''' is exactly the last reference assigned.
    ''' </summary>
    Public Property DictImages() As Dictionary(Of String, String)
        Get
            Return m_dictImages
        End Get
        Set(ByVal Value As Dictionary(Of String, String))
            m_dictImages = Value
        End Set
    End Property

    ''' <summary>
    ''' Kept apart from the image dictionary; setting one never changes the other.
    ''' </summary>
    Public Property ImageText() As String
        Get
            Return m_ImageText
        End Get
        Set(ByVal Value As String)
            m_ImageText = Value
        End Set
    End Property

End Class

''' <summary>
''' Holds only the identifying members, with no vehicle, contact, feature or image data. It has
''' the same AdCategoryId, Company, AdSource, BradeNorVersion and AdReference names as ZETTCAR
''' and ZETTMC, so these are the only values a withdrawal can be tied to an ad by.
''' </summary>
Public Class ZETTSTOP

    ''' <summary>
    ''' Five string slots, all Nothing until set; the class holds no collections or other state.
    ''' </summary>
    Private m_AdCategoryId As String
    Private m_Company As String
    Private m_AdSource As String
    Private m_BradeNorVersion As String
    Private m_AdReference As String

    ''' <summary>
    ''' Like the matching properties on ZETTCAR and ZETTMC, this stores and returns the value
    ''' unchanged. A value copied from an ad object keeps its exact text, including case and
    ''' surrounding spaces.
    ''' </summary>
    Public Property AdCategoryId() As String
        Get
            Return m_AdCategoryId
        End Get
        Set(ByVal Value As String)
            m_AdCategoryId = Value
        End Set
    End Property

    Public Property Company() As String
        Get
            Return m_Company
        End Get
        Set(ByVal Value As String)
            m_Company = Value
        End Set
    End Property

    Public Property AdSource() As String
        Get
            Return m_AdSource
        End Get
        Set(ByVal Value As String)
            m_AdSource = Value
        End Set
    End Property

    Public Property BradeNorVersion() As String
        Get
            Return m_BradeNorVersion
        End Get
        Set(ByVal Value As String)
            m_BradeNorVersion = Value
        End Set
    End Property

    ''' <summary>
    ''' A plain pass-through. An unset reference reads as Nothing, which is distinct from an empty
    ''' string when the caller compares it with an ad's AdReference.
    ''' </summary>
    Public Property AdReference() As String
        Get
            Return m_AdReference
        End Get
        Set(ByVal Value As String)
            m_AdReference = Value
        End Set
    End Property

End Class
