Imports System.Collections.Generic

''' <summary>
''' Boat listing. Setters store values exactly as given, with no encoding or lookup.
''' </summary>
Public Class ZETTBOAT
    ''' <summary>
    ''' Leaves every String field as Nothing, while the car listing starts its fields as "". Callers
    ''' reading unset fields must handle Nothing.
    ''' </summary>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' PublishFromTime is kept as text; nothing here parses it as a time, and there is no matching
    ''' end-time field in this class.
    ''' </summary>
    Private m_PublishFromTime As String

    ''' <summary>
    ''' AdCategoryId is a string, so leading zeros or letters survive as written and nothing checks
    ''' it against a list of categories.
    ''' </summary>
    Private m_AdCategoryId As String
    ''' <summary>
    ''' Company, Title and the address fields below are held apart from the Contact fields; nothing
    ''' copies one set into the other.
    ''' </summary>
    Private m_Company As String
    Private m_Title As String
    Private m_StreetAddress1 As String
    Private m_PostCode As String
    Private m_PostLocation As String
    ''' <summary>
    ''' Geography is free text alongside PostCode and PostLocation; nothing here derives one from
    ''' the others.
    ''' </summary>
    Private m_Geography As String

    ''' <summary>
    ''' AdSource, BradeNorVersion and AdReference are free text stored as given; no format or
    ''' uniqueness is enforced on AdReference.
    ''' </summary>
    Private m_AdSource As String
    Private m_BradeNorVersion As String
    Private m_AdReference As String

    ''' <summary>
    ''' Each Contact field is independent, so an ad can carry an email with no name, or a
    ''' ContactPostcode that does not match ContactPostlocation; nothing here checks their form.
    ''' </summary>
    Private m_ContactName As String
    Private m_ContactEmail As String
    Private m_ContactPhone As String
    Private m_ContactFax As String
    Private m_ContactAddress As String
    Private m_ContactPostcode As String
    Private m_ContactPostlocation As String
    Private m_ContactMobile As String
    Private m_ContactUrl As String


    ''' <summary>
    ''' m_text backs the property named text and holds free text without trimming or a length check
    ''' here.
    ''' </summary>
    Private m_text As String
    ''' <summary>
    ''' length_feet and length_cm are stored independently. Nothing here converts one into the other
    ''' or checks that they agree.
    ''' </summary>
    Private m_length_feet As String
    Private m_type As String
    ''' <summary>
    ''' modelyear is text, so any string is kept as given and nothing checks that it is a year or
    ''' falls in a range.
    ''' </summary>
    Private m_modelyear As String
    ''' <summary>
    ''' price is kept as text, and nothing here parses or validates it.
    ''' </summary>
    Private m_price As String
    Private m_make As String
    Private m_model As String
    Private m_length_cm As String
    ''' <summary>
    ''' fueltype, color and material take any string; there is no table of allowed values, so
    ''' spelling differences between ads are stored as they arrive.
    ''' </summary>
    Private m_fueltype As String
    Private m_color As String
    Private m_material As String
    ''' <summary>
    ''' width is text with no unit recorded here, unlike length, which has separate feet and cm
    ''' fields.
    ''' </summary>
    Private m_width As String
    ''' <summary>
    ''' The three engine fields are independent; enginehp in particular is a string, so nothing
    ''' parses or validates the number it holds.
    ''' </summary>
    Private m_enginemake As String
    Private m_enginetype As String
    Private m_enginehp As String

    ''' <summary>
    ''' Created empty, so colFeatures is never Nothing. It has no setter and can only be filled in
    ''' place.
    ''' </summary>
    Private m_colfeatures As New List(Of String)
    ''' <summary>
    ''' Starts empty, so reading DictImages on a new object gives a usable dictionary rather than
    ''' Nothing, until a caller assigns Nothing.
    ''' </summary>
    Private m_dictImages As New Dictionary(Of String, String)
    ''' <summary>
    ''' Not initialized, so ImageText reads Nothing until it is set.
    ''' </summary>
    Private m_ImageText As String

    ''' <summary>
    ''' Like every plain property here, the getter returns the stored reference and the setter
    ''' overwrites it with no check, so Nothing and "" are both valid stored values.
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


    ''' <summary>
    ''' ContactUrl is stored as text; nothing here checks that it forms a valid address or adds a
    ''' scheme.
    ''' </summary>
    Public Property ContactUrl() As String
        Get
            Return m_ContactUrl
        End Get
        Set(ByVal Value As String)
            m_ContactUrl = Value
        End Set
    End Property

    ''' <summary>
    ''' Visual Basic matches names without regard to case, so callers may write Text, Make or Color
    ''' for these lowercase properties, the same spelling the car class uses.
    ''' </summary>
    Public Property text() As String
        Get
            Return m_text
        End Get
        Set(ByVal Value As String)
            m_text = Value
        End Set
    End Property

    Public Property length_feet() As String
        Get
            Return m_length_feet
        End Get
        Set(ByVal Value As String)
            m_length_feet = Value
        End Set
    End Property

    ''' <summary>
    ''' type is one free-text value with no fixed set of allowed entries, and both an empty string
    ''' and Nothing are possible readings.
    ''' </summary>
    Public Property type() As String
        Get
            Return m_type
        End Get
        Set(ByVal Value As String)
            m_type = Value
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

    ''' <summary>
    ''' Since price is a string, sorting or comparing boats by it from outside compares text, so
    ''' "900" sorts after "10000".
    ''' </summary>
    Public Property price() As String
        Get
            Return m_price
        End Get
        Set(ByVal Value As String)
            m_price = Value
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

    Public Property length_cm() As String
        Get
            Return m_length_cm
        End Get
        Set(ByVal Value As String)
            m_length_cm = Value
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

    Public Property color() As String
        Get
            Return m_color
        End Get
        Set(ByVal Value As String)
            m_color = Value
        End Set
    End Property

    Public Property material() As String
        Get
            Return m_material
        End Get
        Set(ByVal Value As String)
            m_material = Value
        End Set
    End Property

    Public Property width() As String
        Get
            Return m_width
        End Get
        Set(ByVal Value As String)
            m_width = Value
        End Set
    End Property

    Public Property enginemake() As String
        Get
            Return m_enginemake
        End Get
        Set(ByVal Value As String)
            m_enginemake = Value
        End Set
    End Property

    Public Property enginetype() As String
        Get
            Return m_enginetype
        End Get
        Set(ByVal Value As String)
            m_enginetype = Value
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

    ''' <summary>
    ''' Returns the live list, so callers can add, remove or reorder features directly.
    ''' </summary>
    Public ReadOnly Property colFeatures() As List(Of String)
        Get
            ' No copy is made, so changes through this list and through FeaturesAdd land in the
            ' same object; ReadOnly stops only replacing the list, not changing it.
            Return m_colfeatures
        End Get
    End Property

    ''' <summary>
    ''' Appends as given. Duplicates and Nothing are accepted, and insertion order is kept.
    ''' </summary>
    Public Sub FeaturesAdd(ByVal Value As String)
        ' Equivalent to colFeatures.Add(Value); unlike the car class's equipment list, this list
        ' is never sorted here.
        m_colfeatures.Add(Value)
    End Sub

    ''' <summary>
    ''' Stores the reference given, so later changes by the caller show up here. Assigning Nothing
    ''' replaces the empty default.
    ''' </summary>
    Public Property DictImages() As Dictionary(Of String, String)
        Get
            ' Returns Nothing after a caller assigns Nothing, so code that enumerates images
            ' should check first.
            Return m_dictImages
        End Get
        Set(ByVal Value As Dictionary(Of String, String))
            ' No copy is taken, so a dictionary shared between two boats shows the same images on
            ' both.
            m_dictImages = Value
        End Set
    End Property

    Public Property ImageText() As String
        Get
            ' Stored and returned unchanged; nothing here ties this text to any entry in
            ' DictImages.
            Return m_ImageText
        End Get
        Set(ByVal Value As String)
            m_ImageText = Value
        End Set
    End Property
End Class
