''' <summary>
''' Holds one vehicle ad as strings: listing data, two blocks of contact and address fields, vehicle
''' details, prices, warranty, equipment and images. Most values are stored exactly as assigned. The
''' Type, Body, Make, Model, Colour, Fuel, Transmission and WheelDrive setters also call
''' GetValueFromXML to find an id under /LEGALVALUES/CAR, and keep it in a matching read-only Id
''' property. Model's lookup is scoped to the element chosen by MakeId, so Make must be set before
''' Model. Transmission and WheelDrive map the input to a canonical name for the lookup but store
''' the original text.
''' </summary>
Public Class OBJ_AUTODB_CAR
    Private mIdAd As String
    Public Property IdAd() As String
        Get
            Return (mIdAd)
        End Get
        Set(ByVal Value As String)
            ' The ad-level fields from IdAd through ToDate are kept exactly as given; FromDate and
            ' ToDate are plain strings, so no date format or ordering between them is enforced
            ' here.
            mIdAd = Value
        End Set
    End Property

    Private mStatus As String
    Public Property Status() As String
        Get
            Return (mStatus)
        End Get
        Set(ByVal Value As String)
            mStatus = Value
        End Set
    End Property

    Private mTitle As String
    Public Property Title() As String
        Get
            Return (mTitle)
        End Get
        Set(ByVal Value As String)
            mTitle = Value
        End Set
    End Property

    Private mCategory As String
    Public Property Category() As String
        Get
            Return (mCategory)
        End Get
        Set(ByVal Value As String)
            mCategory = Value
        End Set
    End Property

    Private mTypeAd As String
    Public Property TypeAd() As String
        Get
            Return (mTypeAd)
        End Get
        Set(ByVal Value As String)
            mTypeAd = Value
        End Set
    End Property

    Private mFromDate As String
    Public Property FromDate() As String
        Get
            Return (mFromDate)
        End Get
        Set(ByVal Value As String)
            mFromDate = Value
        End Set
    End Property

    Private mToDate As String
    Public Property ToDate() As String
        Get
            Return (mToDate)
        End Get
        Set(ByVal Value As String)
            mToDate = Value
        End Set
    End Property

    Private mOlName As String
    Public Property OlName() As String
        Get
            Return (mOlName)
        End Get
        Set(ByVal Value As String)
            mOlName = Value
        End Set
    End Property

    Private mOlStreetAddress1 As String
    Public Property OlStreetAddress1() As String
        Get
            Return (mOlStreetAddress1)
        End Get
        Set(ByVal Value As String)
            mOlStreetAddress1 = Value
        End Set
    End Property

    Private mOlStreetAddress2 As String
    Public Property OlStreetAddress2() As String
        Get
            Return (mOlStreetAddress2)
        End Get
        Set(ByVal Value As String)
            mOlStreetAddress2 = Value
        End Set
    End Property

    Private mOlCountry As String
    Public Property OlCountry() As String
        Get
            Return (mOlCountry)
        End Get
        Set(ByVal Value As String)
            mOlCountry = Value
        End Set
    End Property

    Private mOlPostCode As String
    Public Property OlPostCode() As String
        Get
            Return (mOlPostCode)
        End Get
        Set(ByVal Value As String)
            mOlPostCode = Value
        End Set
    End Property

    Private mOlPostLocation As String
    Public Property OlPostLocation() As String
        Get
            Return (mOlPostLocation)
        End Get
        Set(ByVal Value As String)
            mOlPostLocation = Value
        End Set
    End Property

    Private mName As String
    ''' <summary>
    ''' This second contact block, from Name to PostLocation, is stored raw, unlike the Head fields,
    ''' which are web-encoded on assignment.
    ''' </summary>
    Public Property Name() As String
        Get
            Return (mName)
        End Get
        Set(ByVal Value As String)
            mName = Value
        End Set
    End Property

    Private mEmail As String
    Public Property Email() As String
        Get
            Return (mEmail)
        End Get
        Set(ByVal Value As String)
            mEmail = Value
        End Set
    End Property

    Private mPhone As String
    Public Property Phone() As String
        Get
            Return (mPhone)
        End Get
        Set(ByVal Value As String)
            mPhone = Value
        End Set
    End Property

    Private mFax As String
    Public Property Fax() As String
        Get
            Return (mFax)
        End Get
        Set(ByVal Value As String)
            mFax = Value
        End Set
    End Property

    Private mMobile As String
    Public Property Mobile() As String
        Get
            Return (mMobile)
        End Get
        Set(ByVal Value As String)
            mMobile = Value
        End Set
    End Property

    Private mWeb As String
    Public Property Web() As String
        Get
            Return (mWeb)
        End Get
        Set(ByVal Value As String)
            mWeb = Value
        End Set
    End Property

    Private mStreetAddress1 As String
    Public Property StreetAddress1() As String
        Get
            Return (mStreetAddress1)
        End Get
        Set(ByVal Value As String)
            mStreetAddress1 = Value
        End Set
    End Property

    Private mStreetAddress2 As String
    Public Property StreetAddress2() As String
        Get
            Return (mStreetAddress2)
        End Get
        Set(ByVal Value As String)
            mStreetAddress2 = Value
        End Set
    End Property

    Private mPostCode As String
    Public Property PostCode() As String
        Get
            Return (mPostCode)
        End Get
        Set(ByVal Value As String)
            mPostCode = Value
        End Set
    End Property

    Private mPostLocation As String
    Public Property PostLocation() As String
        Get
            Return (mPostLocation)
        End Get
        Set(ByVal Value As String)
            mPostLocation = Value
        End Set
    End Property

    Private mType As String
    Public Property [Type]() As String ' type of vehicle: Bil, bilsläp, buss, lastbil, MC, Släp, traktor/entreprenadmaskin
        Get
            Return (mType)
        End Get
        Set(ByVal Value As String)
            ' Example: bil, for this value cannot be empty or 0
            mTypeId = GetValueFromXML("id", "/LEGALVALUES/CAR/CAR_REGISTRATION_CLASS/C[@name='" & Value & "']", "C", Nothing, True)
            ' The id is computed before the name is stored, so if the lookup raises an exception
            ' neither mTypeId nor mType changes.
            mType = Value
        End Set
    End Property
    ''' <summary>
    ''' Written only by the Type setter, so TypeId always reflects the most recent Type assignment
    ''' and stays Nothing until Type is first set.
    ''' </summary>
    Private mTypeId As String
    Public ReadOnly Property TypeId() As String
        Get
            Return (mTypeId)
        End Get
    End Property

    Private mBody As String
    Public Property Body() As String ' Karosser
        Get
            Return (mBody)
        End Get
        Set(ByVal Value As String)
            ' Example: Personbil, Kombi, Coupé, Cabriolet, Skåpbil, Minimum, Halvkombi, Minibuss, SUV, Bilsläp, Buss
            mBodyId = GetValueFromXML("id", "/LEGALVALUES/CAR/CAR_BODY_TYPE/B[@name='" & Value & "']", "B", Nothing, True)
            ' Same pattern as Type: the name is matched against the name attribute of B elements
            ' under CAR_BODY_TYPE, and the id found is kept for BodyId.
            mBody = Value
        End Set
    End Property

    Private mBodyId As String
    ''' <summary>
    ''' Read-only; the only way to change it is to assign Body again.
    ''' </summary>
    Public ReadOnly Property BodyId() As String
        Get
            Return (mBodyId)
        End Get
    End Property

    Private mMake As String
    Public Property Make() As String ' Bilmärke
        Get
            Return (mMake)
        End Get
        Set(ByVal Value As String)
            ' BMW, Mercedes, Volvo
            Value = Replace(Value, "ë", "e")
            ' Every ë has already been replaced by e, so both the lookup and the stored Make use
            ' the folded spelling; for example, Aëro is matched and stored as Aero.
            mMakeId = GetValueFromXML("id", "/LEGALVALUES/CAR/CAR_MAKE/M[@name='" & Value & "']", "M", Nothing, True)
            mMake = Value
        End Set
    End Property
    ''' <summary>
    ''' Besides being exposed through MakeId, this id selects the make element that the Model setter
    ''' searches. Reassigning Make does not refresh ModelId, so Model must be set again after Make
    ''' changes.
    ''' </summary>
    Private mMakeId As String
    Public ReadOnly Property MakeId() As String
        Get
            Return (mMakeId)
        End Get
    End Property

    Private mModel As String
    Public Property Model() As String ' Modell
        Get
            Return (mModel)
        End Get
        Set(ByVal Value As String)
            ' Single quotes are doubled so the name can sit inside the quoted like filter below.
            ' The doubled form is also what gets stored, so A'B is returned by Model as A''B.
            Value = Value.Replace("'", "''")
            ' Models are searched among MO elements inside the make element whose id attribute
            ' equals mMakeId, filtered with a like expression rather than an equality test. If
            ' Make was never set, mMakeId is Nothing and the path is built with @id=''.
            mModelId = GetValueFromXML("id", "/LEGALVALUES/CAR/CAR_MAKE/M[@id='" & mMakeId & "']", "MO", "name like '" & Value & "'", True)
            mModel = Value
        End Set
    End Property
    ''' <summary>
    ''' Written only by the Model setter and not cleared when Make changes.
    ''' </summary>
    Private mModelId As String
    Public ReadOnly Property ModelId() As String
        Get
            Return (mModelId)
        End Get
    End Property

    Private mSpecification As String
    Public Property Specification() As String ' Specifikation
        Get
            Return (mSpecification)
        End Get
        Set(ByVal Value As String)
            mSpecification = Value
        End Set
    End Property

    Private mColour As String
    Public Property Colour() As String ' Huvudfärg (ånghetsfärg)
        Get
            Return (mColour)
        End Get
        Set(ByVal Value As String)
            ' Matches COLOURMAIN elements under CAR_EXTERIOR_COLOURMAIN by name. ColourName below
            ' is free text with no lookup, so the two values are independent of each other.
            mColourId = GetValueFromXML("id", "/LEGALVALUES/CAR/CAR_EXTERIOR_COLOURMAIN/COLOURMAIN[@name='" & Value & "']", "COLOURMAIN", Nothing, True)
            mColour = Value
        End Set
    End Property
    ''' <summary>
    ''' Recomputed on every Colour assignment and otherwise read-only.
    ''' </summary>
    Private mColourId As String
    Public ReadOnly Property ColourId() As String
        Get
            Return (mColourId)
        End Get
    End Property

    Private mColourName As String
    Public Property ColourName() As String ' lacknamn. (Samma för alla.)
        Get
            Return (mColourName)
        End Get
        Set(ByVal Value As String)
            mColourName = Value
        End Set
    End Property

    Private mInterior As String
    Public Property Interior() As String ' Interiör
        Get
            Return (mInterior)
        End Get
        Set(ByVal Value As String)
            mInterior = Value
        End Set
    End Property

    Private mInteriorColour As String
    Public Property InteriorColour() As String ' Interiörfärg
        Get
            Return (mInteriorColour)
        End Get
        Set(ByVal Value As String)
            mInteriorColour = Value
        End Set
    End Property

    Private mSeats As String
    Public Property Seats() As String ' Antal sittplatser
        Get
            Return (mSeats)
        End Get
        Set(ByVal Value As String)
            mSeats = Value
        End Set
    End Property

    Private mDoors As String
    Public Property Doors() As String ' Antal dörrar
        Get
            Return (mDoors)
        End Get
        Set(ByVal Value As String)
            mDoors = Value
        End Set
    End Property

    Private mOwners As String
    Public Property Owners() As String ' Antal ägare
        Get
            Return (mOwners)
        End Get
        Set(ByVal Value As String)
            ' Seats, Doors and Owners are counts held as strings; no range or numeric check is
            ' applied.
            mOwners = Value
        End Set
    End Property

    Private mEngineHp As String
    Public Property EngineHp() As String ' Motorstyrka (kW)
        Get
            Return (mEngineHp)
        End Get
        Set(ByVal Value As String)
            mEngineHp = Value
        End Set
    End Property

    Private mEngineVolume As String
    Public Property EngineVolume() As String ' Motorvolym. Example: 1300. Export till Nettbil med , istället för .. (Viktigt då datan annars hamnar i hast)
        Get
            Return (mEngineVolume)
        End Get
        Set(ByVal Value As String)
            ' Stored exactly as given; no decimal separator conversion happens in this class.
            mEngineVolume = Value
        End Set
    End Property
    Private mFuel As String
    Public Property Fuel() As String ' Drivmedel. Ex: Bensin, Diesel, Etanol, Gas, Hybrid, Miljöbränsle
        Get
            Return (mFuel)
        End Get
        Set(ByVal Value As String)
            ' Matches F elements under CAR_FUEL by name; FuelId is reassigned on every set,
            ' whatever name is passed.
            mFuelId = GetValueFromXML("id", "/LEGALVALUES/CAR/CAR_FUEL/F[@name='" & Value & "']", "F", Nothing, True)
            mFuel = Value
        End Set
    End Property
    Private mFuelId As String
    Public ReadOnly Property FuelId() As String
        Get
            Return (mFuelId)
        End Get
    End Property

    Private mTransmission As String
    Public Property Transmission() As String ' Växellåda. Ex: Manuell, Automat. Tip, step, manuell=Manuell
        Get
            Return (mTransmission)
        End Get
        Set(ByVal Value As String)
            ' Field Value
            ' Manuell Manuell
            ' Automat Automat
            ' Tiptronic Automat
            ' Steptronic Automat
            Dim trans As String = ""
            ' Tiptronic and Steptronic are folded into Automat for the lookup only. Any value
            ' outside the four cases leaves trans as an empty string, so the lookup then searches
            ' for name=''.
            Select Case Value
                Case "Manuell"
                    trans = "Manuell"
                Case "Automat"
                    trans = "Automat"
                Case "Tiptronic"
                    trans = "Automat"
                Case "Steptronic"
                    trans = "Automat"
            End Select
            mTransmissionId = GetValueFromXML("id", "/LEGALVALUES/CAR/CAR_TRANSMISSION/T[@name='" & trans & "']", "T", Nothing, True)
            ' The original text is kept: after setting Tiptronic, Transmission returns Tiptronic
            ' while TransmissionId holds the id of the Automat entry.
            mTransmission = Value
        End Set
    End Property
    Private mTransmissionId As String
    Public ReadOnly Property TransmissionId() As String
        Get
            Return (mTransmissionId)
        End Get
    End Property

    Private mWheelDrive As String
    Public Property WheelDrive() As String ' Drivhjul. Ex: Fyrhjulsdrift, Bakhjulsdrift, Frirhjulsdrift
        Get
            Return (mWheelDrive)
        End Get
        Set(ByVal Value As String)
            ' Forhjulsdrift Forhjulsdrift
            ' Bakhjulsdrift Bakhjulsdrift
            ' 4WD Firehjulsdrift
            ' 4motion Firehjulsdrift
            ' 4x4 Firehjulsdrift
            ' AWD Firehjulsdrift
            ' Quattro Firehjulsdrift
            ' Synchro Firehjulsdrift
            ' Trepoint (Trepunktsl.) -
            Dim wheel As String = ""
            ' Six shorthand all-wheel names collapse to Firehjulsdrift, while Forhjulsdrift and
            ' Bakhjulsdrift pass through unchanged. Any other input leaves wheel empty before the
            ' lookup.
            Select Case Value
                Case "Forhjulsdrift"
                    wheel = "Forhjulsdrift"
                Case "Bakhjulsdrift"
                    wheel = "Bakhjulsdrift"
                Case "4WD"
                    wheel = "Firehjulsdrift"
                Case "4motion"
                    wheel = "Firehjulsdrift"
                Case "4x4"
                    wheel = "Firehjulsdrift"
                Case "AWD"
                    wheel = "Firehjulsdrift"
                Case "Quattro"
                    wheel = "Firehjulsdrift"
                Case "Synchro"
                    wheel = "Firehjulsdrift"
            End Select
            mWheelDriveId = GetValueFromXML("id", "/LEGALVALUES/CAR/CAR_WHEEL_DRIVE/W[@name='" & wheel & "']", "W", Nothing, True)
            ' As with Transmission, the raw input is stored: setting 4x4 gives WheelDrive the
            ' value 4x4 and WheelDriveId the id of the Firehjulsdrift entry.
            mWheelDrive = Value
        End Set
    End Property
    Private mWheelDriveId As String
    Public ReadOnly Property WheelDriveId() As String
        Get
            Return (mWheelDriveId)
        End Get
    End Property

    Private mWeight As String
    Public Property Weight() As String ' Vikt (kg)
        Get
            Return (mWeight)
        End Get
        Set(ByVal Value As String)
            mWeight = Value
        End Set
    End Property

    Private mYearModel As String
    Public Property YearModel() As String ' Modellår. Ska alltid vara ett tal.
        Get
            Return (mYearModel)
        End Get
        Set(ByVal Value As String)
            ' Kept as a string with no numeric check at this point.
            mYearModel = Value
        End Set
    End Property

    Private mFirstRegistration As String
    Public Property FirstRegistration() As String ' Första registrering. Example: 1987-02-12.
        Get
            Return (mFirstRegistration)
        End Get
        Set(ByVal Value As String)
            ' No date parsing is done; the text is stored as supplied.
            mFirstRegistration = Value
        End Set
    End Property

    Private mRegNumber As String
    Public Property RegNumber() As String ' Registreringsnummer
        Get
            Return (mRegNumber)
        End Get
        Set(ByVal Value As String)
            mRegNumber = Value
        End Set
    End Property

    Private mMilage As String
    Public Property Milage() As String ' Miltal
        Get
            Return (mMilage)
        End Get
        Set(ByVal Value As String)
            mMilage = Value
        End Set
    End Property

    Private mPrice As String
    Public Property Price() As String ' Pris
        Get
            Return (mPrice)
        End Get
        Set(ByVal Value As String)
            ' Price and RegTax are text like Milage; no numeric parsing or currency handling
            ' happens in this class.
            mPrice = Value
        End Set
    End Property

    Private mRegTax As String
    Public Property RegTax() As String ' Registreringskostnad
        Get
            Return (mRegTax)
        End Get
        Set(ByVal Value As String)
            mRegTax = Value
        End Set
    End Property

    Private mRegTaxIncluded As String
    Public Property RegTaxIncluded() As String ' Registreringskostnad inkluderad. Boolean.
        Get
            Return (mRegTaxIncluded)
        End Get
        Set(ByVal Value As String)
            ' These flags are strings rather than Boolean, so whatever text the caller passes,
            ' such as True or 1, is stored unchanged.
            mRegTaxIncluded = Value
        End Set
    End Property

    Private mRoadTaxIncluded As String
    Public Property RoadTaxIncluded() As String ' Vägträngselskatt inkluderad. Boolean
        Get
            Return (mRoadTaxIncluded)
        End Get
        Set(ByVal Value As String)
            mRoadTaxIncluded = Value
        End Set
    End Property

    Private mRegTaxExemption As String
    Public Property RegTaxExemption() As String ' Registreringsskatt inkluderad. Boolean
        Get
            Return (mRegTaxExemption)
        End Get
        Set(ByVal Value As String)
            mRegTaxExemption = Value
        End Set
    End Property

    Private mDescription As String
    Public Property Description() As String ' Beskrivning
        Get
            Return (mDescription)
        End Get
        Set(ByVal Value As String)
            ' Only the encoded text is kept, so the getter returns EncodeDescriptionToWeb's output
            ' rather than the raw input. This encoder differs from the EncodeStringToWeb used by
            ' Head.
            mDescription = EncodeDescriptionToWeb(Value)
        End Set
    End Property

    Private mEquipment As String
    Public Property Equipment() As String ' Utrustning
        Get
            Return (mEquipment)
        End Get
        Set(ByVal Value As String)
            ' Free text stored raw and separate from the ColEquipment list; nothing here keeps the
            ' two in step.
            mEquipment = Value
        End Set
    End Property

    Private mWarrantyText As String
    Public Property WarrantyText() As String ' Garantitext
        Get
            Return (mWarrantyText)
        End Get
        Set(ByVal Value As String)
            mWarrantyText = Value
        End Set
    End Property

    Private mWarrantyMonths As String
    Public Property WarrantyMonths() As String ' Antal garantimånader
        Get
            Return (mWarrantyMonths)
        End Get
        Set(ByVal Value As String)
            mWarrantyMonths = Value
        End Set
    End Property

    Private mWarrantyKilometers As String
    Public Property WarrantyKilometers() As String ' Garantikilmometer
        Get
            Return (mWarrantyKilometers)
        End Get
        Set(ByVal Value As String)
            mWarrantyKilometers = Value
        End Set
    End Property

    ''' <summary>
    ''' Starts as an empty list, so EquipmentAdd works even if ColEquipment was never assigned.
    ''' </summary>
    Private mColEquipment As New List(Of String)
    Public Property ColEquipment() As List(Of String)
        Get
            Return (mColEquipment)
        End Get
        Set(ByVal Value As List(Of String))
            ' Sorts the caller's list in place and then keeps that same instance. The caller
            ' therefore sees the new order, and later changes through either reference affect
            ' both.
            Value.Sort()
            mColEquipment = Value
        End Set
    End Property
    Public Sub EquipmentAdd(ByVal Value As String)
        ' Appends at the end without re-sorting. After ColEquipment is set to {b, a}, which sorts
        ' it to {a, b}, a call with 0 yields {a, b, 0}.
        mColEquipment.Add(Value)
    End Sub

    ''' <summary>
    ''' Starts empty, and the getter hands out the live instance, so callers can add entries
    ''' directly. The setter swaps in the caller's dictionary without copying it.
    ''' </summary>
    Private mDictImages As New Dictionary(Of String, String)
    Public Property DictImages() As Dictionary(Of String, String)
        Get
            Return (mDictImages)
        End Get
        Set(ByVal Value As Dictionary(Of String, String))
            mDictImages = Value
        End Set
    End Property

    Private mImageText As String
    Public Property ImageText() As String
        Get
            Return (mImageText)
        End Get
        Set(ByVal Value As String)
            mImageText = Value
        End Set
    End Property

End Class
